/*
 * Fills the shared listViewMain with the properties of whatever database object is selected in
 * mainTreeView. Each Get method first calls PrepareListView to clear the items and set headers for
 * its TypeOfInfo. It then reads from this.database or this.currentTableSchema, or runs a query
 * through LoadViewsInformation, and adds rows placed in groups by their index in
 * listViewMain.Groups. The object name comes from the selected node's text, and sometimes from its
 * parent's or grandparent's text, so each method depends on the tree's shape. Several methods
 * catch errors and show them in a box, while others let exceptions reach the caller.
 */
using DBASampleTool.Extra;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Text;
using System.Timers;
using System.Collections;
using System.Windows.Forms;
using VistaDB;
using VistaDB.Diagnostic;

using VistaDB.DDA;

using VistaDB.Provider;
using System.Data.Common;

namespace DBASampleTool
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Resets the list for the given kind of node. Items are always cleared, while checkboxes,
        /// label editing and the context menu go back to off. Where a case returns early when
        /// updateColumns is false, the existing column headers are kept, so a caller refreshing the
        /// same kind of node should pass false. A width of -2 makes Windows Forms size the column
        /// to its header, and the last column fills the remaining width.
        /// </summary>
        public void PrepareListView(TypeOfInfo infoType, bool updateColumns)
        {
            // constantly clear list
            this.listViewMain.Items.Clear();
            // These three settings are reset on every call. Only the cases that turn them back on
            // keep them: Column for the context menu, and ClrProcs for checkboxes and label
            // editing. Every other kind of node gets a plain list.
            this.listViewMain.CheckBoxes = false;
            this.listViewMain.LabelEdit = false;
            this.listViewMain.ContextMenuStrip = null;
            
            // A TypeOfInfo value with no case here keeps whatever headers the previous view left,
            // with the items already cleared above.
            switch (infoType)
            {
                // Cases with no updateColumns check, like this one, rebuild their headers on every
                // call. The false that GetTablesProperty passes therefore changes nothing here.
                case TypeOfInfo.Tables:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Table", 200);
                    this.listViewMain.Columns.Add("Row Count", -2);
                    break;

                case TypeOfInfo.Triggers:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 200);
                    this.listViewMain.Columns.Add("Table", 200);
                    this.listViewMain.Columns.Add("Action", 100);
                    this.listViewMain.Columns.Add("Assembly", 100);
                    this.listViewMain.Columns.Add("Full Hosted Name", 150);
                    this.listViewMain.Columns.Add("Signature", 150);
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                case TypeOfInfo.Trigger:
                    // With updateColumns false, the method returns here and keeps the headers
                    // already shown. The items, checkboxes and menu were reset above in any case.
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Assembly:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Table:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Columns:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 100);
                    this.listViewMain.Columns.Add("Type", 80);
                    this.listViewMain.Columns.Add("Max Length", 80);
                    this.listViewMain.Columns.Add("System Type", 100);
                    this.listViewMain.Columns.Add("Encoding", 175);
                    this.listViewMain.Columns.Add("Null", 40);
                    this.listViewMain.Columns.Add("Identity", 50);
                    this.listViewMain.Columns.Add("Encrypted", 70);
                    // Added without a width, so this header gets the list view's default column
                    // width instead of a fixed size.
                    this.listViewMain.Columns.Add("Caption");
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                case TypeOfInfo.Column:
                    // The column context menu is attached before the early return so it is present
                    // even when headers are kept.
                    this.listViewMain.ContextMenuStrip = this.contextMenuColProp;
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Constraint:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Index:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Relationship:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                case TypeOfInfo.Relationships:
                    // Unlike the Tables and Views lists, the relationships list honours
                    // updateColumns, so its headers survive a refresh when the caller passes
                    // false.
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 100);
                    this.listViewMain.Columns.Add("Primary Table", 80);
                    this.listViewMain.Columns.Add("Foreign Table", 80);
                    this.listViewMain.Columns.Add("Foreign Key", 80);
                    this.listViewMain.Columns.Add("Update Integrity", 100);
                    this.listViewMain.Columns.Add("Delete Integrity", 100);
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                 case TypeOfInfo.ViewColumn:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                 case TypeOfInfo.ViewColumns:
                    // Same layout as Columns, except Width and Code Page replace Max Length and
                    // Encoding. These match the COLUMN_SIZE and CODE_PAGE fields shown for a
                    // single view column.
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 100);
                    this.listViewMain.Columns.Add("Type", 80);
                    this.listViewMain.Columns.Add("Width", 50);
                    this.listViewMain.Columns.Add("System Type", 100);
                    this.listViewMain.Columns.Add("Code Page", 75);
                    this.listViewMain.Columns.Add("Null", 40);
                    this.listViewMain.Columns.Add("Identity", 50);
                    this.listViewMain.Columns.Add("Encrypted", 70);
                    this.listViewMain.Columns.Add("Caption");
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                 case TypeOfInfo.View:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                 case TypeOfInfo.Views:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 200);
                    this.listViewMain.Columns.Add("Script", 200);
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                 case TypeOfInfo.Assemblies:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 150);
                    this.listViewMain.Columns.Add("Runtime version", 100);
                    this.listViewMain.Columns.Add("Full Name", -2);
                    break;

                  case TypeOfInfo.ClrProcs:
                    // Rows can be checked and renamed only when the tool is not read-only.
                    this.listViewMain.CheckBoxes = !this.ReadOnly;
                    this.listViewMain.LabelEdit = !this.ReadOnly;
                    // Here updateColumns guards only the headers. The checkbox and label-edit
                    // settings above are applied on every call, because this case ends with break
                    // and has no early return.
                    if (updateColumns)
                    {
                        this.listViewMain.Columns.Clear();
                        this.listViewMain.Columns.Add("CLR Name", 180);
                        this.listViewMain.Columns.Add("Full Hosted Name", 200);
                        this.listViewMain.Columns.Add("CLR Signature", 400);
                        this.listViewMain.Columns.Add("Description", -2);
                    }
                    break;

                  case TypeOfInfo.ClrProc:
                    if (!updateColumns) return;
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;                   

                  case TypeOfInfo.StoredProcs:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Procedure Name", 300);
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                  case TypeOfInfo.Udfs:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("UDF Function Name", 300);
                    this.listViewMain.Columns.Add("Description", -2);
                    break;

                   // Both kinds of routine share the same two-column property layout.
                   case TypeOfInfo.StoredProc:
                   case TypeOfInfo.Udf:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;

                   case TypeOfInfo.StoredProcParams:
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Name", 300);
                    this.listViewMain.Columns.Add("Type", 100);
                    this.listViewMain.Columns.Add("Direction", 100);
                    this.listViewMain.Columns.Add("Default Value", -2);
                    break;

                   case TypeOfInfo.Programmability:
                    this.listViewMain.Columns.Clear();
                    // A single untitled column that fills the width.
                    this.listViewMain.Columns.Add(string.Empty, -2);
                    break;

                   case TypeOfInfo.StoredProcParam:
                    // Rebuilt on every call, so the updateColumns value passed by
                    // GetStoredProcParam makes no difference for this layout.
                    this.listViewMain.Columns.Clear();
                    this.listViewMain.Columns.Add("Parameter", 150);
                    this.listViewMain.Columns.Add("Value", -2);
                    break;
            }
        }
        /// <summary>
        /// Lists every table in the open database, one row each with its row count, all under the
        /// first group. Because the Tables case ignores updateColumns, passing false still rebuilds
        /// the headers.
        /// </summary>
        public void GetTablesProperty()
        {
            try
            {
                this.PrepareListView(TypeOfInfo.Tables, false);
                this.listViewMain.Items.Clear();
                // The names are copied into a list before the loop. Each one is then used twice:
                // as the row text, and to open the table for its count.
                ArrayList list = new ArrayList(new List<string>(this.database.GetTableNames()));
                foreach (object tableName in list)
                {
                    // Image index 5 of the list view's image list marks a table row.
                    ListViewItem item = this.listViewMain.Items.Add(tableName.ToString(), 5);
                    // Group indexes are positions in listViewMain.Groups throughout this file, so
                    // the order in which groups are created must not change.
                    item.Group = this.listViewMain.Groups[0];
                    // Every table is opened once per listing, so the time this takes grows with
                    // the number of tables. If one table fails to open, the VistaDBException ends
                    // the loop and the rows added so far stay.
                    using (IVistaDBTable table = this.database.OpenTable(tableName.ToString(), true, true))
                    {
                        // N0 adds group separators with no decimals, for example 12345 shows as
                        // "12,345" in an English culture. The table is disposed right after
                        // reading the count.
                        item.SubItems.Add(table.RowCount.ToString("N0"));
                    }
                }
            }
            catch (VistaDBException error)
            {
                // Only VistaDBException is handled here. Any other exception type reaches the
                // caller.
                VistaDBErrorBox.Show(error, MainForm.WindowTitle);
            }
        }
       
        /// <summary>
        /// Runs one of three queries against the current database through a temporary ADO.NET
        /// connection and returns the result as a DataTable. Callers read the result by column
        /// name, such as VIEW_NAME or COLUMN_NAME, so the result columns of GetViews() and
        /// GetViewColumns() are part of what this method must keep.
        /// </summary>
        private DataTable LoadViewsInformation(string viewName, bool loadData)
        {
            DataTable dataTable = new DataTable();
            try
            {
                string query = string.Empty;
                // A null view name lists every view. Otherwise loadData chooses between the view's
                // rows and its column metadata.
                if (viewName == null)
                    // get all views
                    query = "SELECT * FROM GetViews() ORDER BY VIEW_NAME";
                else
                {
                    // For data, the view name is wrapped in brackets with each ] doubled. A name
                    // like a]b becomes [a]]b], so it cannot end the identifier early.
                    if (loadData)
                        query = "SELECT * FROM [" + viewName.Replace("]", "]]") + "]";
                    else
                    {
                        // get view columns
                        if (viewName.IndexOf('\'') >= 0)
                            viewName = viewName.Replace("'", @"''");
                        // The name goes in as a string literal. With quotes doubled above, a name
                        // like v'1 arrives as 'v''1'.
                        query = "SELECT * FROM GetViewColumns('" + viewName + @"')";
                    }
                }
                // The connection wraps the already open database object instead of a connection
                // string. The nested using blocks dispose the adapter, the command and then the
                // connection, even when Fill throws.
                using (VistaDBConnection conn = new VistaDBConnection(this.database))
                {
                    conn.Open();
                    using (VistaDBCommand cmd = new VistaDBCommand(query, conn))
                    {
                        using (VistaDBDataAdapter dap = new VistaDBDataAdapter(cmd))
                        {
                            // Fill creates the columns from the result schema and appends the rows
                            // to the empty table.
                            dap.Fill(dataTable);
                        }
                    }
                }
            }
            catch (VistaDBException error)
            {
                // Other exception types are not caught here and reach the caller.
                VistaDBErrorBox.Show(error, "Load View Information");
            }
            // Always returns a table. It is empty if the query failed, because the error is shown
            // and not rethrown.
            return dataTable;
        }

        /// <summary>
        /// Lists every view with its definition and description under group 9. Passing false still
        /// rebuilds the headers, because the Views case does not check the flag.
        /// </summary>
        public void GetViewsInformation()
        {
            try
            {
                this.PrepareListView(TypeOfInfo.Views, false);
                DataTable viewsTable = this.LoadViewsInformation(null, false);
                if (viewsTable == null)
                {
                    MessageBox.Show("Can't load views information", MainForm.WindowTitle, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
                foreach (DataRow row in viewsTable.Rows)
                {
                    // ToString turns a DBNull field into an empty string, so a view with no
                    // description shows an empty cell.
                    string viewName = row["VIEW_NAME"].ToString();
                    string viewDefinition = row["VIEW_DEFINITION"].ToString();
                    string viewDescription = row["DESCRIPTION"].ToString();

                    // Image index 9 marks a view row.
                    ListViewItem pItem = this.listViewMain.Items.Add(viewName, 9);
                    pItem.Group = this.listViewMain.Groups[9];
                    pItem.SubItems.Add(viewDefinition);
                    pItem.SubItems.Add(viewDescription);
                }
            }
            catch (Exception error)
            {
                // This catch covers every exception type, including ones raised while building
                // rows, so it also reports errors that LoadViewsInformation does not.
                VistaDBErrorBox.Show(error, "Getting views information");
                return;
            }
        }

        /// <summary>
        /// Shows the properties of the column named by the selected tree node, read from
        /// currentTableSchema. That field must already hold the schema of the table that owns the
        /// node. The method also enables or disables the identity and default-value items of the
        /// column context menu to match the column.
        /// </summary>
        public void GetColumnProperty(bool updateColumns)
        {
            try
            {
                this.PrepareListView(TypeOfInfo.Column, updateColumns);
                // A null selected node throws here, and the catch below reports it.
                string selectedNodeName = this.mainTreeView.SelectedNode.Text;
                IVistaDBColumnAttributes columnAttrs = this.currentTableSchema[selectedNodeName];
                // Turns a missing column into an exception so the catch below shows the message
                // and the list stays partly filled.
                if (columnAttrs == null)
                    throw new NullReferenceException(string.Format("Column {0} doesn't exist", selectedNodeName));
                // Both lookups use the column name, and a null result means the column has no
                // identity or no default value. When the column itself is missing, the exception
                // above is thrown before any menu item is touched, so the menu keeps the enabled
                // states set for the previous column.
                IVistaDBIdentityInformation identInfo = this.currentTableSchema.Identities[selectedNodeName];
                IVistaDBDefaultValueInformation defValueInfo = this.currentTableSchema.DefaultValues[selectedNodeName];

                ListViewItem newListViewItem = this.listViewMain.Items.Add("Type");
                newListViewItem.Group = this.listViewMain.Groups[3];
                newListViewItem.SubItems.Add(columnAttrs.Type.ToString());
                // For an extended type, MaxLength is multiplied by the database page size. For
                // example, MaxLength 2 with page size 8 shows as 16. Other types show MaxLength as
                // it is.
                int maxLength = columnAttrs.ExtendedType ?
                    columnAttrs.MaxLength * this.database.PageSize : columnAttrs.MaxLength;
                // A row is added only when the length is positive, so a type with MaxLength 0
                // shows no Max Length row.
                if (maxLength > 0)
                {
                    newListViewItem = this.listViewMain.Items.Add("Max Length");
                    newListViewItem.Group = this.listViewMain.Groups[3];
                    newListViewItem.SubItems.Add(maxLength.ToString());
                }
                newListViewItem = this.listViewMain.Items.Add("System Type");
                newListViewItem.Group = this.listViewMain.Groups[3];
                newListViewItem.SubItems.Add(columnAttrs.SystemType.ToString());
                int codePage = columnAttrs.CodePage;
                if (codePage > 0)
                {
                    newListViewItem = this.listViewMain.Items.Add("Encoding");
                    newListViewItem.Group = this.listViewMain.Groups[3];
                    // Encoding.GetEncoding throws for a code page the platform does not know. The
                    // outer catch then reports it, and the remaining rows are not added.
                    newListViewItem.SubItems.Add(System.Text.Encoding.GetEncoding(codePage).EncodingName
                        + " (" + codePage.ToString() + ')');
                }
                newListViewItem = this.listViewMain.Items.Add("Allow Null");
                newListViewItem.Group = this.listViewMain.Groups[3];
                newListViewItem.SubItems.Add(columnAttrs.AllowNull ? "Yes" : "No");
                // Identity and default value exclude each other in the menu. An identity column
                // cannot get a default, and dropping the identity is allowed only when one exists.
                if (identInfo != null)
                {
                    this.dropIdentityToolStripMenuItem.Enabled = true;
                    this.setDefaultValueToolStripMenuItem.Enabled = false;
                    var it = this.listViewMain.Items.Add("Identity Seed Value");
                    it.Group = this.listViewMain.Groups[3];
                    // SeedValue and StepExpression are added as text, unchanged.
                    it.SubItems.Add(identInfo.SeedValue);
                    it = this.listViewMain.Items.Add("Identity Step Expression");
                    it.Group = this.listViewMain.Groups[3];
                    it.SubItems.Add(identInfo.StepExpression);
                }
                else
                {
                    this.dropIdentityToolStripMenuItem.Enabled = false;
                    this.setDefaultValueToolStripMenuItem.Enabled = true;
                }
                // The drop-default item depends only on defValueInfo, while set-default was
                // decided above by identity alone. A column with a default and no identity
                // therefore shows both set-default and drop-default enabled.
                if (defValueInfo != null)
                {
                    this.dropDefaultValueToolStripMenuItem.Enabled = true;
                    var it = this.listViewMain.Items.Add("Default Value Expression");
                    it.Group = this.listViewMain.Groups[3];
                    // Expression is converted with ToString, so the row shows the default's
                    // expression text.
                    it.SubItems.Add(defValueInfo.Expression.ToString());
                    it = this.listViewMain.Items.Add("Use Default Value In Update");
                    it.Group = this.listViewMain.Groups[3];
                    it.SubItems.Add(defValueInfo.UseInUpdate.ToString());
                }
                else
                    this.dropDefaultValueToolStripMenuItem.Enabled = false;
                var it1 = this.listViewMain.Items.Add("Encrypted");
                it1.Group = this.listViewMain.Groups[3];
                it1.SubItems.Add(columnAttrs.Encrypted ? "Yes" : "No");
                var it2 = this.listViewMain.Items.Add("Caption");
                it2.Group = this.listViewMain.Groups[3];
                it2.SubItems.Add(columnAttrs.Caption);
                var it3 = this.listViewMain.Items.Add("Description");
                it3.Group = this.listViewMain.Groups[3];
                it3.SubItems.Add(columnAttrs.Description);
                var it4 = this.listViewMain.Items.Add("Read Only");
                it4.Group = this.listViewMain.Groups[3];
                it4.SubItems.Add(columnAttrs.ReadOnly ? "Yes" : "No");
                // The packed flag is shown only for the large text and binary types.
                if (columnAttrs.Type == VistaDBType.Text || columnAttrs.Type == VistaDBType.NText
                    || columnAttrs.Type == VistaDBType.VarBinary)
                {
                    var it5 = this.listViewMain.Items.Add("Packed");
                    it5.Group = this.listViewMain.Groups[3];
                    it5.SubItems.Add(columnAttrs.Packed ? "Yes" : "No");
                }
                // Identity can be set only on integer column types.
                if (columnAttrs.Type == VistaDBType.SmallInt || columnAttrs.Type == VistaDBType.Int
                    || columnAttrs.Type == VistaDBType.BigInt)
                    this.setIdentityToolStripMenuItem.Enabled = true;
                else
                    this.setIdentityToolStripMenuItem.Enabled = false;
                // ExtendedType is the same flag that chose the page-size multiplication for the
                // Max Length row above.
                var it6 = this.listViewMain.Items.Add("Extended Type");
                it6.Group = this.listViewMain.Groups[3];
                it6.SubItems.Add(columnAttrs.ExtendedType ? "Yes" : "No");
            }
            catch (Exception exception)
            {
                // Rows added before the failure stay in the list beside the error box.
                VistaDBErrorBox.Show(exception, "Getting column properties");
            }
        }

        /// <summary>
        /// Shows the metadata of one view column, found by name in the view's GetViewColumns
        /// result. Unlike GetColumnProperty, it runs a query on each call and touches no context
        /// menu items.
        /// </summary>
        private void GetViewColumnInformation(bool needUpdate)
        {
            try
            {
                // The list is cleared before the node checks, so an early return still leaves an
                // empty list.
                this.PrepareListView(TypeOfInfo.ViewColumn, needUpdate);

                if (this.mainTreeView.SelectedNode == null)
                    return;
                if (this.mainTreeView.SelectedNode.Parent == null)
                    return;
                if (this.mainTreeView.SelectedNode.Parent.Parent == null)
                    return;

                // The view node is expected two levels above a column node, with a grouping node
                // between them. The checks above return early for shallower selections.
                string viewName = this.mainTreeView.SelectedNode.Parent.Parent.Text;
                string colName = this.mainTreeView.SelectedNode.Text;
                // Passing false selects the GetViewColumns metadata query instead of the view's
                // rows.
                DataTable resultTable = this.LoadViewsInformation(viewName, false);

                // The DataTable filter expression needs quotes doubled as well. Anything other
                // than exactly one match leaves the list empty.
                DataRow[] rows = resultTable.Select("COLUMN_NAME = '" + colName.Replace("'", "''") + '\'');
                if (rows == null || rows.Length != 1)
                    return;

                DataRow currentColInfo = rows[0];
                // Convert.ToString turns DBNull into an empty string. Convert.ToBoolean and
                // Convert.ToInt32 throw on DBNull, so a null in any flag or size field ends the
                // method in the bare catch below.
                string baseColumnName = Convert.ToString(currentColInfo["BASE_COLUMN_NAME"]);
                string dataTypeName = Convert.ToString(currentColInfo["DATA_TYPE_NAME"]);
                bool isExtendedType = Convert.ToBoolean(currentColInfo["IS_EXTENDED_TYPE"]);
                int columnSize = Convert.ToInt32(currentColInfo["COLUMN_SIZE"]);
                int codePage = Convert.ToInt32(currentColInfo["CODE_PAGE"]);
                bool encrypted = Convert.ToBoolean(currentColInfo["ENCRYPTED"]);
                string columnCaption = Convert.ToString(currentColInfo["COLUMN_CAPTION"]);
                string columnDescription = Convert.ToString(currentColInfo["COLUMN_DESCRIPTION"]);
                bool isUnique = Convert.ToBoolean(currentColInfo["IS_UNIQUE"]);
                bool isKey = Convert.ToBoolean(currentColInfo["IS_KEY"]);
                bool allowNull = Convert.ToBoolean(currentColInfo["ALLOW_NULL"]);

                string strIdentValue = Convert.ToString(currentColInfo["IDENTITY_VALUE"]);
                string strIdentStep = Convert.ToString(currentColInfo["IDENTITY_STEP"]);
                string strIdentSeed = Convert.ToString(currentColInfo["IDENTITY_SEED"]);

                string strDefValue = Convert.ToString(currentColInfo["DEFAULT_VALUE"]);
                bool isUseDefValueInUpdate = Convert.ToBoolean(currentColInfo["USE_DEFVAL_IN_UPDATE"]);

                // Every row goes into group 3, the same group GetColumnProperty uses for table
                // columns.
                ListViewItem tmpItem = this.listViewMain.Items.Add("Base Column Name");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(baseColumnName);

                tmpItem = this.listViewMain.Items.Add("Ordinal");
                tmpItem.Group = this.listViewMain.Groups[3];

                tmpItem = this.listViewMain.Items.Add("Data Type");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(dataTypeName);

                tmpItem = this.listViewMain.Items.Add("Is Extended");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(isExtendedType ? "Yes" : "No");

                // A zero width or zero code page means "not applicable", so that row is left out.
                if (columnSize != 0)
                {
                    tmpItem = this.listViewMain.Items.Add("Width");
                    tmpItem.Group = this.listViewMain.Groups[3];
                    tmpItem.SubItems.Add(columnSize.ToString());
                }
                if (codePage != 0)
                {
                    tmpItem = this.listViewMain.Items.Add("Code Page");
                    tmpItem.Group = this.listViewMain.Groups[3];
                    tmpItem.SubItems.Add(codePage.ToString());
                }

                tmpItem = this.listViewMain.Items.Add("Encrypted");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(encrypted ? "Yes" : "No");

                tmpItem = this.listViewMain.Items.Add("Caption");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(columnCaption);

                tmpItem = this.listViewMain.Items.Add("Description");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(columnDescription);

                tmpItem = this.listViewMain.Items.Add("Is Unique");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(isUnique ? "Yes" : "No");

                tmpItem = this.listViewMain.Items.Add("Is Key");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(isKey ? "Yes" : "No");

                tmpItem = this.listViewMain.Items.Add("Allow Null");
                tmpItem.Group = this.listViewMain.Groups[3];
                tmpItem.SubItems.Add(allowNull ? "Yes" : "No");

                // Identity step and seed are shown only when IDENTITY_VALUE is non-empty, even
                // though they are read from their own fields.
                if (!string.IsNullOrEmpty(strIdentValue))
                {
                    tmpItem = this.listViewMain.Items.Add("Identity Step");
                    tmpItem.Group = this.listViewMain.Groups[3];
                    tmpItem.SubItems.Add(strIdentStep);

                    tmpItem = this.listViewMain.Items.Add("Identity Seed");
                    tmpItem.Group = this.listViewMain.Groups[3];
                    tmpItem.SubItems.Add(strIdentSeed);
                }

                // The default value and its update flag are shown together, and only when
                // DEFAULT_VALUE has text.
                if (!string.IsNullOrEmpty(strDefValue))
                {
                    tmpItem = this.listViewMain.Items.Add("Default Value");
                    tmpItem.Group = this.listViewMain.Groups[3];
                    tmpItem.SubItems.Add(strDefValue);

                    tmpItem = this.listViewMain.Items.Add("Use Default In Update");
                    tmpItem.Group = this.listViewMain.Groups[3];
                    tmpItem.SubItems.Add(isUseDefValueInUpdate ? "Yes" : "No");
                }
            }
            catch (VistaDBException exception)
            {
                // Only the message text is shown here, without the window title the other methods
                // pass.
                MessageBox.Show(exception.Message);
            }
            catch
            {
                // Debug.Assert(false) shows only in debug builds. In a release build, any other
                // exception ends the method silently and keeps the rows added so far.
                Debug.Assert(false, "Unhandled Exception in the GetViewColumnInformation method");
            }
        }

        /// <summary>
        /// Shows the properties of the index named by the selected node, taken from
        /// currentTableSchema.Indexes, under group 5.
        /// </summary>
        public void GetIndexProperty(bool updateColumns)
        {
            try
            {
                this.PrepareListView(TypeOfInfo.Index, updateColumns);
                IVistaDBIndexInformation idxAttrs = this.currentTableSchema.Indexes[this.mainTreeView.SelectedNode.Text];
                // A missing index is raised as an exception so the catch below reports it.
                if (idxAttrs == null)
                    throw new Exception("Index information doesn't exist");

                ListViewItem tmpItem = this.listViewMain.Items.Add("Type of index");
                tmpItem.Group = this.listViewMain.Groups[5];
                // A full-text index shows only its type and key expression. The primary, unique
                // and foreign-key flags are listed for standard indexes only.
                if (idxAttrs.FullTextSearch)
                    tmpItem.SubItems.Add("FTS index");
                else
                {
                    tmpItem.SubItems.Add("Standard index");
                    
                    var it = this.listViewMain.Items.Add("Primary Key");
                    it.Group = this.listViewMain.Groups[5];
                    it.SubItems.Add(idxAttrs.Primary ? "Yes" : "No");
                    
                    var it1 = this.listViewMain.Items.Add("Unique");
                    it1.Group = this.listViewMain.Groups[5];
                    it1.SubItems.Add(idxAttrs.Unique ? "Yes" : "No");
                    
                    var it2 = this.listViewMain.Items.Add("Foreign Key Constraint");
                    it2.Group = this.listViewMain.Groups[5];
                    it2.SubItems.Add(idxAttrs.FKConstraint ? "Yes" : "No");
                } 

                // The key expression row is added for both kinds of index, after any flag rows.
                tmpItem = this.listViewMain.Items.Add("Key Expression");
                tmpItem.Group = this.listViewMain.Groups[5];
                tmpItem.SubItems.Add(idxAttrs.KeyExpression);
            }
            catch (Exception exception)
            {
                VistaDBErrorBox.Show(exception, "Loading index properties");
            }
        }

        /// <summary>
        /// Lists every relationship in the database, one row each with image 8 in group 8. The
        /// subitems follow the order of the Relationships headers.
        /// </summary>
        public void GetRelationshipsInformation(bool updateColumns)
        {
            try
            {
                // Any exception, including one raised while reading the relationships, is
                // swallowed by the empty catch at the end. That leaves the rows added so far and
                // shows no message.
                this.PrepareListView(TypeOfInfo.Relationships, updateColumns);

                IVistaDBRelationshipCollection rels = this.database.Relationships;
                
                foreach (IVistaDBRelationshipInformation rela in rels.Values)
                {
                    var newItem = this.listViewMain.Items.Add(rela.Name, 8);
                    newItem.Group = this.listViewMain.Groups[8];
                    newItem.SubItems.Add(rela.PrimaryTable);
                    newItem.SubItems.Add(rela.ForeignTable);
                    newItem.SubItems.Add(rela.ForeignKey);
                    // ToString gives the text form of each integrity setting.
                    newItem.SubItems.Add(rela.UpdateIntegrity.ToString());
                    newItem.SubItems.Add(rela.DeleteIntegrity.ToString());
                    newItem.SubItems.Add(rela.Description);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Shows the single relationship named by the selected node, with each property as a row in
        /// group 7.
        /// </summary>
        public void GetRelationshipInformation(bool updateColumns)
        {
            try
            {
                this.PrepareListView(TypeOfInfo.Relationship, updateColumns);
                // The relationship is looked up by the selected node's text. If none matches, the
                // exception raised while reading it is reported by the catch below.
                IVistaDBRelationshipInformation rela = this.database.Relationships[this.mainTreeView.SelectedNode.Text];
                var it = this.listViewMain.Items.Add("Primary Table");
                it.Group = this.listViewMain.Groups[7];
                it.SubItems.Add(rela.PrimaryTable);
                var it1 = this.listViewMain.Items.Add("Foreign Table");
                it1.Group = this.listViewMain.Groups[7];
                it1.SubItems.Add(rela.ForeignTable);
                var it2 = this.listViewMain.Items.Add("Foreign Key");
                it2.Group = this.listViewMain.Groups[7];
                it2.SubItems.Add(rela.ForeignKey);
                // Here Delete comes before Update, the reverse of the order in the Relationships
                // list.
                var it3 = this.listViewMain.Items.Add("Delete Integrity");
                it3.Group = this.listViewMain.Groups[7];
                it3.SubItems.Add(rela.DeleteIntegrity.ToString());
                var it4 = this.listViewMain.Items.Add("Update Integrity");
                it4.Group = this.listViewMain.Groups[7];
                it4.SubItems.Add(rela.UpdateIntegrity.ToString());
                var it5 = this.listViewMain.Items.Add("Description");
                it5.Group = this.listViewMain.Groups[7];
                it5.SubItems.Add(rela.Description);
            }
            catch (Exception exception)
            {
                MessageBox.Show(exception.Message);
            }
        }

        /// <summary>
        /// Shows the full name, runtime version and description of the assembly named by the
        /// selected node, in group 16.
        /// </summary>
        private void GetAssemblyInformation(bool updateColumns)
        {
            this.PrepareListView(TypeOfInfo.Assembly, updateColumns);

            // This method has no try block, so a failure while reading the assemblies reaches the
            // caller.
            IVistaDBAssemblyCollection assemblies = this.database.GetAssemblies();
            // Looks up the assembly by the selected node's text. If none matches, the list is left
            // empty with no message.
            IVistaDBAssemblyInformation foundAssembly = assemblies[this.mainTreeView.SelectedNode.Text];

            if (foundAssembly == null)
                return;
            var pItem = this.listViewMain.Items.Add("Full Name");
            pItem.Group = this.listViewMain.Groups[16];
            pItem.SubItems.Add(foundAssembly.FullName);
            pItem = this.listViewMain.Items.Add("Runtime version");
            pItem.Group = this.listViewMain.Groups[16];
            pItem.SubItems.Add(foundAssembly.ImageRuntimeVersion);
            pItem = this.listViewMain.Items.Add("Description");
            pItem.Group = this.listViewMain.Groups[16];
            pItem.SubItems.Add(foundAssembly.Description);
        }

        /// <summary>
        /// Lists each assembly stored in the database under group 11, with image 10 and its runtime
        /// version and full name.
        /// </summary>
        private void GetAssembliesInformation(bool updateColumns)
        {
            try
            {
                this.PrepareListView(TypeOfInfo.Assemblies, updateColumns);
                IVistaDBAssemblyCollection assemblies = this.database.GetAssemblies();

                foreach (IVistaDBAssemblyInformation asmInfo in assemblies)
                {
                    var newItem = this.listViewMain.Items.Add(asmInfo.Name, 10);
                    newItem.Group = this.listViewMain.Groups[11];
                    // The state image uses the same index as the main image.
                    newItem.StateImageIndex = 10;
                    newItem.SubItems.Add(asmInfo.ImageRuntimeVersion);
                    newItem.SubItems.Add(asmInfo.FullName);
                }
            }
            catch
            {
                // A Debug.Assert with a true condition never reports, so an exception here ends
                // the listing with no message.
                Debug.Assert(true, "Unhandled exception raised in the GetAssembliesInformation method");
            }
        }

        /// <summary>
        /// Builds a short CLR name from the last two dot-separated parts of a hosted name, so
        /// "Ns.Cls.Method" becomes "Cls_Method". It returns an empty string when the name has fewer
        /// than two dots.
        /// </summary>
        private string GetCLRFromHostedName(string hostedName)
        {
            StringBuilder sb = new StringBuilder();
            int p1 = hostedName.LastIndexOf('.');
            if (p1 < 0)
                return string.Empty;
            // Searches only the text before the last dot, so p2 is the dot that opens the
            // next-to-last part.
            int p2 = hostedName.Substring(0, p1).LastIndexOf('.');
            if (p2 < 0)
                return string.Empty;
            // For "Ns.Cls.Method", p1 is 6 and p2 is 2, so Substring(3, 3) yields "Cls".
            sb.Append(hostedName.Substring(p2 + 1, p1 - p2 - 1));
            sb.Append('_');
            // Everything after the last dot is appended. "Ns.Cls.Method" gives "Method", and a
            // trailing dot gives an empty part, so "A.B." becomes "B_".
            sb.Append(hostedName.Substring(p1 + 1));
            return sb.ToString();
        }

        /// <summary>
        /// Lists the CLR procedures that the selected assembly exposes. It checks those the
        /// database already registers under that assembly and shows them under their registered
        /// name.
        /// </summary>
        private void GetCLRProcsInformation(bool updateColumns)
        {
            try
            {
                // The ready flag stays cleared while rows are added and checked. The finally block
                // sets it again even if loading fails.
                this.listViewReady = false;
                this.PrepareListView(TypeOfInfo.ClrProcs, updateColumns);

                // The selected node is expected to sit directly under its assembly node, so the
                // parent's text is used as the assembly name.
                string selectedAssemblyName = this.mainTreeView.SelectedNode.Parent.Text;
                // If this lookup returns null, reading Procedures throws, and the bare catch below
                // handles it.
                IVistaDBAssemblyInformation assInfo = this.database.GetAssemblies()[selectedAssemblyName];
                IVistaDBClrProcedureCollection clrProcs = assInfo.Procedures;
                // This is the database-wide list of registered CLR procedures. The loop below
                // keeps only the entries for the selected assembly.
                IVistaDBClrProcedureCollection dbClrProcs = this.database.GetClrProcedures();
                Hashtable pHash = new Hashtable();
                foreach (IVistaDBClrProcedureInformation dbClrProc in dbClrProcs)
                {
                    // Keeps only registrations from the selected assembly. CompareTo is a
                    // culture-sensitive compare, not an ordinal equality test.
                    if (dbClrProc.AssemblyName.CompareTo(selectedAssemblyName) != 0)
                        continue;
                    // The key joins the assembly name and the hosted name with no separator.
                    // Hashtable.Add throws on a duplicate key, and the catch blocks below would
                    // then stop the listing.
                    pHash.Add(dbClrProc.AssemblyName + dbClrProc.FullHostedName, dbClrProc.Name);
                }
                foreach (IVistaDBClrProcedureInformation clrProc in clrProcs)
                {
                    // The row text starts as the derived short name, for example Cls_Method, and
                    // may be replaced below.
                    var newItem = this.listViewMain.Items.Add(GetCLRFromHostedName(clrProc.FullHostedName), 11);
                    newItem.Group = this.listViewMain.Groups[12];
                    newItem.ImageIndex = 11;
                    // Only procedures registered in the database for this assembly are checked.
                    // Their row text is replaced with the registered name instead of the derived
                    // CLR name.
                    if (pHash[clrProc.AssemblyName + clrProc.FullHostedName] != null)
                    {
                        // Checked is set while listViewReady is false. Changing it raises the list
                        // view's check events.
                        newItem.Checked = true;
                        newItem.Text = pHash[clrProc.AssemblyName + clrProc.FullHostedName].ToString();
                    }
                    newItem.SubItems.Add(clrProc.FullHostedName);
                    newItem.SubItems.Add(clrProc.Signature);
                    newItem.SubItems.Add(clrProc.Description);
                }
            }
            catch (VistaDBException error)
            {
                VistaDBErrorBox.Show(error, "Load Assembly Information");
            }
            catch
            {
                Debug.Assert(false, "Unhandled exception raised in the GetAssemblyInformation method");
            }
            finally
            {
                this.listViewReady = true;
            }
        }

        /// <summary>
        /// Shows one parameter of a stored procedure or function. The selected node is the
        /// parameter, and its grandparent gives both the routine name and, through its Name key,
        /// whether the routine is a procedure. With no try block, any failure reaches the caller.
        /// </summary>
        private void GetStoredProcParam(bool updateColumns)
        {
            this.PrepareListView(TypeOfInfo.StoredProcParam, updateColumns);

            var pname = this.mainTreeView.SelectedNode.Text;
            // The parameter node is expected two levels below its procedure node, so the
            // grandparent's text is the procedure name.
            var prname = this.mainTreeView.SelectedNode.Parent.Parent.Text;
            // The third argument says whether the parameter is a stored procedure's or a function's.
            var info = this.ReadSPparameterInfo(prname, pname, this.mainTreeView.SelectedNode.Parent.Parent.Name == KeyStoredProc);
            // Each property row goes into group 20, in a fixed order: name, type, ordinal,
            // direction, then default value.
            var it = this.listViewMain.Items.Add("Name");
            it.Group = this.listViewMain.Groups[20];
            it.SubItems.Add(info.Name);

            it = this.listViewMain.Items.Add("Type");
            it.Group = this.listViewMain.Groups[20];
            it.SubItems.Add(info.Type.ToString());

            it = this.listViewMain.Items.Add("Ordinal");
            it.Group = this.listViewMain.Groups[20];
            it.SubItems.Add(info.Ordinal.ToString());

            it = this.listViewMain.Items.Add("Direction");
            it.Group = this.listViewMain.Groups[20];
            // The direction is shown as Out when OutParameter is set, and as In otherwise.
            it.SubItems.Add(info.OutParameter ? "Out" : "In");

            it = this.listViewMain.Items.Add("Default Value");
            it.Group = this.listViewMain.Groups[20];
            it.SubItems.Add(info.DefaultValue);
        }

        /// <summary>
        /// Lists every parameter of the routine that owns the selected node under group 19 with
        /// image 15. The columns follow the StoredProcParams headers: name, type, direction and
        /// default value.
        /// </summary>
        private void GetStoredObjParams(bool updateColumns, bool procedure)
        {
            this.PrepareListView(TypeOfInfo.StoredProcParams, updateColumns);

            // The parameter list node is expected directly under the procedure or function node.
            // The procedure flag chooses between procedure and function parameters.
            string objName = this.mainTreeView.SelectedNode.Parent.Text;
            IList enumParams = this.EnumStoredObjectParams(objName, procedure);
            // Each enumerated entry is cast to string, so the list must hold only parameter names.
            foreach (string p in enumParams)
            {
                // There is one ReadSPparameterInfo call per parameter, so a routine with n
                // parameters makes n lookups after the enumeration.
                var currParam = this.ReadSPparameterInfo(objName, p, procedure);
                ListViewItem pItem = this.listViewMain.Items.Add(p);
                pItem.Group = this.listViewMain.Groups[19];
                pItem.ImageIndex = 15;
                pItem.SubItems.Add(currParam.Type.ToString());
                pItem.SubItems.Add(currParam.OutParameter ? "Out" : "In");
                pItem.SubItems.Add(currParam.DefaultValue);
            }
        }
    }
    
}
