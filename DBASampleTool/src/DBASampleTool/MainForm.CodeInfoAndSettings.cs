/*
 * Fills the main list view with details for whichever tree node is selected: stored procedures and
 * user-defined functions (read from the sp_stored_procedures() and sp_udf() system functions), CLR
 * procedures and triggers, constraints, and table and view columns. Each Get method calls
 * PrepareListView before adding rows to fixed-index groups of listViewMain, and reads shared
 * state: database, currentTableSchema and mainTreeView.SelectedNode. The identity and
 * default-value editors change a column through a dialog and then reload the table schema in a
 * finally block, whatever the outcome. The remaining code restores and saves window and user
 * settings in the registry under Common.baseRegistryPath, and loads or saves the database
 * configuration file (.vdc5) next to the database file.
 */
namespace DBASampleTool
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.Drawing;
    using System.Reflection;
    using System.IO;
    using System.Resources;
    using System.Text;
    using System.Windows.Forms;
    using Microsoft.Win32;
    using VistaDB;
    using VistaDB.Diagnostic;
    using VistaDB.DDA;
    using System.Text.RegularExpressions;
    using VistaDB.Provider;
    using Microsoft.VisualBasic;
    using DBASampleTool.Extra;
    using System.IO.Compression;

    public partial class MainForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Builds the details of one parameter of a stored procedure (procedure true) or of a UDF
        /// (procedure false) with a new connection on each call. Only the system function name is
        /// spliced into the SQL text, and it can only be one of two fixed literals; the procedure
        /// and parameter names are passed as command parameters.
        /// </summary>
        private VistaDBParameterInformation ReadSPparameterInfo(string spName, string paramName, bool procedure)
        {
            VistaDBParameterInformation spParameter = new VistaDBParameterInformation();

            // The name comes from the caller, not from the query result.
            spParameter.Name = paramName;

            using (VistaDBConnection connectionSP = new VistaDBConnection(this.database))
            using (VistaDBCommand cmsSP = new VistaDBCommand(
                String.Format("SELECT * FROM {0} WHERE PROC_NAME = @procName AND PARAM_NAME = @paramName"
                    , procedure ? "sp_stored_procedures()" : "sp_udf()")
                , connectionSP))
            {
                cmsSP.Parameters.AddWithValue("@procName", spName);
                cmsSP.Parameters.AddWithValue("@paramName", paramName);

                using (VistaDBDataReader readerSp = cmsSP.ExecuteReader())
                {
                    // Only the first matching row is used.
                    readerSp.Read();

                    // Columns are read by position (3, 5, 6 and 7), so these ordinals depend on
                    // the column order of the system function's result set. Column 5 holds an
                    // integer type code that is cast straight to VistaDBType.
                    spParameter.Ordinal = readerSp.GetInt32(3);
                    spParameter.Type = (VistaDBType)readerSp.GetInt32(5);
                    spParameter.OutParameter = readerSp.GetBoolean(6);

                    spParameter.DefaultValue = readerSp.GetString(7);
                }
            }

            return spParameter;
        }

        /// <summary>
        /// Shows the name, description and CREATE PROCEDURE text of the procedure whose name is the
        /// selected tree node's text. The Name row is added before the query runs, so it stays even
        /// when nothing is found.
        /// </summary>
        private void GetStoredProcInfo(bool updateColumns)
        {
            string storedProcName = mainTreeView.SelectedNode.Text;

            PrepareListView(TypeOfInfo.StoredProc, updateColumns);
            ListViewItem nameItem = this.listViewMain.Items.Add("Name");
            // Groups are addressed by fixed position in listViewMain.Groups. Every index used in
            // this file shifts if groups are added or reordered.
            nameItem.Group = this.listViewMain.Groups[18];
            nameItem.SubItems.Add(storedProcName);

            string spDescription = String.Empty;
            string sourceCode = String.Empty;
            VistaDBConnection conSP;
            VistaDBCommand cmsSP;
            VistaDBDataReader readerSp;
            using (conSP = new VistaDBConnection(database))
            using (cmsSP = new VistaDBCommand(
                "SELECT * FROM sp_stored_procedures() WHERE PROC_NAME = @procName AND PARAM_ORDER IS NOT NULL", conSP))
            {
                cmsSP.Parameters.AddWithValue("@procName", storedProcName);

                using (readerSp = cmsSP.ExecuteReader())
                {
                    // Returning here disposes the reader, command and connection through the
                    // usings. The list then holds only the Name row, with no Description row and
                    // no text box.
                    if (!readerSp.HasRows)
                        return;
                    readerSp.Read();
                    // Column 1 is read as the description and column 2 as the source body.
                    spDescription = readerSp.GetString(1);
                    sourceCode = readerSp.GetString(2);
                }
            }
            nameItem = this.listViewMain.Items.Add("Description");
            nameItem.Group = this.listViewMain.Groups[18];
            nameItem.SubItems.Add(spDescription);
            // TrimStart(null) removes leading white space from the body. For example, procedure
            // "P1" with body "  AS SELECT 1" gives "CREATE PROCEDURE [P1]", a newline, then "AS
            // SELECT 1". The Description row is what gets passed along with the text.
            PrepareTextBox("CREATE PROCEDURE [" + storedProcName + "]" + Environment.NewLine + sourceCode.TrimStart(null), nameItem);
        }

        /// <summary>
        /// Same flow as GetStoredProcInfo, but for a UDF from sp_udf() in group 22. It adds a
        /// return-type row and builds a CREATE FUNCTION header.
        /// </summary>
        private void GetUdfInfo(bool updateColumns)
        {
            string udfProcName = mainTreeView.SelectedNode.Text;

            PrepareListView(TypeOfInfo.Udf, updateColumns);
            ListViewItem nameItem = this.listViewMain.Items.Add("Name");
            nameItem.Group = this.listViewMain.Groups[22];
            nameItem.SubItems.Add(udfProcName);

            string udfProcDescription = String.Empty;
            string sourceCode = String.Empty;
            VistaDBType udfReturnType = VistaDBType.Unknown;
            VistaDBConnection connectionUDF;
            VistaDBCommand cmsUDF;
            VistaDBDataReader readerUdf;
            using (connectionUDF = new VistaDBConnection(database))
            using (cmsUDF = new VistaDBCommand(
                "SELECT * FROM sp_udf() WHERE PROC_NAME = @procName AND PARAM_ORDER IS NOT NULL",
                connectionUDF))
            {
                cmsUDF.Parameters.AddWithValue("@procName", udfProcName);

                using (readerUdf = cmsUDF.ExecuteReader())
                {
                    // With no matching rows the method leaves only the Name row, just as for
                    // procedures.
                    if (!readerUdf.HasRows)
                        return;
                    readerUdf.Read();
                    udfProcDescription = readerUdf.GetString(1);
                    sourceCode = readerUdf.GetString(2);
                    // The return type is read by column name rather than by position, unlike the
                    // two fields above it.
                    udfReturnType = (VistaDBType)readerUdf["RETURN_TYPE"];
                }
            }
            nameItem = this.listViewMain.Items.Add("Return Value Type");
            nameItem.Group = this.listViewMain.Groups[22];
            // VistaDBType.Unknown is shown as "TABLE". Any other return type is shown by its enum
            // name, e.g. "Int".
            nameItem.SubItems.Add((udfReturnType == VistaDBType.Unknown) ? "TABLE" : udfReturnType.ToString());

            nameItem = this.listViewMain.Items.Add("Description");
            nameItem.Group = this.listViewMain.Groups[22];
            nameItem.SubItems.Add(udfProcDescription);
            // The header is built from the selected node's text, not from a name read out of the
            // query.
            PrepareTextBox("CREATE FUNCTION [" + udfProcName + "]" + Environment.NewLine + sourceCode.TrimStart(null), nameItem);
        }

        /// <summary>
        /// Lists three fixed child categories with image index 2 in group 21. The database is not
        /// touched.
        /// </summary>
        private void GetProgrammabilityInfo(bool updateColumns)
        {
            PrepareListView(TypeOfInfo.Programmability, updateColumns);

            ListViewItem nameItem = this.listViewMain.Items.Add("Assemblies", 2);
            nameItem.Group = this.listViewMain.Groups[21];

            nameItem = this.listViewMain.Items.Add("Procedures", 2);
            nameItem.Group = this.listViewMain.Groups[21];

            nameItem = this.listViewMain.Items.Add("Functions", 2);
            nameItem.Group = this.listViewMain.Groups[21];
        }

        /// <summary>
        /// One row per UDF name from EnumStoredCode(false), each followed by its own query for the
        /// description. Ten UDFs therefore open ten connections in turn.
        /// </summary>
        private void GetUdfsInfo(bool updateColumns)
        {
            PrepareListView(TypeOfInfo.Udfs, updateColumns);
            IList udfNames = EnumStoredCode(false);
            foreach (string udfName in udfNames)
            {
                ListViewItem udfNameItem = this.listViewMain.Items.Add(udfName);
                udfNameItem.Group = this.listViewMain.Groups[23];
                udfNameItem.ImageIndex = 11;
                string udfDescr = String.Empty;
                using (VistaDBConnection connectionUDF = new VistaDBConnection(database))
                using (VistaDBCommand cmsUDF = new VistaDBCommand(
                    "SELECT DISTINCT PROC_NAME, PROC_DESCRIPTION FROM sp_udf() WHERE PROC_NAME = @procName AND PARAM_ORDER > -1",
                    connectionUDF))
                {
                    cmsUDF.Parameters.AddWithValue("@procName", udfName);

                    using (VistaDBDataReader readerUdf = cmsUDF.ExecuteReader())
                        if (readerUdf.Read())
                            udfDescr = readerUdf.GetString(1);
                }
                // The description sub-item is added even when empty, so every row keeps the same
                // column layout.
                udfNameItem.SubItems.Add(udfDescr);
            }
        }

        /// <summary>
        /// Lists every stored procedure from a single query that returns one row per distinct
        /// (name, description) pair. If rows for one procedure carried two different descriptions,
        /// that procedure would be listed twice.
        /// </summary>
        private void GetStoredProcsInfo(bool updateColumns)
        {
            PrepareListView(TypeOfInfo.StoredProcs, updateColumns);
            IList storedProceduresNames = EnumStoredCode(true);

            string procDescription = String.Empty;
            string spProcName = String.Empty;

            VistaDBConnection conSpPar;
            VistaDBCommand cmsSPPar;
            VistaDBDataReader readerSppar;
            using (conSpPar = new VistaDBConnection(database))
            using (cmsSPPar = new VistaDBCommand(
                "SELECT DISTINCT PROC_NAME, PROC_DESCRIPTION FROM sp_stored_procedures()", conSpPar))
            using (readerSppar = cmsSPPar.ExecuteReader())
            {
                // Each row becomes an item in group 17 with image 11, with its description as the
                // only sub-item.
                while (readerSppar.Read())
                {
                    spProcName = readerSppar.GetString(0);
                    procDescription = readerSppar.GetString(1);
                    ListViewItem spNameItem = this.listViewMain.Items.Add(spProcName);
                    spNameItem.Group = this.listViewMain.Groups[17];
                    spNameItem.ImageIndex = 11;
                    spNameItem.SubItems.Add(procDescription);
                }
            }
        }

        // trigger information
        private void GetTriggerInformation(bool updateColumns)
        {
            // PrepareListView runs first, so if no trigger matches the selected node's name the
            // list is left prepared but empty.
            PrepareListView(TypeOfInfo.Trigger, updateColumns);

            // The trigger is found by looking up the selected node's text in the collection of all
            // CLR triggers, whatever table it belongs to.
            IVistaDBClrTriggerInformation triggerInformation = database.GetClrTriggers()[mainTreeView.SelectedNode.Text];
            if (triggerInformation == null)
                return;

            ListViewItem nameItem = this.listViewMain.Items.Add("Table");
            nameItem.Group = this.listViewMain.Groups[15];
            nameItem.SubItems.Add(triggerInformation.TableName);

            nameItem = this.listViewMain.Items.Add("Assembly Name");
            nameItem.Group = this.listViewMain.Groups[15];
            nameItem.SubItems.Add(triggerInformation.AssemblyName);

            nameItem = this.listViewMain.Items.Add("Full Hosted Name");
            nameItem.Group = this.listViewMain.Groups[15];
            nameItem.SubItems.Add(triggerInformation.FullHostedName);

            nameItem = this.listViewMain.Items.Add("Signature");
            nameItem.Group = this.listViewMain.Groups[15];
            nameItem.SubItems.Add(triggerInformation.Signature);

            nameItem = this.listViewMain.Items.Add("Trigger Action");
            nameItem.Group = this.listViewMain.Groups[15];
            // The raw TriggerAction is passed through ParseTriggerEvent for display rather than
            // shown as is.
            nameItem.SubItems.Add(ParseTriggerEvent(triggerInformation.TriggerAction));

            nameItem = this.listViewMain.Items.Add("Description");
            nameItem.Group = this.listViewMain.Groups[15];
            nameItem.SubItems.Add(triggerInformation.Description);
        }

        // triggers information
        private void GetTriggersInformation(bool updateColumns)
        {
            // Has two modes. When the selected node's parent is a table node (Name equals KeyTbl),
            // only that table's triggers are listed. Otherwise all CLR triggers are read and then
            // filtered in the loop.
            PrepareListView(TypeOfInfo.Triggers, updateColumns);
            TreeNode parentNode = this.mainTreeView.SelectedNode.Parent;
            string tableName = null;
            IVistaDBClrTriggerCollection triggersCollection = null;

            // A null parent means the selected node is a root node. In that case the full
            // collection is listed with no filtering.
            if ((parentNode == null) || (parentNode.Name != KeyTbl))
                triggersCollection = database.GetClrTriggers();
            else
            {
                tableName = parentNode.Text;
                triggersCollection = database.GetClrTriggers(tableName);
            }

            foreach (IVistaDBClrTriggerInformation triggerInformation in triggersCollection)
            {
                // tableName is null only on the all-triggers path. There, under a parent node, a
                // trigger is kept only when its AssemblyName equals the parent node's text exactly
                // (culture-sensitive CompareTo).
                if ((tableName == null) && (parentNode != null) && (triggerInformation.AssemblyName.CompareTo(parentNode.Text) != 0))
                    continue;
                // Sub-items are added in a fixed order (table, action, assembly, hosted name,
                // signature, description), so the column each value lands in follows this order.
                ListViewItem nameItem = this.listViewMain.Items.Add(triggerInformation.Name);
                nameItem.Group = this.listViewMain.Groups[14];
                nameItem.ImageIndex = 14;

                nameItem.SubItems.Add(triggerInformation.TableName);
                nameItem.SubItems.Add(ParseTriggerEvent(triggerInformation.TriggerAction));
                nameItem.SubItems.Add(triggerInformation.AssemblyName);
                nameItem.SubItems.Add(triggerInformation.FullHostedName);
                nameItem.SubItems.Add(triggerInformation.Signature);
                nameItem.SubItems.Add(triggerInformation.Description);
            }
        }

        // clr procedure information
        private void GetCLRProcInformation(bool updateColumns)
        {
            // PrepareListView is inside the try, so VistaDB errors raised while preparing the list
            // are reported the same way as lookup errors.
            try
            {
                PrepareListView(TypeOfInfo.ClrProc, updateColumns);
                string procName = this.mainTreeView.SelectedNode.Text;
                // The procedure is looked up by the selected node's text among all CLR procedures
                // of the database.
                IVistaDBClrProcedureInformation clrInformation = database.GetClrProcedures()[procName];
                if (clrInformation == null)
                {
                    // A missing procedure is reported in a plain message box, and the list stays
                    // prepared but empty.
                    MessageBox.Show("Can't load information about " + procName + " procedure");
                    return;
                }

                ListViewItem nameItem = this.listViewMain.Items.Add("Name");
                nameItem.Group = this.listViewMain.Groups[13];
                nameItem.SubItems.Add(clrInformation.Name);

                nameItem = this.listViewMain.Items.Add("Full CLR Hosted Name");
                nameItem.Group = this.listViewMain.Groups[13];
                nameItem.SubItems.Add(clrInformation.FullHostedName);

                nameItem = this.listViewMain.Items.Add("Assembly Name");
                nameItem.Group = this.listViewMain.Groups[13];
                nameItem.SubItems.Add(clrInformation.AssemblyName);

                nameItem = this.listViewMain.Items.Add("CLR Signature");
                nameItem.Group = this.listViewMain.Groups[13];
                nameItem.SubItems.Add(clrInformation.Signature);

                nameItem = this.listViewMain.Items.Add("Description");
                nameItem.Group = this.listViewMain.Groups[13];
                nameItem.SubItems.Add(clrInformation.Description);
            }
            catch (VistaDBException ex)
            {
                // Database errors are shown in the VistaDB error box. Any other exception ends in
                // a debug assertion.
                VistaDBErrorBox.Show(ex, "Load CLR Proc Information");
            }
            catch
            {
                Debug.Assert(false, "Unhandled exception raised in the GetCLRProcInformation method");
            }
        }

        // constraint property
        public void GetConstraintProperty(bool updateColumns)
        {
            // Shows the constraint named by the selected node from the currently loaded table
            // schema. Any exception, such as a NullReferenceException when currentTableSchema is
            // null, is shown only as its message text.
            try
            {
                this.PrepareListView(TypeOfInfo.Constraint, updateColumns);
                VistaDB.DDA.IVistaDBConstraintInformation infoCnst = this.currentTableSchema.Constraints[this.mainTreeView.SelectedNode.Text];

                ListViewItem item1 = this.listViewMain.Items.Add("Expression");
                item1.Group = this.listViewMain.Groups[6];
                item1.SubItems.Add(infoCnst.Expression);

                ListViewItem item2 = this.listViewMain.Items.Add("Description");
                item2.Group = this.listViewMain.Groups[6];
                item2.SubItems.Add(infoCnst.Description);

                ListViewItem item3 = this.listViewMain.Items.Add("Affects Delete");
                item3.Group = this.listViewMain.Groups[6];
                // The three Affects flags are shown as "Yes" or "No" in the order delete,
                // insertion, update.
                item3.SubItems.Add(infoCnst.AffectsDelete ? "Yes" : "No");

                ListViewItem item4 = this.listViewMain.Items.Add("Affects Insertion");
                item4.Group = this.listViewMain.Groups[6];
                item4.SubItems.Add(infoCnst.AffectsInsertion ? "Yes" : "No");

                ListViewItem item5 = this.listViewMain.Items.Add("Affects Update");
                item5.Group = this.listViewMain.Groups[6];
                item5.SubItems.Add(infoCnst.AffectsUpdate ? "Yes" : "No");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        // columns property
        public void GetColumnsProperty()
        {
            // Always calls PrepareListView with false. With no schema loaded it returns after that
            // call, leaving the list empty.
            this.PrepareListView(TypeOfInfo.Columns, false);
            if (this.currentTableSchema == null)
                return;
            // Iterating the schema yields one attribute set per column, in the schema's own order.
            foreach (VistaDB.DDA.IVistaDBColumnAttributes infoCol in this.currentTableSchema)
            {
                ListViewItem item1 = this.listViewMain.Items.Add(infoCol.Name, 0);
                item1.Group = this.listViewMain.Groups[2];
                item1.SubItems.Add(infoCol.Type.ToString());
                // Extended-type columns show MaxLength multiplied by the database page size; other
                // columns show MaxLength as is. For example, MaxLength 4 with PageSize 8 shows
                // "32".
                item1.SubItems.Add(infoCol.ExtendedType ? (infoCol.MaxLength * this.database.PageSize).ToString() : infoCol.MaxLength.ToString());
                item1.SubItems.Add(infoCol.SystemType.ToString());
                // Code page 0 shows blank. Any other value shows the encoding's display name
                // followed by the number, e.g. "<name> (1252)". Encoding.GetEncoding throws for a
                // code page it does not know.
                item1.SubItems.Add(infoCol.CodePage != 0 ? System.Text.Encoding.GetEncoding(infoCol.CodePage).EncodingName + " (" + infoCol.CodePage.ToString() + ')' : String.Empty);
                item1.SubItems.Add(infoCol.AllowNull ? "Yes" : "No");
                // A column counts as an identity when the schema's Identities indexer returns
                // non-null for its name.
                item1.SubItems.Add(this.currentTableSchema.Identities[infoCol.Name] == null ? "No" : "Yes");
                item1.SubItems.Add(infoCol.Encrypted ? "Yes" : "No");
                item1.SubItems.Add(infoCol.Caption);
                item1.SubItems.Add(infoCol.Description);
            }
        }

        /// <summary>
        /// Lists the columns of a view. The selected node is expected to sit under the view's node,
        /// so the view name is the parent's text. With no selection or no parent, the list is left
        /// prepared but empty.
        /// </summary>
        private void GetViewColumnsInformation(bool needUpdate)
        {
            this.PrepareListView(TypeOfInfo.ViewColumns, needUpdate);
            if ((this.mainTreeView.SelectedNode == null) || (this.mainTreeView.SelectedNode.Parent == null))
                return;
            string viewName = this.mainTreeView.SelectedNode.Parent.Text;
            // LoadViewsInformation returning null ends the method without adding rows.
            DataTable columnsInformationTable = LoadViewsInformation(viewName, false);
            if (columnsInformationTable == null)
                return;
            // Each value goes through Convert. A DBNull in a string column becomes an empty
            // string, but a DBNull in a boolean or integer column throws InvalidCastException out
            // of this method.
            foreach (DataRow rowViewInfo in columnsInformationTable.Rows)
            {
                string columnName = Convert.ToString(rowViewInfo["COLUMN_NAME"]);
                string baseColumnName = Convert.ToString(rowViewInfo["BASE_COLUMN_NAME"]);
                string dataTypeName = Convert.ToString(rowViewInfo["DATA_TYPE_NAME"]);
                bool extendedType = Convert.ToBoolean(rowViewInfo["IS_EXTENDED_TYPE"]);
                int columnSize = Convert.ToInt32(rowViewInfo["COLUMN_SIZE"]);
                int codePage = Convert.ToInt32(rowViewInfo["CODE_PAGE"]);
                bool encrypted = Convert.ToBoolean(rowViewInfo["ENCRYPTED"]);
                string caption = Convert.ToString(rowViewInfo["COLUMN_CAPTION"]);
                string description = Convert.ToString(rowViewInfo["COLUMN_DESCRIPTION"]);
                bool unique = Convert.ToBoolean(rowViewInfo["IS_UNIQUE"]);
                bool key = Convert.ToBoolean(rowViewInfo["IS_KEY"]);
                bool allowNull = Convert.ToBoolean(rowViewInfo["ALLOW_NULL"]);
                string identValue = Convert.ToString(rowViewInfo["IDENTITY_VALUE"]);
                string identStep = Convert.ToString(rowViewInfo["IDENTITY_STEP"]);
                string identSeed = Convert.ToString(rowViewInfo["IDENTITY_SEED"]);
                string defValue = Convert.ToString(rowViewInfo["DEFAULT_VALUE"]);
                bool useDefValue = Convert.ToBoolean(rowViewInfo["USE_DEFVAL_IN_UPDATE"]);
                ListViewItem item1 = this.listViewMain.Items.Add(columnName, 0);
                item1.Group = this.listViewMain.Groups[2];
                item1.SubItems.Add(dataTypeName);
                // A size or code page of 0 is shown as blank rather than "0".
                item1.SubItems.Add((columnSize == 0) ? String.Empty : columnSize.ToString());
                item1.SubItems.Add(dataTypeName);
                item1.SubItems.Add((codePage == 0) ? String.Empty : codePage.ToString());
                item1.SubItems.Add(allowNull ? "Yes" : "No");
                // Identity is "Yes" only when IDENTITY_VALUE converts to a non-empty string, so
                // DBNull and "" both give "No".
                item1.SubItems.Add(String.IsNullOrEmpty(identValue) ? "No" : "Yes");
                item1.SubItems.Add(encrypted ? "Yes" : "No");
                item1.SubItems.Add(caption);
                item1.SubItems.Add(description);
            }
        }

        /// <summary>
        /// Exposes the flag restored by LoadSettingsFromRegister. It is true when the registry
        /// value is missing.
        /// </summary>
        internal bool AutoOpenDataBase
        {
            get
            {
                return autoOpenDatabase;
            }
        }

        internal bool IsDbEncrypted
        {
            get
            {
                // The database counts as encrypted whenever a password is held; null or "" gives
                // false.
                return !String.IsNullOrEmpty(password);
            }
        }

        /// <summary>
        /// The access mode and the selected drop-down item index share one integer. So each
        /// VistaDBDatabaseOpenMode value used here must equal the position of its item in
        /// toolStripDropDownButtonAccessMode.
        /// </summary>
        private VistaDBDatabaseOpenMode AccessMode
        {
            get
            {
                return (VistaDBDatabaseOpenMode)selAccessItem;
            }
            set
            {
                try
                {
                    // The mode is kept as its item index and the button caption follows it. An
                    // index outside the item list ends in a generic "Error" message.
                    selAccessItem = (int)value;
                    // The check runs after the assignment, so selAccessItem keeps an out-of-range
                    // value even though the caption is left unchanged.
                    if ((selAccessItem >= 0) && (selAccessItem < toolStripDropDownButtonAccessMode.DropDownItems.Count))
                        toolStripDropDownButtonAccessMode.Text = toolStripDropDownButtonAccessMode.DropDownItems[selAccessItem].Text;

                    else throw new Exception("Changing access mode error");
                }
                catch (Exception)
                {
                    MessageBox.Show("Error");
                }
            }
        }

        /// <summary>
        /// Asks for the identity seed and step expressions, then creates the identity on the
        /// column. Returns true only when the table call completes. On Cancel it returns false
        /// without opening the table, but the finally block still reloads the schema.
        /// </summary>
        private bool SetIdentity(string tableName, string colName)
        {
            try
            {
                using (IdentDefaultEditForm info = new IdentDefaultEditForm())
                {
                    info.ColumnName = colName;
                    if (info.ShowDialog() == DialogResult.Cancel)
                        return false;
                    // The table is opened through the database with the flags (true, false) and
                    // disposed right after the single schema change.
                    using (VistaDB.DDA.IVistaDBTable table = database.OpenTable(tableName, true, false))
                    {
                        table.CreateIdentity(colName, info.SeedExpression, info.StepExpression);
                    }
                }
                return true;
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Set Identity");
                return false;
            }
            catch
            {
                Debug.Assert(true, "Unhandled exception raised in the SetIdentity method");
                return false;
            }
            finally
            {
                // The finally block runs on every path (success, Cancel, VistaDB error, other
                // exception), so the column view always reflects the schema as it is on disk.
                LoadTableSchema(tableName, true);
                GetColumnProperty(false);
            }
        }

        /// <summary>
        /// Asks for Yes/No confirmation before dropping the identity; "No" returns false. As in
        /// SetIdentity, the finally block reloads the schema and column view on every path.
        /// </summary>
        private bool DropIdentity(string tableName, string colName)
        {
            try
            {
                if (MessageBox.Show("Do you want to drop identity on the column " + colName, MainForm.WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    return false;

                using (VistaDB.DDA.IVistaDBTable table = database.OpenTable(tableName, true, false))
                {
                    // The identity is removed by column name within the table opened just above.
                    table.DropIdentity(colName);
                }
                return true;
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Drop Identity");
                return false;
            }
            catch
            {
                Debug.Assert(true, "Unhandled exception raised in the DropIdentity method");
                return false;
            }
            finally
            {
                LoadTableSchema(tableName, true);
                GetColumnProperty(false);
            }
        }

        private void SetOperationStatus(string operationName, int operationStatus)
        {
        }

        /// <summary>
        /// Same flow as SetIdentity, but it creates a default value from the dialog's expression,
        /// use-in-update flag and description.
        /// </summary>
        private bool SetDefaultValue(string tableName, string colName)
        {
            try
            {
                using (IdentDefaultEditForm info = new IdentDefaultEditForm())
                {
                    info.ColumnName = colName;
                    // DefValueEdit is called before ShowDialog, so the form is configured before
                    // it is shown.
                    info.DefValueEdit();
                    if (info.ShowDialog() == DialogResult.Cancel)
                        return false;

                    using (VistaDB.DDA.IVistaDBTable table = database.OpenTable(tableName, true, false))
                    {
                        // All four values are taken from the dialog after it closes with a result
                        // other than Cancel.
                        table.CreateDefaultValue(colName, info.Vexpression, info.UseInUpdate, info.DefaultDescription);
                    }
                }
                return true;
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Set Default Value");
                return false;
            }
            catch
            {
                Debug.Assert(true, "Unhandled exception raised in the SetDefaultMethod method");
                return false;
            }
            finally
            {
                LoadTableSchema(tableName, true);
                GetColumnProperty(false);
            }
        }

        /// <summary>
        /// Confirms, then removes the column's default value. Like the other editors, it reloads
        /// the schema in finally even when the user answers "No".
        /// </summary>
        private bool DropDefaultValue(string tableName, string colName)
        {
            try
            {
                if (MessageBox.Show("Do you want to drop default value on the column " + colName, MainForm.WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    return false;

                using (VistaDB.DDA.IVistaDBTable table = database.OpenTable(tableName, true, false))
                {
                    table.DropDefaultValue(colName);
                }
                return true;
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Drop Identity");
                return false;
            }
            catch
            {
                Debug.Assert(true, "Unhandled exception raised in the DropIdentity method");
                return false;
            }
            finally
            {
                LoadTableSchema(tableName, true);
                GetColumnProperty(false);
            }
        }

        /// <summary>
        /// Restores the window and user settings. Registry.GetValue returns null for a missing
        /// value. Convert turns null into 0 or false, but ToString on null throws, and any
        /// exception falls back to SetDefaultSettings for the rest. Values read before the failure
        /// stay applied.
        /// </summary>
        private void LoadSettingsFromRegister()
        {
            try
            {
                object accessMode = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, accessModeKey, null);
                // A missing access-mode value converts to 0, which selects the first drop-down
                // item.
                selAccessItem = Convert.ToInt32(accessMode);

                object cacheSizeValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, cacheSizeKey, null);
                cacheSize = Convert.ToInt32(cacheSizeValue);

                // An index outside the drop-down items throws here. The catch then applies
                // SetDefaultSettings after selAccessItem and cacheSize are already set.
                toolStripDropDownButtonAccessMode.Text = toolStripDropDownButtonAccessMode.DropDownItems[selAccessItem].Text;

                object nullTextValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, nullTextKey, null);
                nullText = nullTextValue.ToString();

                object autoOpenDbValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, autoOpenDatabaseKey, null);
                // A missing value means true. The saved value is a bool, which Registry.SetValue
                // stores as the string "True" or "False"; Convert.ToBoolean parses those back.
                autoOpenDatabase = (autoOpenDbValue == null) || Convert.ToBoolean(autoOpenDbValue);

                object windowMaximizedValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, winMaximizedKey, null);
                // Flags are stored as 0 or 1 by SaveSettingsToRegister, so only the string "1"
                // counts as set.
                if (windowMaximizedValue.ToString() == "1")
                {
                    this.WindowState = FormWindowState.Maximized;
                }
                else
                {
                    this.WindowState = FormWindowState.Normal;
                }

                object winLeftPosValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, winLeftPosKey, null);
                // Position is restored before size. With the window maximized just above, these
                // set the bounds it returns to when restored.
                this.Left = Convert.ToInt32(winLeftPosValue);

                object winTopPosValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, winTopPosKey, null);
                this.Top = Convert.ToInt32(winTopPosValue);

                object winHeightValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, winHeightKey, null);
                this.Height = Convert.ToInt32(winHeightValue);

                object winWidthValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, winWidthKey, null);
                this.Width = Convert.ToInt32(winWidthValue);

                object nullTextFontFamilyValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, nullTextFontFamilyKey, null);
                object nullTextFontSizeValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, nullTextFontSizeKey, null);
                // The font size was written as a float, which the registry holds as a string and
                // Convert.ToSingle parses here. FontFamily throws for a family name that is not
                // installed, which sends the method to SetDefaultSettings.
                nullFont = new Font(new FontFamily(nullTextFontFamilyValue.ToString()), Convert.ToSingle(nullTextFontSizeValue));
                object nullTextColorValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, nullTextColorKey, null);
                // The colour round-trips as the Int32 from Color.ToArgb, including alpha.
                nullColor = Color.FromArgb(Convert.ToInt32(nullTextColorValue));

                object autoSaveConfigFileValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, autoSaveConfigKey, null);
                // Saved as Convert.ToInt32 of the flag, a DWORD 0 or 1, so its ToString is "0" or
                // "1".
                if (autoSaveConfigFileValue.ToString() == "1")
                    autoSaveConfigFile = true;
                else
                    autoSaveConfigFile = false;

                object autoOpenConfigFileValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, autoOpenConfigKey, null);
                if (autoOpenConfigFileValue.ToString() == "1")
                    autoOpenConfigFile = true;
                else
                    autoOpenConfigFile = false;

                object maxPathsCountValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, maxPathsCountKey, null);
                // Convert would turn a missing count into 0 silently, so these throws route
                // missing values to SetDefaultSettings.
                if (maxPathsCountValue == null)
                    throw new Exception("Can't load pathsCount from registry!");
                maxPathsCount = Convert.ToInt32(maxPathsCountValue);
                object lastPathsValue = Microsoft.Win32.Registry.GetValue(Common.baseRegistryPath, lastPathsKey, null);
                if (lastPathsValue == null)
                    throw new Exception("Can't load last paths from registry!");
                // The paths were saved as a MultiString value, which Registry.GetValue returns as
                // string[]. Any other stored kind fails this cast and also goes to the catch.
                foreach (object path in (string[])lastPathsValue)
                {
                    // Paths are appended to lastPaths in their stored order.
                    lastPaths.Add(path.ToString());
                }
                // Reached only when every value above loaded without an exception.
                ShowDBPaths();
            }
            catch
            {
                SetDefaultSettings();
            }
        }

        /// <summary>
        /// Loads the database configuration, doing nothing when no database is open. By default it
        /// reads the database file's path with its extension replaced, e.g. "C:\data\shop.vdb5"
        /// becomes "C:\data\shop.vdc5". Any failure, such as a missing file, is swallowed with no
        /// message.
        /// </summary>
        private void LoadDBConfiguration(bool showOpenDialog)
        {
            if (database == null)
                return;

            try
            {
                string dbConfigFilename = Path.ChangeExtension(fileName, "vdc5");
                // With the dialog, the user may pick any file. The dialog opens in the database's
                // folder, and Cancel returns without loading.
                if (showOpenDialog)
                {
                    using (OpenFileDialog ofdLoadConfiguration = new OpenFileDialog())
                    {
                        ofdLoadConfiguration.DefaultExt = "vdc5";
                        ofdLoadConfiguration.Filter = "Configuration files (*.vdc5)|*.vdc5|All files (*.*)|*.*";
                        ofdLoadConfiguration.FilterIndex = 0;
                        ofdLoadConfiguration.InitialDirectory = Path.GetDirectoryName(dbConfigFilename);
                        if (ofdLoadConfiguration.ShowDialog() == DialogResult.Cancel)
                            return;
                        dbConfigFilename = ofdLoadConfiguration.FileName;
                    }
                }

                dbConfig.LoadConfigurationFromFile(dbConfigFilename);
            }
            catch
            {
                // some error - silent
            }
        }

        /// <summary>
        /// Mirror of LoadDBConfiguration: it saves to the .vdc5 path beside the database, or to the
        /// file chosen in the dialog, and swallows every exception.
        /// </summary>
        private void SaveDBConfiguration(bool showSaveDialog)
        {
            if (database == null)
                return;

            try
            {
                string dbConfigFilename = Path.ChangeExtension(fileName, "vdc5");
                if (showSaveDialog)
                {
                    using (SaveFileDialog sfdSaveConfiguration = new SaveFileDialog())
                    {
                        sfdSaveConfiguration.DefaultExt = "vdc5";
                        sfdSaveConfiguration.Filter = "Configuration files (*.vdc5)|*.vdc5|All files (*.*)|*.*";
                        sfdSaveConfiguration.FilterIndex = 0;
                        sfdSaveConfiguration.InitialDirectory = Path.GetDirectoryName(dbConfigFilename);
                        // The dialog is pre-filled with the full default path, so accepting it
                        // unchanged writes next to the database.
                        sfdSaveConfiguration.FileName = dbConfigFilename;
                        if (sfdSaveConfiguration.ShowDialog() == DialogResult.Cancel)
                            return;
                        dbConfigFilename = sfdSaveConfiguration.FileName;
                    }
                    // A file dialog may change the process's current directory, so it is set back
                    // to the database file's folder. The save uses the full path from the dialog,
                    // so this line does not affect where the file goes.
                    Directory.SetCurrentDirectory(Path.GetDirectoryName(fileName));
                }
                dbConfig.SaveConfigurationToFile(dbConfigFilename);
            }
            catch (Exception)
            {
                // some error - silent
            }
        }

        /// <summary>
        /// Writes all settings that LoadSettingsFromRegister reads back. Int values are stored as
        /// DWORDs. Strings are stored as strings, and the bool and float values as their ToString
        /// text. Nothing here catches registry errors.
        /// </summary>
        private void SaveSettingsToRegister()
        {
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, accessModeKey, selAccessItem);
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, nullTextKey, nullText);
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, cacheSizeKey, cacheSize);
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, autoOpenDatabaseKey, autoOpenDatabase);
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, nullTextFontFamilyKey, nullFont.FontFamily.Name);
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, nullTextFontSizeKey, nullFont.Size);
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, nullTextColorKey, nullColor.ToArgb());
            // Only the Normal state saves the current bounds with flag 0. Every other state,
            // minimized included, saves flag 1 and the bounds recorded before resizing, so the
            // next start opens maximized.
            if (this.WindowState == FormWindowState.Normal)
            {
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winMaximizedKey, 0);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winLeftPosKey, this.Left);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winTopPosKey, this.Top);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winHeightKey, this.Height);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winWidthKey, this.Width);
            }
            else
            {
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winMaximizedKey, 1);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winLeftPosKey, pointBeforeResize.X);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winTopPosKey, pointBeforeResize.Y);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winHeightKey, sizeBeforeResize.Height);
                Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, winWidthKey, sizeBeforeResize.Width);
            }
            // Convert.ToInt32 turns the flags into 0 or 1, which matches the "1" comparison used
            // when loading.
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, autoSaveConfigKey, Convert.ToInt32(autoSaveConfigFile));
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, autoOpenConfigKey, Convert.ToInt32(autoOpenConfigFile));
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, maxPathsCountKey, maxPathsCount);
            // lastPaths is copied into a string[] because a MultiString value needs a string
            // array. An empty list writes an empty array.
            string[] pathsArray = new string[lastPaths.Count];
            for (int i = 0; i < pathsArray.Length; i++)
            {
                pathsArray[i] = lastPaths[i].ToString();
            }
            Microsoft.Win32.Registry.SetValue(Common.baseRegistryPath, lastPathsKey, pathsArray, RegistryValueKind.MultiString);
        }
    }
}
