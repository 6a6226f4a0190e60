/*
 * Builds the main form's schema tree from the open database, keeps it in step after edits, and
 * sets which menu, toolbar and context items apply to the open database and the selected node.
 * FillTreeView clears the tree and adds a root with fixed top-level folders, then FillTreeViewNode
 * fills each folder by recursing on a TypeOfInfo value. The table-level folders all read the
 * shared currentTableSchema field, so each LoadTableSchema call must come before the fills that
 * depend on it. UpdateCurrentNode reloads that schema and refills only the folders an edit
 * touched, then rebuilds the context menu from the selected node's key. The query menu handlers
 * pass their work to the SQL window form.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using VistaDB.DDA;
using VistaDB.Diagnostic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using DBASampleTool.Extra;
using VistaDB;

using System.Collections.Generic;
using System.Globalization;
using System.Security;
using System.Reflection;

namespace DBASampleTool
{
	public partial class MainForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Defaults used when no saved configuration applies. The null font is based on the form's
        /// current Font.
        /// </summary>
        private void SetDefaultSettings()
        {
            nullText = "<null>";
            cacheSize = 1;
            StartPosition = FormStartPosition.CenterScreen;
            Height = 600;
            Width = 800;
            autoOpenConfigFile = true;
            autoSaveConfigFile = true;
            nullFont = new System.Drawing.Font(Font.SystemFontName, 10);
            nullColor = Color.Black;            
            maxPathsCount = 5;
        }

        /// <summary>
        /// Reopening goes through ClearDatabase and OpenDatabase(false). The saved mode is never
        /// passed on.
        /// </summary>
        public void ReOpenDatabase()
        {
            VistaDBDatabaseOpenMode mode = database.Mode;
            ClearDatabase();
            OpenDatabase(false);
        }

		#region Fill Tree View

		/// <summary>
		/// Adds child nodes under node for the given kind of information. Folder kinds add their
		/// subfolders and recurse into them, while leaf kinds add one node per schema object. Each
		/// node gets one image for both its normal and selected state, and its key constant becomes
		/// its Name. UpdateContextMenuItems and UpdateCurrentNode later read that Name to tell node
		/// kinds apart. Any exception is shown in an error box and gives false.
		/// </summary>
		private bool FillTreeViewNode(TypeOfInfo infoType, TreeNode node)
		{	
			try
			{
                switch (infoType)
				{
					case TypeOfInfo.Tables:
                        // The names returned by GetTableNames are copied into a list. Each name
                        // then costs one schema load, so the work grows with the number of tables.
                        List<string> tables = new List<string>(database.GetTableNames());
						foreach (string table in tables)
						{
                            // The true argument is the same one UpdateCurrentNode passes when it
                            // reloads the schema.
                            LoadTableSchema(table, true);
                            // LoadTableSchema is expected to set currentTableSchema. A null result
                            // skips the table so that the nested fills below never run against a
                            // missing schema.
                            if (currentTableSchema == null) continue;
							// The node text is the bare table name. The Triggers case reads it
							// back through node.Parent.Text, so the text must stay exactly the
							// table name.
							TreeNode tblNode = node.Nodes.Add(KeyTbl, table, 5);
						    tblNode.SelectedImageIndex = 5;
							// The nested Columns, Indexes, Constraints and ForeignKeys fills read
							// currentTableSchema. It must still hold this table's schema, so it
							// must not be reloaded between the load above and this call.
							FillTreeViewNode(TypeOfInfo.Table, tblNode);
						}
						break;
					case TypeOfInfo.Table:
                        // Child order under a table is Data, Columns, Indexes, Constraints,
                        // Foreign Keys, Triggers. Only Data is left empty here. UpdateCurrentNode
                        // finds the siblings by key rather than by position, so this order can
                        // change without breaking it.
                        TreeNode dataNode = node.Nodes.Add(KeyData, "Data", 2);
                        dataNode.SelectedImageIndex = 2;

                        TreeNode columnsNode = node.Nodes.Add(KeyColumns, "Columns", 2);
                        columnsNode.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Columns, columnsNode);

                        TreeNode indexesNode = node.Nodes.Add(KeyIdxs, "Indexes", 2);
                        indexesNode.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Indexes,indexesNode);

                        TreeNode constraintsNode = node.Nodes.Add(KeyConstrs, "Constraints", 2);
                        constraintsNode.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Constraints, constraintsNode);

                        TreeNode foreignKeysNode = node.Nodes.Add(KeyFKeys, "Foreign Keys", 2);
                        foreignKeysNode.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.ForeignKeys, foreignKeysNode);

                        TreeNode triggersNode = node.Nodes.Add(KeyTriggers, "Triggers", 2);
                        triggersNode.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Triggers, triggersNode);
						break;
					case TypeOfInfo.Columns:
						// Enumerating the schema yields its columns in schema order. For each
						// column, every primary index's key structure is scanned, so the work is
						// the number of columns times the number of primary key columns.
						foreach(IVistaDBColumnAttributes cinfo in currentTableSchema)
						{
                            // 0 is the plain column image. It becomes 4, the primary-key image,
                            // when the column's RowIndex appears in the key structure of a primary
                            // index.
                            int idx = 0;
                            foreach (IVistaDBIndexInformation iinfo in currentTableSchema.Indexes.Values)
                            {
                                if (!iinfo.Primary) continue;
                                IVistaDBKeyColumn[] kcol = iinfo.KeyStructure;
                                foreach (IVistaDBKeyColumn item in kcol)
                                {
                                    // Columns are matched by RowIndex, not by name. For example, a
                                    // column with RowIndex 2 gets image 4 when a primary index
                                    // lists a key column whose RowIndex is also 2.
                                    if (item.RowIndex == cinfo.RowIndex)
                                    {
                                        idx = 4; // primarykey
                                        break;
                                    }
                                }
                                // Stops scanning the remaining indexes once a primary-key match is
                                // found.
                                if (idx == 4)
                                    break;
                            }

                            TreeNode colNode = node.Nodes.Add(KeyColumn, cinfo.Name, idx);
                            colNode.SelectedImageIndex = idx;
						}
						break;
					case TypeOfInfo.Constraints:
						// One node per constraint, in collection order, each with image 7.
						foreach(IVistaDBConstraintInformation cinfo in currentTableSchema.Constraints.Values)
						{
                            TreeNode consNode = node.Nodes.Add(KeyConstr, cinfo.Name, 7);
                            consNode.SelectedImageIndex = 7;
						}
						break;
					case TypeOfInfo.ForeignKeys:
                        // Only this table's foreign keys appear here, while the Relationships case
                        // lists the database-wide set. Both use KeyRel and image 8, so
                        // UpdateCurrentNode checks whether the parent's Name is KeyFKeys to tell
                        // the two apart.
                        foreach (IVistaDBRelationshipInformation iinfo in currentTableSchema.ForeignKeys.Values)
                        {
                            TreeNode relNode = node.Nodes.Add(KeyRel, iinfo.Name, 8);
                            relNode.SelectedImageIndex = 8;
                        }						
						break;
					// Primary indexes are added in a first pass so they always appear at the top
					// of the folder. Other indexes follow in collection order.
					case TypeOfInfo.Indexes:
                        foreach(IVistaDBIndexInformation iinfo in currentTableSchema.Indexes.Values)
						{
                            if (!iinfo.Primary) continue;
                            TreeNode idxNode = node.Nodes.Add(KeyIdx, iinfo.Name, 4);
                            idxNode.SelectedImageIndex = 4;
						}

                        foreach (IVistaDBIndexInformation iinfo in currentTableSchema.Indexes.Values)
                        {
                            if (iinfo.Primary) continue;
                            
                            // unique or simple indices
                            int idx = 3;
                            // Image 6 marks unique indexes and 3 marks plain ones.
                            if (iinfo.Unique) idx = 6;

                            TreeNode idxNode = node.Nodes.Add(KeyIdx, iinfo.Name, idx);
                            idxNode.SelectedImageIndex = idx;
                        }
						break;
					case TypeOfInfo.Relationships:
                        // Any failure reading relationships is swallowed here, so the folder stays
                        // empty instead of aborting the whole tree fill.
                        try
                        {
                            // Relationships are read from the whole database, not from
                            // currentTableSchema, so this case works without any table schema
                            // being loaded.
                            IVistaDBRelationshipCollection relations = database.Relationships;
                            foreach (IVistaDBRelationshipInformation iinfo in relations.Values)
                            {
                                TreeNode relNode = node.Nodes.Add(KeyRel, iinfo.Name, 8);
                                relNode.SelectedImageIndex = 8;
                            }
                        }
                        catch { }
						break;
					case TypeOfInfo.Views:
                        // A null name asks for the list of views. The returned table is disposed
                        // when the block ends, and a null result leaves the Views folder empty.
                        using (DataTable dt = LoadViewsInformation(null, false))
                        {
                            if (dt != null)
                            {
                                foreach (DataRow dr in dt.Rows)
                                {
                                    // Reading a column the table lacks throws, and the outer catch
                                    // reports it as a schema load error.
                                    string viewName = dr["VIEW_NAME"].ToString();
                                    TreeNode viewsNode = node.Nodes.Add(KeyView, viewName, 9);
                                    viewsNode.SelectedImageIndex = 9;

                                    // Each view gets an empty Data child and a Columns child. This
                                    // mirrors the table layout, but the view has no Indexes or
                                    // other folders.
                                    TreeNode dataViewNode = viewsNode.Nodes.Add(KeyViewData, "Data", 2);
                                    dataViewNode.SelectedImageIndex = 2;

                                    TreeNode columnsViewNode = viewsNode.Nodes.Add(KeyViewColumns,
                                                                                   "Columns", 2);
                                    columnsViewNode.SelectedImageIndex = 2;

                                    // Passing a view name returns that view's columns, while a
                                    // null name returns the list of views. Each view therefore
                                    // costs one extra query.
                                    using (DataTable dt2 = LoadViewsInformation(viewName, false))
                                    {
                                        if (dt2 != null)
                                        {
                                            // Column nodes are added without an image index, so
                                            // they show the tree's default image.
                                            foreach (DataRow dr2 in dt2.Rows)
                                                columnsViewNode.Nodes.Add(KeyViewCol, dr2["COLUMN_NAME"].ToString());
                                        }
                                    }
                                }
                            }
                        }
						break;
					case TypeOfInfo.Programmability:
                        // assembly folder
                        TreeNode nodeAssms = node.Nodes.Add(KeyAssms, "Assemblies", 2);
                        nodeAssms.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Assemblies,nodeAssms);

                        // stored procedures folder
                        TreeNode nodeStoredProcs = node.Nodes.Add(KeyStoredProcs, "Stored Procedures", 2);
                        nodeStoredProcs.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.StoredProcs,nodeStoredProcs);

                        // user functions
                        TreeNode nodeUdfs = node.Nodes.Add(KeyUdfs, "Functions", 2);
                        nodeUdfs.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Udfs,nodeUdfs);
						break;
					case TypeOfInfo.Assemblies:
                        // Each assembly recurses into the Assembly case, which fetches the full
                        // CLR procedure and trigger lists again. Three assemblies therefore cause
                        // three fetches of each list.
                        IVistaDBAssemblyCollection assms = database.GetAssemblies();
                        foreach (IVistaDBAssemblyInformation assm in assms)
                        {
                            TreeNode nodeAss = node.Nodes.Add(KeyAss, assm.Name, 10);
                            nodeAss.SelectedImageIndex = 10;
                            FillTreeViewNode(TypeOfInfo.Assembly,nodeAss);
                        }
						break;
					case TypeOfInfo.Assembly:
                        // CLR procedures inside the assembly
                        TreeNode nodeProcs = node.Nodes.Add(KeyProcs, "CLR Procs", 2);
                        nodeProcs.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.ClrProcs,nodeProcs);

                        // This reuses KeyTriggers, so the Triggers case tells assembly triggers
                        // from table triggers by checking whether the parent node is an assembly.
                        TreeNode nodeClrTriggers = node.Nodes.Add(KeyTriggers, "CLR Triggers", 2);
                        nodeClrTriggers.SelectedImageIndex = 2;
                        FillTreeViewNode(TypeOfInfo.Triggers,nodeClrTriggers);
						break;
					case TypeOfInfo.Udfs:
                        // False selects functions here, and true selects stored procedures in the
                        // StoredProcs case. The same flag is passed on to FillParameterNodes for
                        // each name.
                        IList udfNames = EnumStoredCode(false);
                        foreach (string uname in udfNames)
                        {
                            TreeNode udfnode = node.Nodes.Add(KeyUdf, uname, 11);
                            udfnode.SelectedImageIndex = 11;
                            FillTreeViewNode(TypeOfInfo.Udf, udfnode);
                        }
						break;
					case TypeOfInfo.Udf:
						// The false flag matches the one EnumStoredCode got for functions, so the
						// parameters are read as function parameters.
						FillParameterNodes(node, false);
						break;
					case TypeOfInfo.ClrProcs:
                        IVistaDBClrProcedureCollection procs = database.GetClrProcedures();
                        // Procedures are matched to their assembly by the parent node's text,
                        // compared in upper case so the match ignores case.
                        string assmname = node.Parent.Text.ToUpper();
                        foreach (IVistaDBClrProcedureInformation proc in procs)
                        {
                            // Case is ignored in the match. For example, an assembly node with
                            // text "MyAsm" and a procedure whose AssemblyName is "myasm" both
                            // become "MYASM", so the procedure is listed.
                            if (proc.AssemblyName.ToUpper().CompareTo(assmname) != 0) continue;
                            TreeNode nodeProc = node.Nodes.Add(KeyProc, proc.Name, 11);
                            nodeProc.SelectedImageIndex = 11;
                        }
                        break;
					case TypeOfInfo.Triggers:
                        if (node.Parent.Name == KeyAss)
						{
                            string assName = node.Parent.Text;
                            // The full trigger list is fetched and then filtered down to the
                            // triggers of the parent assembly.
                            IVistaDBClrTriggerCollection triggers = database.GetClrTriggers();
                            foreach (IVistaDBClrTriggerInformation trigger in triggers)
                            {
                                // Unlike the CLR procedure filter above, this comparison is
                                // case-sensitive.
                                if (trigger.AssemblyName.CompareTo(assName) != 0) continue;
                                TreeNode triggerNode = node.Nodes.Add(KeyTrigger, trigger.Name, 14);
                                triggerNode.SelectedImageIndex = 14;
                            }
                        }
                        else
                        {
                            // Here the parent is a table node, so its text is the table name.
                            string tableName = node.Parent.Text;
                            IVistaDBClrTriggerCollection triggers = database.GetClrTriggers(tableName);
                            foreach (IVistaDBClrTriggerInformation trigger in triggers)
                            {
                                TreeNode triggerNode = node.Nodes.Add(KeyTrigger, trigger.Name, 14);
                                triggerNode.SelectedImageIndex = 14;
                            }
                        }

						break;
					case TypeOfInfo.StoredProcs:
                        // True selects stored procedures, and each one then gets its parameter
                        // nodes through the StoredProc case.
                        IList procNames = EnumStoredCode(true);
						foreach(string uname in procNames)
						{
							TreeNode spnode = node.Nodes.Add(KeyStoredProc, uname, 11); 
                            spnode.SelectedImageIndex = 11;
                            FillTreeViewNode(TypeOfInfo.StoredProc,spnode);
                        }
						break;
					case TypeOfInfo.StoredProc:
						FillParameterNodes(node, true);
						break;
				}
				// Nested calls report their own errors and return false, but callers ignore that
				// result, so a failed subfolder leaves a partial tree.
				return true;
			}
			catch(Exception e)
			{
				// Every nested level has its own catch, so several failing folders show several
				// error boxes in one fill.
				VistaDBErrorBox.Show(e, "Load database schema");
				return false;
			}
		}

		/// <summary>
		/// Rebuilds the whole tree from the database and then tries to restore the earlier
		/// selection. The root node shows the database file name, and its children are added in a
		/// fixed order: Query, Tables, Views, Relationships, Programmability. With no earlier
		/// selection, the root is expanded and selected. Errors are shown in a message box titled
		/// WindowTitle, and the tree keeps whatever nodes were added before the failure.
		/// </summary>
		internal void FillTreeView()
		{
            // The selection is captured before the tree is cleared, because clearing drops the
            // selected node from the view.
            TreeNode selNode = mainTreeView.SelectedNode;

			try
			{
				mainTreeView.Nodes.Clear();
				HideSqlTextBox();

				// The tree has already been cleared, so with no database the view stays empty.
				if (database == null) return;
                // Path.GetFileName drops the folder part, so a name such as dir\file.db shows as
                // file.db.
                TreeNode dbNode = mainTreeView.Nodes.Add(KeyDb, Path.GetFileName(database.Name), 1);
                dbNode.SelectedImageIndex = 1;

				// The Query node has no children. OpenQuery finds it by its KeySQL key.
				TreeNode sqlNode = dbNode.Nodes.Add(KeySQL, "Query", 12);
                sqlNode.SelectedImageIndex = 12;

				TreeNode tablesNode = dbNode.Nodes.Add(KeyTbls, "Tables", 2);
                tablesNode.SelectedImageIndex = 2;
                FillTreeViewNode(TypeOfInfo.Tables, tablesNode);

				TreeNode viewsNode = dbNode.Nodes.Add(KeyViews, "Views", 2);
                viewsNode.SelectedImageIndex = 2;
                FillTreeViewNode(TypeOfInfo.Views, viewsNode);

				// Relationships is the fourth child, at index 3. UpdateCurrentNode reaches it as
				// Nodes[0].Nodes[3], so any change to the order of these additions must be matched
				// there.
				TreeNode relsNode = dbNode.Nodes.Add(KeyRels, "Relationships", 2);
                relsNode.SelectedImageIndex = 2;
                FillTreeViewNode(TypeOfInfo.Relationships, relsNode);

				TreeNode progNode = dbNode.Nodes.Add(KeyProgrammability, "Programmability", 2);
                progNode.SelectedImageIndex = 2;
                FillTreeViewNode(TypeOfInfo.Programmability, progNode);

                // restore saved selection
                if (selNode != null)
				{
                    // The old nodes are already detached by Nodes.Clear, but their Parent chain
                    // and Index values are still readable and form the path to replay.
                    Stack nodes = new Stack();
                    TreeNode curNode = selNode;
                    // Example: if the old selection was a table at index 2 under Tables (index 1)
                    // under the root (index 0), the stack holds table, Tables, root. Replaying it
                    // then selects Nodes[0].Nodes[1].Nodes[2] in the rebuilt tree.
                    while (curNode != null)
                    {
                        nodes.Push(curNode);
                        curNode = curNode.Parent;
                    }

                    TreeNodeCollection nodeChildren = mainTreeView.Nodes;
                    
                    // Selection is restored by child index, not by name: the path from root to the
                    // old node is replayed as indexes into the rebuilt tree. A node added or
                    // removed before it shifts the selection to a neighbour.
                    TreeNode resultNode = nodeChildren.Count > 0 ? nodeChildren[0] : null;
                    // A Stack enumerates from the last pushed item, so this walks from the root
                    // down to the previously selected node. If an index falls outside the new
                    // children, the walk stops and the deepest node matched so far gets selected.
                    foreach (object nodeObj in nodes)
                    {
                        curNode = nodeObj as TreeNode;
                        if (curNode.Index < 0 || curNode.Index > nodeChildren.Count - 1)
                            break;
                        resultNode = nodeChildren[curNode.Index];
                        nodeChildren = resultNode.Nodes;
                    }

                    // If even the root's index fails the check, resultNode is still the first root
                    // node set before the loop, so that node is selected.
                    mainTreeView.SelectedNode = resultNode;
                }
                else
                {
                    // Only a fill with nothing selected expands the root, so its top-level folders
                    // show at once.
                    dbNode.Expand();
                    mainTreeView.SelectedNode = dbNode;
                }
			}
			catch(Exception e)
			{
				// Only the exception message is shown, without the error box used by
				// FillTreeViewNode.
				MessageBox.Show(e.Message, WindowTitle, System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Error);
			}
		}

        /// <summary>
        /// Returns the index of the first node whose text sorts after nodeText. Equal texts count
        /// as before it, so a new node goes after existing equal ones. An empty collection gives 0.
        /// </summary>
        private int GetAlphabeticalNodePosition(TreeNodeCollection nodes, string nodeText, CultureInfo culture)
        {
            // Example: with node texts "A", "C", "C", "E" and nodeText "C", the first three
            // compare as not greater and the position reaches 3, then "E" stops the loop, so 3 is
            // returned. The comparison is case-sensitive and uses the given culture's rules.
            int position = 0;
            foreach (TreeNode tn in nodes)
            {
                if (string.Compare(tn.Text, nodeText, false, culture) > 0)
                    break;
                position++;
            }
            return position;
        }

        /// <summary>
        /// Case-insensitive lookup under the given culture. Returns null for a null collection or
        /// when nothing matches.
        /// </summary>
        private TreeNode GetNodeByText(TreeNodeCollection collection, string nodeText, CultureInfo culture)
        {
            if (collection == null) return null;
            foreach (TreeNode node in collection)
            {
                // With ignoreCase true, "orders" matches a node with text "Orders". When several
                // nodes match, the first in collection order is returned.
                if (string.Compare(node.Text, nodeText, true, culture) == 0) return node;
            }

            return null;
        }
	    
		#region update current node
        /// <summary>
        /// Refreshes the folders that an edit at the selected node can change. When a leaf is
        /// selected (constraint, index or relationship), its parent folder is refilled and, in most
        /// cases, a manager view is shown. When a folder is selected, that folder is refilled.
        /// Index changes also refill Columns, because column images depend on primary indexes.
        /// Foreign key changes refill the table's Indexes and the database Relationships folder.
        /// The context menu is rebuilt at the end.
        /// </summary>
        public void UpdateCurrentNode()
		{
            // The schema of the current table is reloaded first, because the Columns, Indexes,
            // Constraints and ForeignKeys fills below read currentTableSchema. Throws if no table
            // schema has been loaded yet.
            LoadTableSchema(currentTableSchema.Name, true);
            // Keys with no case here get only the schema reload and the context menu update.
            switch (mainTreeView.SelectedNode.Name)
			{
				case KeyConstr:
                    // update constraints
                    TreeNode consNode = mainTreeView.SelectedNode.Parent;
					// Clearing the parent folder also removes the selected constraint node. The
					// refill adds new nodes for every constraint in the reloaded schema.
					consNode.Nodes.Clear();
					FillTreeViewNode(TypeOfInfo.Constraints, consNode);
                    ShowTableObjectsManager(TypeOfInfo.Constraints);
					break;
				case KeyConstrs:
                    // update constraints
					mainTreeView.SelectedNode.Nodes.Clear();
					FillTreeViewNode(TypeOfInfo.Constraints, mainTreeView.SelectedNode);
					break;
				case KeyIdx:
                    // update indexes
                    TreeNode idxNode = mainTreeView.SelectedNode.Parent;
					idxNode.Nodes.Clear();
					FillTreeViewNode(TypeOfInfo.Indexes, idxNode);

                    //update columns
                    TreeNode colNode = idxNode.Parent.Nodes[KeyColumns];
                    colNode.Nodes.Clear();
                    FillTreeViewNode(TypeOfInfo.Columns, colNode);

                    ShowTableObjectsManager(TypeOfInfo.Indexes);
					break;
				case KeyIdxs:
                    // update indexes
                    TreeNode idxNode2 = mainTreeView.SelectedNode;
                    idxNode2.Nodes.Clear();
					FillTreeViewNode(TypeOfInfo.Indexes, mainTreeView.SelectedNode);

                    //update columns
                    TreeNode colNode2 = idxNode2.Parent.Nodes[KeyColumns];
                    colNode2.Nodes.Clear();
                    FillTreeViewNode(TypeOfInfo.Columns, colNode2);

                    break;
				case KeyRel:
                    // update relationships
					TreeNode relNode = mainTreeView.SelectedNode.Parent;
                    if (relNode.Name == KeyFKeys)
                    {
                        // update table indexes
                        TreeNode idxNode3 = relNode.Parent.Nodes[KeyIdxs];
                        idxNode3.Nodes.Clear();
                        FillTreeViewNode(TypeOfInfo.Indexes, idxNode3);

                        // update database level relationships
                        TreeNode dbRelNode1 = mainTreeView.Nodes[0].Nodes[3];
                        dbRelNode1.Nodes.Clear();
                        FillTreeViewNode(TypeOfInfo.Relationships,dbRelNode1);
                        
                        relNode.Nodes.Clear();
                        FillTreeViewNode(TypeOfInfo.ForeignKeys, relNode);

                        ShowTableObjectsManager(TypeOfInfo.ForeignKeys);
                    }
                    else
                    {
					    // Here the relationship sits under the database-level Relationships
					    // folder. The Tables refill below reloads every table's schema, so
					    // afterwards currentTableSchema holds whatever the last load in that loop
					    // set.
					    relNode.Nodes.Clear();
					    FillTreeViewNode(TypeOfInfo.Relationships, relNode);

                        // update database level relationships
                        TreeNode tbls = relNode.Parent.Nodes[KeyTbls];
                        Debug.Assert(tbls.Name == KeyTbls, "Can't find tables node");
                        tbls.Nodes.Clear();
                        FillTreeViewNode(TypeOfInfo.Tables, tbls);
                        ShowInfoGrid(TypeOfInfo.Relationships);
                    }
					break;
				case KeyFKeys:
                    // When the Foreign Keys folder itself is selected, the same three refills as
                    // the table branch of KeyRel run, but no manager view is shown.
                    TreeNode fkNode = mainTreeView.SelectedNode;

                    // update table indexes
                    TreeNode idxNode1 = fkNode.Parent.Nodes[KeyIdxs];
                    idxNode1.Nodes.Clear();
                    FillTreeViewNode(TypeOfInfo.Indexes, idxNode1);

                    // update database level fk's
                    TreeNode dbRelNode = mainTreeView.Nodes[0].Nodes[3];
                    dbRelNode.Nodes.Clear();
                    FillTreeViewNode(TypeOfInfo.Relationships, dbRelNode);
    
                    fkNode.Nodes.Clear();
                    FillTreeViewNode(TypeOfInfo.ForeignKeys, fkNode);
					break;
			}

			// Runs after every case, so the context menu matches whatever node is selected once
			// the refills are done.
			UpdateContextMenuItems();
		}
		#endregion

		#endregion

		#region Exit, Help

		/// <summary>
		/// The database is cleared before the shared connection is disposed.
		/// </summary>
		private void Exit()
		{
            ClearDatabase();

            // The null check lets Exit run when no connection was ever created.
            if (connection != null)
                connection.Dispose();
        }
        
		#endregion

        #region Menu and toolbar item state

        /// <summary>
        /// Database-level items are enabled whenever a database is open. Items that create objects
        /// are enabled only when it is writable. Nothing is disabled on the writable path, so a
        /// caller moving from writable to read-only must clear those items elsewhere.
        /// </summary>
        private void OnDatabaseManipulation(bool dbOpened, bool readOnly)
        {
            // With no database open, readOnly is ignored and every item goes through
            // DisableAllItems.
            if (!dbOpened)
            {
                DisableAllItems();
                return;
            }
            
            openDatabaseConfigurationToolStripMenuItem.Enabled = true;
            xMLImportAndExportToolStripMenuItem.Enabled = true;
            saveConfigurationAsToolStripMenuItem.Enabled = true;
            saveConfigurationToolStripMenuItem.Enabled = true;
            closeDBtoolStripMenuItem.Enabled = true;
            defineCLRTriggerToolStripMenuItem.Enabled = true;
            dropCLRTriggerToolStripMenuItem.Enabled = true;
            encryptionSettingsToolStripMenuItem.Enabled = true;
            databasePropertiesToolStripMenuItem.Enabled = true;
            
            toolStripClose.Enabled = true;
			toolStripButtonStart.Enabled = true;

            if (readOnly) return;

            createToolStripMenuItem.Enabled = true;
            toolStripCreateTable.Enabled = true;
            createNewVIewToolStripMenuItem.Enabled = true;
            toolStripButtonNewView.Enabled = true;
            toolStripButtonCreateAss.Enabled = true;

            createNewAssemblyToolStripMenuItem.Enabled = true;
        }

        /// <summary>
        /// Shows only the context menu items that fit the selected node's key. With no tree or no
        /// selection, the items keep their previous visibility. Keys without a case leave every
        /// item hidden. In read-only mode, most create, alter and drop items are visible but
        /// disabled. The trigger drop, stored procedure and function items have only their
        /// visibility set here, so their Enabled state stays as it was.
        /// </summary>
        private void UpdateContextMenuItems()
		{
            if (mainTreeView == null || mainTreeView.SelectedNode == null) 
                return;

            ContextMenuStrip contextMenu = contextMenuStripMain;
            // Every context item is hidden first, so each case below only has to show what applies
            // to that node type.
            foreach (ToolStripItem tsi in contextMenu.Items) tsi.Visible = false;

            // Example: for a table node in read-only mode, the create, alter, delete records, copy
            // structure and drop items show disabled, while Refresh stays enabled.
            switch (mainTreeView.SelectedNode.Name)
            {
                case KeyDb:
                    cmNewDatabase.Visible = true;
                    cmSep11.Visible = true;
                    cmCreateTbl.Visible = true;
                    cmCreateTbl.Enabled = !ReadOnly;
                    cmCreateView.Visible = true;
                    cmCreateView.Enabled = !ReadOnly;
                    cmCreateAssem.Visible = true;
                    cmCreateAssem.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyTbls:
                    cmCreateTbl.Visible = true;
                    cmCreateTbl.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyTbl:
                    cmCreateTbl.Visible = true;
                    cmCreateTbl.Enabled = !ReadOnly;
                    cmSep1.Visible = true;
                    
                    cmAlterTbl.Visible = true;
                    cmAlterTbl.Enabled = !ReadOnly;
                    
                    cmDelRecords.Visible = true;
                    cmDelRecords.Enabled = !ReadOnly;
                    cmDelRecords.Visible = true;
                    cmDelRecords.Enabled = !ReadOnly;
                    cmCopyTblStruct.Visible = true;
                    cmCopyTblStruct.Enabled = !ReadOnly;
                    cmDropTbl.Visible = true;
                    cmDropTbl.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyColumns:
                    cmAddColumn.Visible = true;
                    cmAddColumn.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyColumn:
                    // Column and index leaves show only their alter and drop items, with no
                    // separator or Refresh.
                    cmDropColumn.Visible = true;
                    cmDropColumn.Enabled = !ReadOnly;
                    cmAlterColumn.Visible = true;
                    cmAlterColumn.Enabled = !ReadOnly;
                     
                    break;
                case KeyIdxs:
                    cmCreateIdx.Visible = true;
                    cmCreateIdx.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyIdx:
                    cmDropIdx.Visible = true;
                    cmDropIdx.Enabled = !ReadOnly;
                    cmAlterIdx.Visible = true;
                    cmAlterIdx.Enabled = !ReadOnly;
                    break;
                case KeyConstrs:
                    cmCreateConstr.Visible = true;
                    cmCreateConstr.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyConstr:
                    cmDropConstr.Visible = true;
                    cmDropConstr.Enabled = !ReadOnly;
                    cmAlterConstr.Visible = true;
                    cmAlterConstr.Enabled = !ReadOnly;
                    break;
                case KeyFKeys:
                    cmCreateFK.Visible = true;
                    cmCreateFK.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyRel:
                    cmAlterFK.Visible = true;
                    cmAlterFK.Enabled = !ReadOnly;
                    cmDropFK.Visible = true;
                    cmDropFK.Enabled = !ReadOnly;
                    break;
                case KeyViews:
                    cmCreateView.Visible = true;
                    cmCreateView.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyView:
                    cmAlterView.Visible = true;
                    cmAlterView.Enabled = !ReadOnly;
                    cmDropView.Visible = true;
                    cmDropView.Enabled = !ReadOnly;
                    cmRenameView.Visible = true;
                    cmRenameView.Enabled = !ReadOnly;
                    break;
                case KeyAssms:
                    cmCreateAssem.Visible = true;
                    cmCreateAssem.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyAss:
                    cmDropAssem.Visible = true;
                    cmDropAssem.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyTriggers:
                    cmNewTrigger.Visible = true;
                    cmNewTrigger.Enabled = !ReadOnly;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyTrigger:
                    // Only visibility is set for this item. Its Enabled state is not changed by
                    // the ReadOnly flag here.
                    cmDropTrigger.Visible = true;
                    break;
                case KeyStoredProcs:
                    cmCreateSP.Visible = true;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyStoredProc:
                    cmAlterSP.Visible = true;
                    cmDropSp.Visible = true;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyUdfs:
                    cmCreateUdf.Visible = true;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;
                case KeyUdf:
                    cmAlterUdf.Visible = true;
                    cmDropUdf.Visible = true;
                    cmSep10.Visible = true;
                    cmRefresh.Visible = true;
                    break;

            }
		}


        /// <summary>
        /// Sets toolbar and menu items from currentInfo, the kind of node selected, rather than
        /// from the node's key. For example, with currentInfo Table and enableItems true, the drop
        /// table, delete records, copy structure and alter items are enabled, and false disables
        /// them.
        /// </summary>
        private void OnSelectedNode(bool enableItems)
		{
            UpdateContextMenuItems();
            // In read-only mode the toolbar and menu state set at open time is kept, and only the
            // context menu follows the selection.
            if (ReadOnly) return;
			
            // For these node types, the index, constraint and foreign key managers work opposite
            // to enableItems.
            if (currentInfo == TypeOfInfo.Database || 
                currentInfo == TypeOfInfo.SQL ||
                currentInfo == TypeOfInfo.Tables ||
                currentInfo == TypeOfInfo.Relationship ||
                currentInfo == TypeOfInfo.Relationships ||
                currentInfo == TypeOfInfo.Views ||
                currentInfo == TypeOfInfo.ViewColumns ||
                currentInfo == TypeOfInfo.ViewColumn ||
                currentInfo == TypeOfInfo.ViewData ||
                currentInfo == TypeOfInfo.Assemblies ||
                currentInfo == TypeOfInfo.Assembly ||
                currentInfo == TypeOfInfo.ClrProc)
            {
                // Example: with currentInfo Database and enableItems true, the index, constraint
                // and foreign key manager items are disabled.
                toolStripMngIndexButton.Enabled = !enableItems;
                createNewIndexToolStripMenuItem.Enabled = !enableItems;
                toolStripMngConstraintsButton.Enabled = !enableItems;
                CreateConstraintsToolStripMenuItem.Enabled = !enableItems;
                toolStripMngFKButton.Enabled = !enableItems;
                createFKMenuItem.Enabled = !enableItems;
            }

            // SQL, Relationship, Assembly and ClrProc appear both in the list above and in this
            // switch, so both blocks apply to them. Kinds found in neither leave these items as
            // they were.
            switch (currentInfo)
			{
				case TypeOfInfo.SQL:
					toolStripCreateTable.Enabled = !enableItems;
                    createToolStripMenuItem.Enabled = !enableItems;
					break;
				case TypeOfInfo.Table:
                    dropTableToolStripMenuItem.Enabled = enableItems;
                    DelAlltoolStripMenuItem.Enabled = enableItems;
                    copyStructToolStripMenuItem.Enabled = enableItems;
                    toolStripMenuItemAlterTbl.Enabled = enableItems;
                    toolStripDropTableButton.Enabled = enableItems;
					break;
				case TypeOfInfo.Index:
					toolStripDelIndex.Enabled = enableItems;
                    DelIndexToolStripMenuItem.Enabled = enableItems;
					break;
				case TypeOfInfo.Constraint:
					toolStripDelConstraint.Enabled = enableItems;
                    deleteConstraintToolStripMenuItem.Enabled = enableItems;
					break;
				case TypeOfInfo.Relationship:
					toolStripDelFK.Enabled = enableItems;
                    deleteFKToolStripMenuItem.Enabled = enableItems;
					break;
				case TypeOfInfo.View:
                    toolStripButtonDropView.Enabled = enableItems;
                    deleteNewViewToolStripMenuItem.Enabled = enableItems;
                    alterViewToolStripMenuItem.Enabled = enableItems;
					break;
				case TypeOfInfo.Assembly:
                    toolStripButtonDropAss.Enabled = enableItems;
                    dropAssemblyToolStripMenuItem.Enabled = enableItems;
                    // The Assembly and ClrProc cases both set the register-procedure and
                    // create-CLR items, so moving between those two kinds keeps them in step.
                    registerNewProcedureToolStripMenuItem.Enabled = enableItems;
                    toolStripButtonCreateCLR.Enabled = enableItems;
					break;
				case TypeOfInfo.ClrProc:
                    toolStripButtonDropCLR.Enabled = enableItems;
                    dropProcedureToolStripMenuItem.Enabled = enableItems;
                    registerNewProcedureToolStripMenuItem.Enabled = enableItems;
                    toolStripButtonCreateCLR.Enabled = enableItems;
					break;
			}
		}

        /// <summary>
        /// Disables the database-level menu and toolbar items and hides the create and drop view
        /// context items. The rest of the context menu is hidden again the next time
        /// UpdateContextMenuItems runs with a selected node.
        /// </summary>
        private void DisableAllItems()
        {
            openDatabaseConfigurationToolStripMenuItem.Enabled = false;
            xMLImportAndExportToolStripMenuItem.Enabled = false;
            saveConfigurationAsToolStripMenuItem.Enabled = false;
            saveConfigurationToolStripMenuItem.Enabled = false;
            closeDBtoolStripMenuItem.Enabled = false;
            defineCLRTriggerToolStripMenuItem.Enabled = false;
            dropCLRTriggerToolStripMenuItem.Enabled = false;
            encryptionSettingsToolStripMenuItem.Enabled = false;
            databasePropertiesToolStripMenuItem.Enabled = false;
            createToolStripMenuItem.Enabled = false;
            toolStripClose.Enabled = false;
            
            createToolStripMenuItem.Enabled = false;
            toolStripCreateTable.Enabled = false;
            toolStripDropTableButton.Enabled = false;
            toolStripMngIndexButton.Enabled = false;
            toolStripDelIndex.Enabled = false;

            toolStripMngConstraintsButton.Enabled = false;
            toolStripDelConstraint.Enabled = false;

            toolStripMngFKButton.Enabled = false;
            toolStripDelFK.Enabled = false;

            toolStripButtonNewView.Enabled = false;
            toolStripButtonDropView.Enabled = false;
            

            toolStripButtonStart.Enabled = false;

            toolStripButtonCreateAss.Enabled = false;
            createNewVIewToolStripMenuItem.Enabled = false;
            cmDropView.Visible = false;
            cmCreateView.Visible = false;
            toolStripButtonCreateAss.Enabled = false;
            toolStripButtonCreateCLR.Enabled = false;
            toolStripButtonDropAss.Enabled = false;
            toolStripButtonDropCLR.Enabled = false;
            dropAssemblyToolStripMenuItem.Enabled = false;
            registerNewProcedureToolStripMenuItem.Enabled = false;
            dropProcedureToolStripMenuItem.Enabled = false;
            createNewAssemblyToolStripMenuItem.Enabled = false;
        }

        #endregion

        #region Menu & Toolbar buttons/events

        private void newQueryToolStripMenuItem_Click_1(object sender, EventArgs e)
        {
            // The click handler only delegates, so the menu path and any other caller go through
            // the same confirmation.
            NewQuery();
        }

        /// <summary>
        /// With a database open, the user must confirm first. Answering No returns before anything
        /// is cleared, while Yes clears the database and then resets the SQL window. With no
        /// database open, the confirmation is skipped.
        /// </summary>
        private void NewQuery()
		{
			if (database != null)
			{
                if (MessageBox.Show("This will close the current database. Continue?", WindowTitle, 
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    return;

                ClearDatabase();
            }

            // The SQL form is reset whether or not a database was open. It is shown only when it
            // is hidden.
            sqlForm.ClearForm();
			if (!sqlForm.Visible) ShowSQLWnd();
		}

		private void loadQueryToolStripMenuItem_Click(object sender, EventArgs e)
		{
			OpenQuery();
		}

		/// <summary>
		/// Shows the SQL window if it is hidden and moves the tree selection to the Query node. The
		/// query is then loaded in either case.
		/// </summary>
		private void OpenQuery()
		{
			if (!sqlForm.Visible)
			{
				ShowSQLWnd();
				// After the SQL window is shown, the Query node is selected by its key so the tree
				// matches the visible pane. This assumes the first root node is the database node.
				if (mainTreeView.Nodes.Count > 0)
					mainTreeView.SelectedNode = mainTreeView.Nodes[0].Nodes[KeySQL];
			}

			// LoadQuery runs even when the window was already visible, so opening a query never
			// changes the tree selection in that case.
			sqlForm.LoadQuery();
		}

		private void saveQueryToolStripMenuItem_Click(object sender, EventArgs e)
		{
			// Saving does nothing while the SQL window is hidden.
			if (sqlForm.Visible)
				sqlForm.SaveQuery();
        }
        #endregion
    }
}
