/*
 * Handles the main window's menu and context-menu commands for database objects. Each command
 * creates, alters or drops a table, column, assembly, CLR procedure, stored procedure or UDF in
 * the open VistaDB database, then rebuilds the affected tree nodes. Most operations call the
 * database API or RunDDLSQL and report a VistaDBException through VistaDBErrorBox. Many refresh
 * the tree in a finally block, so the display is rebuilt after a failure too. Several fields are
 * shared: database, currentTableSchema, copySchemaFlag, listViewReady and childForms.
 * CreateChildForm opens at most one editor per window title and activates that editor again when
 * the same title is requested.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Diagnostics;
using System.Drawing;

using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using VistaDB.Provider;

namespace DBASampleTool
{
	using Extra;

	public partial class MainForm : Form
	{
		#region menu clicks
		#region Table menu
		/// <summary>
		/// The Table menu items and the matching table context-menu items below call the same
		/// CreateX, DropX and DeleteAllRecords methods, so a change in behaviour belongs in those
		/// methods and not in these handlers.
		/// </summary>
		private void createNewIndexToolStripMenuItem_Click(object sender, EventArgs e)
		{
			CreateIndex();
		}
		private void DelIndexToolStripMenuItem_Click(object sender, EventArgs e)
		{
			DropIndex();
		}

		private void CreateConstraintsToolStripMenuItem_Click(object sender, EventArgs e)
		{
			CreateConstraint();
		}
		private void deleteConstraintToolStripMenuItem_Click(object sender, EventArgs e)
		{
			DropConstraint();
		}

		private void CreateFKMenuItem_Click(object sender, EventArgs e)
		{
			CreateFK();
		}
		private void deleteFKToolStripMenuItem_Click(object sender, EventArgs e)
		{
			DropFK();
		}
		#endregion
		#region table context menu
		
		private void cmCreateIdx_Click(object sender, EventArgs e)
		{
			CreateIndex();
		}
		private void cmDropIdx_Click(object sender, EventArgs e)
		{
			DropIndex();
		}

		private void cmCreateConstr_Click(object sender, EventArgs e)
		{
			CreateConstraint();
		}
		private void cmDropConstr_Click(object sender, EventArgs e)
		{
			DropConstraint();
		}

		private void cmCreateFK_Click(object sender, EventArgs e)
		{
			CreateFK();
		}
		private void cmDropFK_Click(object sender, EventArgs e)
		{
			DropFK();
		}
		private void DelAlltoolStripMenuItem_Click(object sender, EventArgs e)
		{
			DeleteAllRecords();
		}
		private void cmDelRecords_Click(object sender, EventArgs e)
		{
			DeleteAllRecords();
		}
		#endregion
		#region identity context menu
		/// <summary>
		/// Does nothing unless a table schema is loaded and a tree node is selected; the selected
		/// node's text is passed along with the loaded table's name.
		/// </summary>
		private void setIdentityToolStripMenuItem_Click(object sender, EventArgs e)
		{
			if ((currentTableSchema != null) && (mainTreeView.SelectedNode != null))
				SetIdentity(currentTableSchema.Name, mainTreeView.SelectedNode.Text);
		}
		private void dropIdentityToolStripMenuItem_Click(object sender, EventArgs e)
		{
			if ((currentTableSchema != null) && (mainTreeView.SelectedNode != null))
				DropIdentity(currentTableSchema.Name, mainTreeView.SelectedNode.Text);
		}
		#endregion
		#region default value context menu
		/// <summary>
		/// Uses the same guard as the identity commands: a loaded table schema and a selected node,
		/// whose text goes with the table name.
		/// </summary>
		private void setDefaultValueToolStripMenuItem_Click(object sender, EventArgs e)
		{
			if ((currentTableSchema != null) && (mainTreeView.SelectedNode != null))
				SetDefaultValue(currentTableSchema.Name, mainTreeView.SelectedNode.Text);
		}
		private void dropDefaultValueToolStripMenuItem_Click(object sender, EventArgs e)
		{
			if ((currentTableSchema != null) && (mainTreeView.SelectedNode != null))
				DropDefaultValue(currentTableSchema.Name, mainTreeView.SelectedNode.Text);
		}
		#endregion
		#region listview context menu
		/// <summary>
		/// Reacts to a CLR procedure being checked or unchecked in the list. Checking it registers
		/// the procedure; unchecking it unregisters the procedure. SelectedNode must be set,
		/// because its Name is read before anything else.
		/// </summary>
		private void listViewMain_ItemChecked(object sender, ItemCheckedEventArgs e)
		{
			if ((listViewReady == false) ||
				(mainTreeView.SelectedNode.Name != KeyProcs))
				return;
			listViewReady = false;
			try
			{
				ListViewItem item = e.Item;

				// The selected node is the procedures list of an assembly, so its parent's text is
				// the assembly the procedure is registered under.
				string assemblyName = mainTreeView.SelectedNode.Parent.Text;

				if (item.Checked == true)
				{
					// Subitem 1 is passed as the method name and subitem 3 as the description, in
					// CreateCLRProcedure's parameter order.
					if (CreateCLRProcedure(e.Item.Text,
						e.Item.SubItems[1].Text, assemblyName, e.Item.SubItems[3].Text) == false)
					{
						listViewReady = false;
						// Reverting the check raises ItemChecked again. With listViewReady false,
						// that nested call returns at once, so a failed registration is not turned
						// into a drop.
						item.Checked = (item.Checked == false);
					}
				}
				else
					DropCLRProc(e.Item.Text, EventArgs.Empty);
				item = null;
			}
			finally
			{
				// Restored in finally so later check changes are handled even when registration or
				// unregistration throws.
				listViewReady = true;
			}
		}

		//Alter index command
		void cmAlterIdx_Click(object sender, EventArgs e)
		{
			// An index node sits under the indexes folder, which sits under the table node, so the
			// grandparent's text is the table name.
			string idxName = mainTreeView.SelectedNode.Text;
			string tableName = mainTreeView.SelectedNode.Parent.Parent.Text;
			// Opens the shared objects manager on this table's indexes before selecting and
			// modifying one, because SelectCurrentObject looks the name up in the list that
			// InitializeForm just loaded.
			tableObjectsManagerForm.InitializeForm(TypeOfInfo.Indexes, database, tableName,
				true, ReadOnly);
			//set the selection to the corresponding index
			tableObjectsManagerForm.SelectCurrentObject(idxName);
			//allow the user to do anything he wants with the index in the form.
			tableObjectsManagerForm.Modify();
		}

		//Drop column command
		void DropColumn(object sender, EventArgs e)
		{
			try
			{
				// The column is removed from the in-memory schema first and then applied with
				// AlterTable. Answering No leaves both the schema and the database untouched.
				string name = mainTreeView.SelectedNode.Text;
				if (MessageBox.Show("Drop column " + name + '?', WindowTitle,
					MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
					return;
				currentTableSchema.DropColumn(name);
				database.AlterTable(currentTableSchema.Name, currentTableSchema);
				TreeNode tableNode = mainTreeView.SelectedNode.Parent.Parent;
				// The table's indexes folder is cleared and refilled after the alter, so it shows
				// the indexes the altered table now has.
				TreeNode idxNode = tableNode.Nodes[KeyIdxs];
				idxNode.Nodes.Clear();
				FillTreeViewNode(TypeOfInfo.Indexes, idxNode);
				// The column node is removed last, because the steps above reach the table through
				// SelectedNode.Parent.Parent.
				mainTreeView.SelectedNode.Remove();
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Drop Column");
			}
			catch (Exception)
			{
				Debug.Assert(false, "Unhandled exception in the DropColumn method");
			}
			finally
			{
				// The schema is reloaded from the database whether or not the alter worked, so
				// after a failure the in-memory DropColumn change is replaced by what the database
				// holds.
				LoadTableSchema(currentTableSchema.Name, true);
			}
		}
		#endregion context menu for Tree node
		#endregion
		private void mainTreeView_AfterSelect(object sender, TreeViewEventArgs e)
		{
			// Dispatches on the node's Name, which holds a fixed key such as KeyTbl, while Text
			// holds the object's own name. A key not listed leaves the right-hand pane as it was.
			TreeNode curNode = mainTreeView.SelectedNode;

			switch (curNode.Name)
			{
				case KeyDb:
					ShowDatabaseInfo();
					break;
				case KeySQL:
					ShowSQLWnd();
					break;
				case KeyTbls:
					ShowInfoGrid(TypeOfInfo.Tables);
					break;
				case KeyTbl:
					ShowInfoGrid(TypeOfInfo.Table);
					break;
				case KeyData:
					ShowDataWnd();
					break;
				case KeyColumns:
					ShowInfoGrid(TypeOfInfo.Columns);
					break;
				case KeyColumn:
					ShowInfoGrid(TypeOfInfo.Column);
					break;
				case KeyConstrs:
					ShowTableObjectsManager(TypeOfInfo.Constraints);
					break;
				case KeyConstr:
					ShowInfoGrid(TypeOfInfo.Constraint);
					break;
				case KeyIdxs:
					ShowTableObjectsManager(TypeOfInfo.Indexes);
					break;
				case KeyIdx:
					ShowInfoGrid(TypeOfInfo.Index);
					break;
				case KeyFKeys:
					ShowTableObjectsManager(TypeOfInfo.ForeignKeys);
					break;
				case KeyViews:
					ShowInfoGrid(TypeOfInfo.Views);
					break;
				case KeyView:
					ShowInfoGrid(TypeOfInfo.View);
					break;
				case KeyViewColumns:
					ShowInfoGrid(TypeOfInfo.ViewColumns);
					break;
				case KeyViewCol:
					ShowInfoGrid(TypeOfInfo.ViewColumn);
					break;
				case KeyViewData:
					ShowViewDataGrid();
					break;
				case KeyRel:
					ShowInfoGrid(TypeOfInfo.Relationship);
					break;
				case KeyRels:
					ShowInfoGrid(TypeOfInfo.Relationships);
					break;
				case KeyAss:
					ShowInfoGrid(TypeOfInfo.Assembly);
					break;
				case KeyAssms:
					ShowInfoGrid(TypeOfInfo.Assemblies);
					break;
				case KeyProcs:
					ShowInfoGrid(TypeOfInfo.ClrProcs);
					break;
				case KeyProc:
					ShowInfoGrid(TypeOfInfo.ClrProc);
					break;

				case KeyTriggers:
					ShowInfoGrid(TypeOfInfo.Triggers);
					break;
				case KeyTrigger:
					ShowInfoGrid(TypeOfInfo.Trigger);
					break;

				case KeyStoredProcs:
					ShowInfoGrid(TypeOfInfo.StoredProcs);
					break;
				case KeyStoredProc:
					ShowInfoGrid(TypeOfInfo.StoredProc);
					break;
				case KeyProcParameters:
					ShowInfoGrid(TypeOfInfo.StoredProcParams);
					break;
				case KeyParameter:
					ShowInfoGrid(TypeOfInfo.StoredProcParam);
					break;

				case KeyProgrammability:
					ShowInfoGrid(TypeOfInfo.Programmability);
					break;

				case KeyUdfs:
					ShowInfoGrid(TypeOfInfo.Udfs);
					break;

				case KeyUdf:
					ShowInfoGrid(TypeOfInfo.Udf);
					break;

				default:
					break;
			}
			// Focus goes back to the tree after the pane switch, since showing a grid or editor
			// can take it.
			if (mainTreeView.Focused == false)
				mainTreeView.Focus();
			OnSelectedNode(true);
		}

		/// <summary>
		/// Handling DataError stops DataGridView from showing its default error dialog; only a
		/// debug assertion is raised here.
		/// </summary>
		private void GridDataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			Debug.Assert(false, "Unhandled exception was raised by dataGridView");
		}

		#region Manage Tables
		/// <summary>
		/// Returns true only when the table was created and added to the tree. On a
		/// VistaDBException, code 145 is the one case in which a table with this name is kept in
		/// the database.
		/// </summary>
		public bool CreateTable(IVistaDBTableSchema tblSchema, string name)
		{
			try
			{
				tblSchema.Name = name;
				// The empty using block closes the table object returned by CreateTable at once;
				// only the creation matters here.
				using (IVistaDBTable tbl = database.CreateTable(tblSchema, true, false))
				{
				}
				LoadTableSchema(name, true);
				TreeNode parentNode = mainTreeView.Nodes[0].Nodes[KeyTbls];
				TreeNode tableNode = new TreeNode(name, 5, 5);
				tableNode.Name = KeyTbl;

				// The new node is inserted at the position GetAlphabeticalNodePosition computes
				// with the database culture, so it is placed among the existing nodes without
				// refilling the Tables folder.
				int insertPos = GetAlphabeticalNodePosition(parentNode.Nodes, name, database.Culture);
				parentNode.Nodes.Insert(insertPos, tableNode);
				FillTreeViewNode(TypeOfInfo.Table, tableNode);
				mainTreeView.SelectedNode = tableNode;
				return true;
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Create Table");

				//Try to remove the table from the database if it was added
				if ((ex.Contains(145) == false) && database.GetTableNames().Contains(tblSchema.Name))
					database.DropTable(tblSchema.Name);
			}
			catch
			{
				Debug.Assert(false, "Unhandled Exception in the CreateTable method");
			}
			return false;
		}
		/// <summary>
		/// Works in two modes chosen by copySchemaFlag. In copy mode the schema, renamed to
		/// newTblName, is created as a new table and the original is left alone. Otherwise the
		/// existing table named oldTableName is altered in place. Returns false after showing the
		/// error.
		/// </summary>
		public bool AlterTable(IVistaDBTableSchema tblSchema, string newTblName)
		{
			// The old name is captured before any rename, because AlterTable must address the
			// existing table and a failure must restore the schema's name.
			string oldTableName = tblSchema.Name;
			bool copied = false;
			try
			{
				if (newTblName != null)
					tblSchema.Name = newTblName;
				if (copySchemaFlag)
				{
					using (IVistaDBTable tbl = database.CreateTable(tblSchema, true, false))
					{
					}
					// Set only after the create succeeds, so finally adds a tree node only for a
					// table that exists.
					copied = true;
				}
				else
				{
					//do alter table to save all changes
					database.AlterTable(oldTableName, tblSchema);
					LoadTableSchema(newTblName, true);
				}
				return true;
			}
			catch (Exception ex)
			{
				VistaDBErrorBox.Show(ex, "Alter Table");
				// Restoring the name and reloading the old schema undoes the in-memory rename, so
				// the tree refresh in finally finds the table under its old name.
				tblSchema.Name = oldTableName;
				LoadTableSchema(oldTableName, true);
				return false;
			}
			finally
			{
				//reflect all changes done during the alter table or create table (copy of schema) operations in the tree
				TreeNode tablesParent = mainTreeView.Nodes[0].Nodes[KeyTbls];
				// The tree is updated in finally, so it also runs after a failed alter. In copy
				// mode a node is added for newTblName only when the create worked.
				if (copied)
				{
					LoadTableSchema(newTblName, true);
					TreeNode tableNode = new TreeNode(newTblName, 5, 5);
					tableNode.Name = KeyTbl;

					int insertPos = GetAlphabeticalNodePosition(tablesParent.Nodes, newTblName, database.Culture);
					tablesParent.Nodes.Insert(insertPos, tableNode);
					FillTreeViewNode(TypeOfInfo.Table, tableNode);
					mainTreeView.SelectedNode = tableNode;
				}
				else if (!copySchemaFlag)
				{
					// The node is found by the old name, because the tree has not been renamed
					// yet.
					TreeNode tableNode = GetNodeByText(tablesParent.Nodes, oldTableName, database.Culture);
					Debug.Assert(tableNode != null, "Cannot find table node");
					tableNode.Nodes.Clear();
					//Check if table was not renamed
					if (currentTableSchema.Name.CompareTo(tableNode.Text) != 0)
					{
						tableNode.Text = currentTableSchema.Name;
						// The node is removed before its position is computed, so the search runs
						// over the other tables only, then it is put back at that spot.
						tablesParent.Nodes.Remove(tableNode);
						int insertPos = GetAlphabeticalNodePosition(tablesParent.Nodes, tableNode.Text, database.Culture);
						tablesParent.Nodes.Insert(insertPos, tableNode);
						// Removing the selected node selects another one, which loads that table's schema.
						LoadTableSchema(tableNode.Text, false);
					}
					FillTreeViewNode(TypeOfInfo.Table, tableNode);
					mainTreeView.SelectedNode = tableNode;

					GetTableProperty();
				}
			}
		}
		/// <summary>
		/// The mode is chosen by comparing the clicked item's text with the Alter Table and Copy
		/// Structure items. Copy also counts as altering because it starts from an existing table.
		/// sender must be a ToolStripItem.
		/// </summary>
		private void CreateTableForm(object sender, EventArgs e)
		{
			ToolStripItem mItem = sender as ToolStripItem;

			string sMenuString = mItem.Text;
			bool bAltering = false;
			if (sMenuString.CompareTo(toolStripMenuItemAlterTbl.Text) == 0)
				bAltering = true;
			if (sMenuString.CompareTo(cmCopyTblStruct.Text) == 0 || sMenuString.CompareTo(copyStructToolStripMenuItem.Text) == 0)
			{
				bAltering = true;
				// copySchemaFlag must be set before CreateChildForm, which reads it for the window
				// title; AlterTable reads it later when the form saves.
				copySchemaFlag = true;
			}
			else
				copySchemaFlag = false;
			if (database == null)
				return;
			// Alter and copy need a selected table node to take the schema from; creating does
			// not.
			if (bAltering &&
				((mainTreeView.SelectedNode == null) ||
					(mainTreeView.SelectedNode.Name.CompareTo(KeyTbl) != 0)))
				return;
			try
			{
				CreateChildForm(TypeOfInfo.Table, bAltering);
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Create Table");
			}
			catch
			{
				Debug.Assert(false, "Unhandled exception happened in CreateTable method");
			}
		}
		#endregion

		#region Manage assemblies and CLR stored procedures
		private void CreateAssemblyForm(object sender, EventArgs e)
		{
			if (database == null)
				return;
			try
			{
				CreateChildForm(TypeOfInfo.Assembly, false);
			}
			catch
			{
				Debug.Assert(true, "Unhandled exception raised in the CreateAssembly method");
			}
		}

		/// <summary>
		/// Returns true only when AddAssembly succeeds. The fifth child of the root is refilled as
		/// Programmability in finally, so the tree and grid are rebuilt after a failure as well.
		/// </summary>
		public bool CreateAssembly(string assemblyName, string asFileName, string description)
		{
			try
			{
				database.AddAssembly(assemblyName, asFileName, description);
				return true;
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Create Assembly");
				return false;
			}
			catch
			{
				Debug.Assert(false, "Unhandled exception raised in the CreateAssembly method");
				return false;
			}
			finally
			{
				TreeNode assemblyParent = mainTreeView.Nodes[0].Nodes[4];
				assemblyParent.Nodes.Clear();
				FillTreeViewNode(TypeOfInfo.Programmability, assemblyParent);
				ShowInfoGrid(TypeOfInfo.Assemblies);
			}
		}
		/// <summary>
		/// Runs only when an assembly node is selected and the user confirms. The assemblies folder
		/// is refilled in finally, and the context menu items are updated because the selection's
		/// children change.
		/// </summary>
		public void DropAssembly(object sender, EventArgs args)
		{
			if ((mainTreeView.SelectedNode == null) ||
				(mainTreeView.SelectedNode.Name.CompareTo(KeyAss) != 0))
				return;
			string assemblyName = mainTreeView.SelectedNode.Text;

			if (MessageBox.Show("Do you want to drop assembly " + assemblyName + " ?",
				WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
				return;
			try
			{

				IVistaDBClrProcedureCollection clrProcs = database.GetClrProcedures();
				database.DropAssembly(assemblyName, false);
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Delete Assembly");
			}
			finally
			{
				// The first child of the Programmability node holds the assemblies, so only that
				// folder is refilled here, while CreateAssembly refills the whole Programmability
				// node.
				TreeNode assemblyParent = mainTreeView.Nodes[0].Nodes[4].Nodes[0];
				assemblyParent.Nodes.Clear();
				FillTreeViewNode(TypeOfInfo.Assemblies, assemblyParent);
				ShowInfoGrid(TypeOfInfo.Assemblies);
				UpdateContextMenuItems();
			}
		}
		/// <summary>
		/// Accepts either an assembly node or a CLR procedure node; for a procedure node, its
		/// parent is taken as the assembly. The form returned may be one already open, and its
		/// active assembly is still set.
		/// </summary>
		private void CreateCLRProcForm(object sender, EventArgs e)
		{
			if (mainTreeView.SelectedNode == null)
				return;
			string assemblyName = string.Empty;
			int index = 0;

			if (mainTreeView.SelectedNode.Name.CompareTo(KeyAss) == 0)
			{
				assemblyName = mainTreeView.SelectedNode.Text;
				index = mainTreeView.SelectedNode.Nodes.Count;
			}
			else
			{
				if (mainTreeView.SelectedNode.Name.CompareTo(KeyProc) != 0)
					return;
				assemblyName = mainTreeView.SelectedNode.Parent.Text;
				index = mainTreeView.SelectedNode.Parent.Nodes.Count;
			}
			CreateCLRProcForm clrForm = CreateChildForm(TypeOfInfo.ClrProc, false) as
				CreateCLRProcForm;
			if (clrForm != null)
				clrForm.SetActiveAssembly(assemblyName);
		}

		/// <summary>
		/// Confirms, then builds the DROP statement with the name in brackets and each closing
		/// bracket doubled. For example, "a]b" becomes DROP PROCEDURE [a]]b]. A null name becomes
		/// empty brackets.
		/// </summary>
		private void DropStoredObject(string objName, bool procedure)
		{
			if (MessageBox.Show(string.Format("Drop {0} {1}?",
				procedure ? "stored procedure" : "udf function", objName),
				WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
				return;
			StoredProcsAPI(string.Format("DROP {0} [{1}]", procedure ? "PROCEDURE" : "FUNCTION",
				(objName ?? string.Empty).Replace("]", "]]")));
		}
		#endregion

		/// <summary>
		/// Opens the stored procedure form in alter mode. Create and alter share the title "Create
		/// Stored Procedure", so only one such form can be open at a time.
		/// </summary>
		private void AlterSpForm(object sender, EventArgs e)
		{
			CreateChildForm(TypeOfInfo.StoredProc, true);
		}

		private void CreateSPForm(object sender, EventArgs e)
		{
			// The form opens in alter mode when the selected node is a stored procedure, and in
			// create mode otherwise.
			CreateChildForm(TypeOfInfo.StoredProc, mainTreeView.SelectedNode.Name.CompareTo(KeyStoredProc) == 0);
		}

		/// <summary>
		/// Stored procedure and UDF forms call this as their callback. A negative RunDDLSQL result
		/// means failure; the tree is then left as it is and false is returned. Otherwise the
		/// Programmability node and its grid are rebuilt.
		/// </summary>
		public bool StoredProcsAPI(string sql)
		{
			int result = RunDDLSQL(sql);
			if (result < 0)
				return false;

            TreeNode spParent = mainTreeView.Nodes[0].Nodes[4];
            spParent.Nodes.Clear();
			FillTreeViewNode(TypeOfInfo.Programmability, spParent);
            ShowInfoGrid(TypeOfInfo.Programmability);

			return true;
		}

		#region Programmability Menu handlers
		//Create CLR Stored Procedure 
		public bool CreateCLRProcedure(string procName, string methodName,
			string assemblyName, string description)
		{
			// Returns true only from the try block; finally runs in both cases and refreshes the
			// part of the tree around the current selection.
			try
			{
				database.RegisterClrProcedure(procName, methodName, assemblyName, description);
				return true;
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Create CLR Stored Procedure");
			}
			catch
			{
				Debug.Assert(false, "Unhandled exception raised in the CreateCLRProcedure method");
			}
			finally
			{
				TreeNode clrProcParent = mainTreeView.SelectedNode;
				TreeNode procedures = null;
				bool bProc = false;
				// When a procedure node is selected, its parent list is refilled and the
				// procedures grid is shown. Otherwise the selected node itself is refilled.
				if (clrProcParent.Name.CompareTo(KeyProc) == 0)
				{
					procedures = clrProcParent.Parent;
					bProc = true;
				}
				else
					procedures = clrProcParent;
				procedures.Nodes.Clear();
				// The refill type follows the node's key: the procedures folder is refilled as a
				// procedure list and an assembly node as an assembly.
				FillTreeViewNode(procedures.Name == KeyProcs ? TypeOfInfo.ClrProcs : TypeOfInfo.Assembly,
					procedures);
				if (bProc)
					ShowInfoGrid(TypeOfInfo.ClrProcs);
			}
			return false;
		}

		//Drop CLR Stored Procedure 
		private void DropCLRProc(object sender, EventArgs e)
		{
			// A string sender, as the list view passes it, is the procedure name. Otherwise a CLR
			// procedure node must be selected, and its text is used.
			string procName = string.Empty;
			if (sender is string)
				procName = sender.ToString();
			else
			{
				if (mainTreeView.SelectedNode == null ||
					mainTreeView.SelectedNode.Name.CompareTo(KeyProc) != 0)
					return;
				procName = mainTreeView.SelectedNode.Text;
			}
			try
			{
				database.UnregisterClrProcedure(procName);
			}
			catch (VistaDBException ex)
			{
				VistaDBErrorBox.Show(ex, "Delete CLR Stored Procedure");
			}
			finally
			{
				TreeNode clrProcParent = mainTreeView.SelectedNode;
				TreeNode procedures = null;
				bool bProc = false;
				if (clrProcParent.Name.CompareTo(KeyProc) == 0)
				{
					procedures = clrProcParent.Parent;
					bProc = true;
				}
				else
					procedures = clrProcParent;
				procedures.Nodes.Clear();
				// Unlike CreateCLRProcedure, this always refills as a procedure list, whatever
				// node is selected.
				FillTreeViewNode(TypeOfInfo.ClrProcs, procedures);
				if (bProc)
					ShowInfoGrid(TypeOfInfo.ClrProcs);
			}
		}
		#endregion

		#region create forms
		/// <summary>
		/// Column edits open the table editor in alter mode, not the column form. copySchemaFlag is
		/// cleared first so the editor is not titled or saved as a copy.
		/// </summary>
		void CreateColumnForm(object sender, EventArgs e)
		{
			copySchemaFlag = false;
			CreateTableForm tableForm = CreateChildForm(TypeOfInfo.Table, true) as CreateTableForm;
			if (tableForm == null)
				return;
			tableForm.SelectColumn(mainTreeView.SelectedNode.Text);
		}
		
		/// <summary>
		/// Builds the window title first and uses it as the key in childForms. If a form with that
		/// title exists, it is activated and returned. Otherwise a new form is built, stored,
		/// listed in the Window menu and shown. Callers cast the returned form with as. Any other
		/// formType throws NotSupportedException.
		/// </summary>
		private Form CreateChildForm(TypeOfInfo formType, bool alter)
		{
			string sFormName = string.Empty;
			Form childForm;
			Image menuImage = null;

			switch (formType)
			{
				case TypeOfInfo.Table:
					if (alter)
						sFormName = (copySchemaFlag ? cmCopyTblStruct.Text : cmAlterTbl.Text) + " - " + mainTreeView.SelectedNode.Text;
					else
						sFormName = cmCreateTbl.Text;
					break;
				case TypeOfInfo.Column:
					sFormName = alter ? (cmAlterColumn.Text + " - " + mainTreeView.SelectedNode.Text) : cmAddColumn.Text;
					break;
				case TypeOfInfo.Trigger:
					sFormName = "Create New Trigger";
					break;
				case TypeOfInfo.View:
					sFormName = alter ? alterViewToolStripMenuItem.Text + (" - " + mainTreeView.SelectedNode.Text) :
						createNewVIewToolStripMenuItem.Text;
					break;
				case TypeOfInfo.Assembly:
					sFormName = toolStripButtonCreateAss.Text;
					break;
				case TypeOfInfo.ClrProc:
					sFormName = toolStripButtonCreateCLR.Text;
					break;
				case TypeOfInfo.StoredProc:
					sFormName = "Create Stored Procedure";
					break;
				case TypeOfInfo.Udfs:
					sFormName = (alter ? cmAlterUdf : cmCreateUdf).Text;
					break;
				default:
					throw new NotSupportedException("This method doesn't support creating forms for this formType");
			}

			// A title that is not present yet reads as null here, which leads to building a new
			// form.
			if (childForms[sFormName] == null)
			{
				childForm = null;
				menuImage = null;
				switch (formType)
				{
					case TypeOfInfo.Table:
						{
							menuImage = imageListDBIcons.Images[5];	// TableImgIndex
							string parentTableName = null;
							// The table name is found from the selection's depth: the table node
							// itself, a folder under it, or an item two levels down.
							switch (mainTreeView.SelectedNode.Name)
							{
								case KeyTbl:
									parentTableName = mainTreeView.SelectedNode.Text;
									break;
								case KeyIdxs:
								case KeyConstrs:
								case KeyColumns:
								case KeyFKeys:
									parentTableName = mainTreeView.SelectedNode.Parent.Text;
									break;
								case KeyColumn:
								case KeyIdx:
								case KeyConstr:
									parentTableName = mainTreeView.SelectedNode.Parent.Parent.Text;
									break;
								case KeyTbls:
									break;
								default:
									Debug.Assert(alter == false, "Unsupported item selected");
									break;
							}
							// LoadTableSchema replaces currentTableSchema, so it is saved and
							// restored and opening the editor does not change the table the main
							// window shows. A new table's default name counts existing tables:
							// with 3 tables it is NewTable4.
							IVistaDBTableSchema currentScheme = currentTableSchema;
							IVistaDBTableSchema tableSchema = alter ? LoadTableSchema(parentTableName, true) : database.NewTable("NewTable" + (database.GetTableNames().Count + 1).ToString());
							currentTableSchema = currentScheme;
							// CreateTable and AlterTable are passed as callbacks; the form calls
							// back into them to save.
							childForm = new CreateTableForm(CreateTable, AlterTable,
								CloseChildForm, database, tableSchema, IsDbEncrypted, alter);
							childForm.ShowInTaskbar = true;
						}
						break;
					case TypeOfInfo.Column:
						{
							menuImage = imageListDBIcons.Images[0];
							childForm = new ColumnEditForm(this, currentTableSchema,
								alter ? mainTreeView.SelectedNode.Text : null);
							childForm.ShowInTaskbar = true;
						}
						break;
					case TypeOfInfo.Trigger:
						{
							CreateTriggerForm createTrigger = new CreateTriggerForm(this);
							// The default trigger name is the count of CLR triggers plus one, for
							// example NewTrigger3 when two exist.
							createTrigger.TriggerName = "NewTrigger" + (database.GetClrTriggers().Count + 1).ToString();
							createTrigger.Tables = new ArrayList(new List<string>(database.GetTableNames()));
							createTrigger.Assemblies = database.GetAssemblies();
							// When the selection sits under a table or an assembly, the form
							// preselects that table or assembly.
							TreeNode parentNode = mainTreeView.SelectedNode.Parent;
							if (parentNode != null)
							{
								if (parentNode.Name == KeyTbl)
									createTrigger.SetActiveTable(parentNode.Text);
								if (parentNode.Name == KeyAss)
									createTrigger.SetActiveAssembly(parentNode.Text);
							}
							childForm = createTrigger;
							childForm.ShowInTaskbar = true;
						}
						break;
					case TypeOfInfo.View:
						{
							menuImage = imageListDBIcons.Images[9];
							CreateViewForm view = new CreateViewForm(CreateView, AlterView, TestView,
								CloseChildForm, alter);
							if (alter)
							{
								// For an alter, the view's SQL, description and aliases are read
								// from the main window's current display: sqlTextBox, and subitem
								// 1 of list rows 5 and 4. The view's info grid must therefore be
								// showing.
								view.ViewName = mainTreeView.SelectedNode.Text;
								view.SqlExpression = sqlTextBox.Text;
								view.Description = listViewMain.Items[5].SubItems[1].Text;
								view.Aliases = listViewMain.Items[4].SubItems[1].Text;
							}
							else
								view.ViewName = "NewView" + ((mainTreeView.Nodes[0].Nodes[2].Nodes.Count) + 1).ToString();
							childForm = view;
							childForm.ShowInTaskbar = true;

						}
						break;
					case TypeOfInfo.Assembly:
						{
							menuImage = imageListDBIcons.Images[10];	// AssemblyImgIndex 
							childForm = new CreateAsmForm(this);
							childForm.ShowInTaskbar = true;
						}
						break;
					case TypeOfInfo.ClrProc:
						{
							menuImage = imageListDBIcons.Images[11];	// ClrProcedureImgIndex
							childForm = new CreateCLRProcForm(this);
							childForm.ShowInTaskbar = true;
						}
						break;
					case TypeOfInfo.StoredProc:
						{
							menuImage = imageListDBIcons.Images[11];	// ClrProcedureImgIndex
							// New procedure names count the second child of Programmability and
							// add one.
							string procName = alter ? mainTreeView.SelectedNode.Text : string.Format("NewStoredProcedure{0}",
								mainTreeView.Nodes[0].Nodes[4].Nodes[1].Nodes.Count + 1);
							CreateStoredProcForm createProc = new CreateStoredProcForm(StoredProcsAPI,
								CloseChildForm, alter, procName);
							if (alter)
							{
								string spText = sqlTextBox.Text;
								// The body is cut from just after the first BEGIN to the last END.
								// For "CREATE PROCEDURE p AS BEGIN SELECT 1; END", BEGIN is at 22,
								// so startPos is 27. END is at 38, so the length is 11 and the
								// trimmed body is "SELECT 1;". Upper-casing only finds the
								// positions; the text keeps its case.
								int startPos = spText.ToUpper().IndexOf("BEGIN") + 5;
								int endPos = spText.ToUpper().LastIndexOf("END") - startPos;
								ArrayList parameters = new ArrayList();
								// The stored procedure branch passes true to the parameter helpers
								// and the UDF branch passes false.
								IList spParams = EnumStoredObjectParams(procName, true);
								foreach (string paramName in spParams)
								{
									parameters.Add(ReadSPparameterInfo(procName, paramName, true));
								}
								createProc.SetSpAttributes(parameters, spText.Substring(startPos, endPos).Trim());
							}
							childForm = createProc;
						}
						break;
					case TypeOfInfo.Udfs:
						{
							menuImage = imageListDBIcons.Images[11];	// ClrProcedureImgIndex
							// New UDF names count the third child of Programmability and add one.
							string procName = alter ? mainTreeView.SelectedNode.Text : string.Format(
								"NewUdf{0}", mainTreeView.Nodes[0].Nodes[4].Nodes[2].Nodes.Count + 1);
							CreateUdfForm createUdf = new CreateUdfForm(StoredProcsAPI, CloseChildForm, alter, procName);
							if (alter)
							{
								string spText = sqlTextBox.Text;
								string upperSpText = spText.ToUpper();
								int startPos = upperSpText.IndexOf("BEGIN") + 5;
								int endPos = upperSpText.LastIndexOf("END") - startPos;
								ArrayList parameters = new ArrayList();
								IList spParams = EnumStoredObjectParams(procName, false);
								foreach (string paramName in spParams)
								{
									parameters.Add(ReadSPparameterInfo(procName, paramName, false));
								}
								createUdf.SetSpAttributes(parameters, spText.Substring(startPos, endPos).Trim());

								// RETURNS is seven characters, so the return type text starts
								// right after it. It ends at the first line that begins with AS;
								// only when no such line exists is the first bare "AS" after
								// RETURNS used, which can also match inside other words.
								startPos = upperSpText.IndexOf("RETURNS") + 7;
								int asPos = upperSpText.IndexOf(Environment.NewLine + "AS");
								if (asPos < 0)
									asPos = upperSpText.IndexOf("AS", startPos);
								endPos = asPos - startPos;
								// The return type is first read from sp_udf with the name passed
								// as a parameter. The text between RETURNS and AS is used only
								// when that lookup gives Unknown.
								using (VistaDBConnection conn = new VistaDBConnection(database))
								{
									VistaDBCommand cmd = conn.CreateCommand();
									cmd.CommandText = @"SELECT RETURN_TYPE FROM sp_udf()WHERE Proc_NAME = @procName";
									cmd.Parameters.AddWithValue("@procName", procName);
									VistaDBType vistaType = (VistaDBType)cmd.ExecuteScalar();
									if (vistaType == VistaDBType.Unknown)
										createUdf.SetReturnType(spText.Substring(startPos, endPos));
									else
										createUdf.SetReturnType(vistaType);
								}
							}
							childForm = createUdf;
						}
						break;
					default:
						throw new NotSupportedException("This method doesn't support creating forms for this formType");
				}
				// The title is also the childForms key and both the text and Name of the Window
				// menu item, so all three stay equal.
				childForm.Text = sFormName;
				childForms.Add(sFormName, childForm);

				ToolStripItem item = WndtoolStripMenuItem.DropDownItems.Add(childForm.Text, menuImage,
					new EventHandler(ShowChildForm));
				item.Name = childForm.Text;
				childForm.Show();
				return childForm;
			}
			Form openedForm = childForms[sFormName] as Form;
			openedForm.Activate();
			return openedForm;
		}
		#endregion
	}
}
