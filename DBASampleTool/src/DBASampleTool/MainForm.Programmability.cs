/*
 * Reads the names of stored procedures or functions, and the ordered parameter names of one
 * routine, by querying the sp_stored_procedures() and sp_udf() system functions. It also builds a
 * Parameters folder with one tree node per parameter, turns a trigger's action flags into text,
 * and drops a CLR trigger after the user confirms. FillParameterNodes takes the routine name from
 * the tree node's text. DropTrigger rebuilds the whole tree after each attempt, whether or not it
 * failed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;
using DBASampleTool.Extra;

namespace DBASampleTool
{
    public partial class MainForm : Form
    {
        #region Stored code and triggers
        /// <summary>
        /// Names of the stored procedures, or of the functions
        /// </summary>
        private IList EnumStoredCode(bool procedures)
        {
            // With no database open, an empty list is returned, so callers can enumerate the
            // result without a null check.
            ArrayList names = new ArrayList();
            if (database == null)
                return names;
            // DISTINCT is needed because the system function returns a row for each parameter
            // entry, so a routine with three parameters would otherwise be listed three times.
            using (VistaDBConnection conn = new VistaDBConnection(database))
            using (VistaDBCommand cmd = new VistaDBCommand("SELECT DISTINCT PROC_NAME FROM "
                + (procedures ? "sp_stored_procedures()" : "sp_udf()") + " ORDER BY PROC_NAME", conn))
            using (VistaDBDataReader reader = cmd.ExecuteReader())
                while (reader.Read())
                    names.Add(reader.GetString(0));
            return names;
        }

        /// <summary>
        /// The parameter names of a stored procedure or function, in their order
        /// </summary>
        private IList EnumStoredObjectParams(string name, bool procedure)
        {
            ArrayList parameters = new ArrayList();
            // Rows with a PARAM_ORDER of -1 or below are left out, and sorting on PARAM_ORDER
            // gives the parameters in their order.
            using (VistaDBConnection conn = new VistaDBConnection(database))
            using (VistaDBCommand cmd = new VistaDBCommand("SELECT PARAM_NAME FROM "
                + (procedure ? "sp_stored_procedures()" : "sp_udf()") + " WHERE PROC_NAME = @procName AND PARAM_ORDER > -1 ORDER BY PARAM_ORDER", conn))
            {
                // The routine name goes in as a command parameter, so a name containing quotes
                // needs no escaping.
                cmd.Parameters.AddWithValue("@procName", name);
                using (VistaDBDataReader reader = cmd.ExecuteReader())
                    while (reader.Read())
                        parameters.Add(reader.GetString(0));
            }
            return parameters;
        }

        /// <summary>
        /// A stored procedure's or function's Parameters folder, with a node for each parameter
        /// </summary>
        private void FillParameterNodes(TreeNode node, bool procedure)
        {
            // Image index 2 is used for both the normal and the selected state, so the folder icon
            // does not change on selection; parameter leaves use index 15 the same way.
            TreeNode parameters = node.Nodes.Add(KeyProcParameters, "Parameters", 2);
            parameters.SelectedImageIndex = 2;
            foreach (string name in EnumStoredObjectParams(node.Text, procedure))
                parameters.Nodes.Add(KeyParameter, name, 15).SelectedImageIndex = 15;
        }

        /// <summary>
        /// The operations a trigger fires on, as text
        /// </summary>
        private string ParseTriggerEvent(TriggerAction action)
        {
            // Only the three After flags are tested. For example, AfterInsert with AfterDelete
            // gives "Insert, Delete", and an action with none of them gives an empty string.
            List<string> events = new List<string>();
            if ((action & TriggerAction.AfterInsert) != 0) events.Add("Insert");
            if ((action & TriggerAction.AfterUpdate) != 0) events.Add("Update");
            if ((action & TriggerAction.AfterDelete) != 0) events.Add("Delete");
            return string.Join(", ", events.ToArray());
        }

        private void DropTrigger(string name)
        {
            // Answering No leaves both the trigger and the tree untouched.
            if (MessageBox.Show("Do you want to drop the " + name + " trigger?", WindowTitle,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                return;
            try
            {
                database.UnregisterClrTrigger(name);
            }
            catch (VistaDBException ex)
            {
                VistaDBErrorBox.Show(ex, "Drop CLR Trigger");
            }
            FillTreeView();
        }
        #endregion
    }
}
