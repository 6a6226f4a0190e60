/*
 * Lists and edits the indexes, constraints or foreign keys of one table in a VistaDB database,
 * with the kind chosen by a TypeOfInfo value. InitializeForm must run first: it stores the
 * database, table name, open mode and kind, relabels the buttons and menu items, and fills the
 * list from the table schema. Add, Delete and Modify show an edit dialog or confirmation box,
 * change the schema through an opened table, refill the list and ask the parent MainForm to
 * refresh its current node. Modify replaces an object by dropping and recreating it inside one
 * transaction. VistaDB errors are shown in an error box, and any other exception only reaches a
 * debug assertion.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;

using VistaDB;
using VistaDB.DDA;
using VistaDB.Diagnostic;

using DBASampleTool.Extra;

namespace DBASampleTool
{
	/// <summary>
	/// Summary description for TableObjectsManager.
	/// </summary>
	public class TableObjectsManagerForm : Form
	{
		/// <summary>
		/// Database whose schema is read and changed; set by InitializeForm or by the public Delete
		/// overload.
		/// </summary>
		private IVistaDBDatabase db;
		private string tableName;

		/// <summary>
		/// Open mode passed to OpenTable by TestExpression, Delete and Modify; Add ignores it and
		/// always opens the table exclusive and writable.
		/// </summary>
		private bool exclusive;
		private bool readOnly;
		/// <summary>
		/// Schema snapshot taken by the last FillMainListView call; Modify looks up index and
		/// foreign key details here, so the list must have been filled first.
		/// </summary>
		private IVistaDBTableSchema tblSchema = null;
		/// <summary>
		/// Selects which kind of object every list, add, drop and modify operation works on.
		/// </summary>
		private TypeOfInfo typeOfInfo;

		private Button buttonAdd;
		private Button buttonDel;
		private Button buttonMod;
		private ListView listViewObjects;

		/// <summary>
		/// Owning form, used to run DDL SQL and to refresh the node describing the table after a
		/// change.
		/// </summary>
		private MainForm parent;

		private System.ComponentModel.IContainer components = null;

		private ContextMenuStrip contextMenuStripObjects;
		private ToolStripMenuItem addToolStripMenuItem;
		private ToolStripMenuItem modifyToolStripMenuItem;
		private ToolStripMenuItem dropToolStripMenuItem;

		public TableObjectsManagerForm()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The shared image list supplies the row icons; FillMainListView refers to its entries by
		/// index (3, 4, 6, 7 and 8).
		/// </summary>
		public TableObjectsManagerForm(ImageList imageList, MainForm parent)
			: this()
		{
			listViewObjects.SmallImageList = imageList;

			this.parent = parent;
		}

		/// <summary>
		/// Always returns true. Add is enabled only for a writable table, while Modify and Drop
		/// stay disabled until a row is selected. A kind not handled by the switch keeps the
		/// designer texts, including the placeholder menu texts.
		/// </summary>
		internal bool InitializeForm(TypeOfInfo typeInfo, IVistaDBDatabase db, string tableName, bool exclusive, bool readOnly)
		{
			this.typeOfInfo = typeInfo;

			this.db = db;
			this.tableName = tableName;
			this.exclusive = exclusive;
			this.readOnly = readOnly;

			buttonAdd.Enabled = !readOnly;

			switch (typeOfInfo)
			{
				case TypeOfInfo.Indexes:
					buttonAdd.Text = "Add Index";
					addToolStripMenuItem.Text = "Add Index";
					buttonDel.Text = "Drop Index";
					dropToolStripMenuItem.Text = "Drop Index";
					buttonMod.Text = "Modify Index";
					modifyToolStripMenuItem.Text = "Modify Index";
					break;

				case TypeOfInfo.Constraints:
					buttonAdd.Text = "Add Constraint";
					addToolStripMenuItem.Text = "Add Constraint";
					buttonDel.Text = "Drop Constraint";
					dropToolStripMenuItem.Text = "Drop Constraint";
					buttonMod.Text = "Modify Constraint";
					modifyToolStripMenuItem.Text = "Modify Constraint";
					break;

				case TypeOfInfo.ForeignKeys:
					buttonAdd.Text = "Add Foreign Key";
					addToolStripMenuItem.Text = "Add Foreign Key";
					buttonDel.Text = "Drop Foreign Key";
					dropToolStripMenuItem.Text = "Drop Foreign Key";
					buttonMod.Text = "Modify Foreign Key";
					modifyToolStripMenuItem.Text = "Modify Foreign Key";
					break;
			}

			// Fill main list view
			FillMainListView(true, false);
			return true;
		}

		/// <summary>
		/// Compares names case-sensitively (ignoreCase is false) under the database culture and
		/// selects the first match only; returns false and selects nothing when no row matches.
		/// </summary>
		internal bool SelectCurrentObject(string objName)
		{
			foreach (ListViewItem item in listViewObjects.Items)
			{
				if (String.Compare(item.Text, objName, false, db.Culture) == 0)
				{
					item.Selected = true;
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Handed to IndexEditForm as a delegate so the dialog can check a key expression against
		/// the real table. The table is opened only for the evaluation and closed by the using
		/// block. A VistaDBException is shown and turned into false; any other exception propagates
		/// to the caller.
		/// </summary>
		internal bool TestExpression(string expression)
		{
			try
			{
				using (IVistaDBTable table = db.OpenTable(tableName, this.exclusive, this.readOnly))
				{
					table.Evaluate(expression);
					return true;
				}
			}
			catch (VistaDBException vdbEx)
			{
				VistaDBErrorBox.Show(vdbEx, "Key Expression is invalid");
			}
			return false;
		}

		/// <summary>
		/// Forwards the statement to the parent form and returns whatever count it reports.
		/// </summary>
		internal int ExecSQL(string sql)
		{
			return parent.RunDDLSQL(sql);
		}

		/// <summary>
		/// Reads the schema again on every call so the list and tblSchema reflect the latest
		/// changes. Rows go into the designer groups by position: 0 for indexes, 1 for constraints
		/// and 2 for relationships.
		/// </summary>
		private void FillMainListView(bool updateColumns, bool updateTreeView)
		{
			ListViewItem item;
			int index;

			// Retieves table schema information
			tblSchema = db.TableSchema(tableName);

			// If updateColumns is true than clear and refill columns 
			// information inside a list view otherwise leave them 
			// untouched.
			if (updateColumns)
				listViewObjects.Columns.Clear();

			// Items are always cleared, even when the columns are kept.
			listViewObjects.Items.Clear();

			switch (typeOfInfo)
			{
				case TypeOfInfo.Constraints:

					if (updateColumns)
					{
						listViewObjects.Columns.Add("Name", 150);
						listViewObjects.Columns.Add("Expression", 100);
						listViewObjects.Columns.Add("Description", 100);
						listViewObjects.Columns.Add("Affects Insertion");
						listViewObjects.Columns.Add("Affects Update");
						listViewObjects.Columns.Add("Affects Delete");
					}

					foreach (IVistaDBConstraintInformation cstr in tblSchema.Constraints.Values)
					{
						// Subitems are added in column order; Modify reads them back by position,
						// so the two places must change together.
						item = listViewObjects.Items.Add(cstr.Name, 7);
						item.Group = listViewObjects.Groups[1];
						item.SubItems.Add(cstr.Expression);
						item.SubItems.Add(cstr.Description);
						item.SubItems.Add(cstr.AffectsInsertion ? "Yes" : "No");
						item.SubItems.Add(cstr.AffectsUpdate ? "Yes" : "No");
						item.SubItems.Add(cstr.AffectsDelete ? "Yes" : "No");
					}

					if (updateColumns)
					{
						// Only the Yes/No columns are shrunk to their header width, and only when
						// the columns were just created.
						listViewObjects.Columns[3].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[4].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[5].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
					}

					break;

				case TypeOfInfo.Indexes:

					if (updateColumns)
					{
						listViewObjects.Columns.Add("Name", 150);
						listViewObjects.Columns.Add("Primary");
						listViewObjects.Columns.Add("Unique");
						listViewObjects.Columns.Add("FKConstraint");
						listViewObjects.Columns.Add("FullTextSearch");
						listViewObjects.Columns.Add("KeyExpression", 100);
					}

					foreach (IVistaDBIndexInformation indexInfo in tblSchema.Indexes.Values)
					{
						// First pass lists only the primary key index, so it always appears at the
						// top; the second pass adds the rest in schema order.
						if (indexInfo.Primary == false)
							continue;

						item = listViewObjects.Items.Add(indexInfo.Name, 4);
						item.Group = listViewObjects.Groups[0];
						item.SubItems.Add(indexInfo.Primary ? "Yes" : "No");
						item.SubItems.Add(indexInfo.Unique ? "Yes" : "No");
						item.SubItems.Add(indexInfo.FKConstraint ? "Yes" : "No");
						item.SubItems.Add(indexInfo.FullTextSearch ? "Yes" : "No");
						item.SubItems.Add(indexInfo.KeyExpression);
					}

					foreach (IVistaDBIndexInformation indexInfo in tblSchema.Indexes.Values)
					{
						if (indexInfo.Primary == true)
							continue;

						// Unique
						index = 3;
						if (indexInfo.Unique)
							index = 6;

						// Icon 3 marks an ordinary index and icon 6 a unique one, while the
						// primary key uses icon 4.
						item = listViewObjects.Items.Add(indexInfo.Name, index);
						item.Group = listViewObjects.Groups[0];
						item.SubItems.Add(indexInfo.Primary ? "Yes" : "No");
						item.SubItems.Add(indexInfo.Unique ? "Yes" : "No");
						item.SubItems.Add(indexInfo.FKConstraint ? "Yes" : "No");
						item.SubItems.Add(indexInfo.FullTextSearch ? "Yes" : "No");
						item.SubItems.Add(indexInfo.KeyExpression);
					}

					if (updateColumns)
					{
						// Columns 1 to 5 are sized to their headers after the rows are in, which
						// overrides the 100 given to the key expression column; the name column
						// keeps 150.
						listViewObjects.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[2].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[3].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[4].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[5].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
					}
					break;

				case TypeOfInfo.ForeignKeys:
					if (updateColumns)
					{
						listViewObjects.Columns.Add("Name", 150);
						listViewObjects.Columns.Add("Description");
						listViewObjects.Columns.Add("Primary Table");
						listViewObjects.Columns.Add("Foreign Key");
						listViewObjects.Columns.Add("Foreign Table");
						listViewObjects.Columns.Add("Update Integrity");
						listViewObjects.Columns.Add("Delete Integrity");
					}

					foreach (IVistaDBRelationshipInformation relInfo in tblSchema.ForeignKeys.Values)
					{
						// Foreign keys use icon 8 and the relationships group.
						item = listViewObjects.Items.Add(relInfo.Name, 8);
						item.Group = listViewObjects.Groups[2];
						item.SubItems.Add(relInfo.Description);
						item.SubItems.Add(relInfo.PrimaryTable);
						item.SubItems.Add(relInfo.ForeignKey);
						item.SubItems.Add(relInfo.ForeignTable);
						// The integrity rules are shown by their enum names.
						item.SubItems.Add(relInfo.UpdateIntegrity.ToString());
						item.SubItems.Add(relInfo.DeleteIntegrity.ToString());
					}

					if (updateColumns)
					{
						// Every column except the name is sized to its header.
						listViewObjects.Columns[1].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[2].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[3].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[4].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[5].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
						listViewObjects.Columns[6].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
					}

					break;
			}
		}

		public void Add()
		{
			// Each branch sets the message before any database call, so the catch block shows a
			// caption that matches the failed operation.
			string errorMessage = string.Empty;
			try
			{
				switch (typeOfInfo)
				{
					case TypeOfInfo.Constraints:
						{
							errorMessage = "Constraint creation error";
							using (ConstraintsEditForm constrEdit = new ConstraintsEditForm())
							{
								constrEdit.Text = "Add Constraint";
								// Proposes a name from the table name and the current constraint
								// count plus one; a table Orders with 2 constraints gives
								// UC_Orders_3.
								constrEdit.ConstrName = string.Format("UC_{0}_{1}", tableName, Convert.ToString(db.TableSchema(tableName).Constraints.Count + 1));
								// On cancel this break leaves the switch, so the list is still
								// refilled, whereas the index and foreign key branches return
								// without refilling.
								if (constrEdit.ShowDialog() == DialogResult.Cancel)
									break;

								using (IVistaDBTable tbl = db.OpenTable(tableName, true, false))
								{
									tbl.CreateConstraint(constrEdit.ConstrName, constrEdit.ConstrExpression, constrEdit.ConstrDescription, constrEdit.AddIns, constrEdit.AffUpd, constrEdit.AffDef);
								}

								// Updated current node description
								this.parent.UpdateCurrentNode();
							} // using
						}
						break;

					case TypeOfInfo.Indexes:
						{
							errorMessage = "Index creation error";
							// The delegate lets the dialog validate a key expression before it
							// closes.
							using (IndexEditForm idxEditForm = new IndexEditForm(new TestSQLExpressionDelegate(this.TestExpression)))
							{
								idxEditForm.Text = "Add Index";
								idxEditForm.TableColumns = db.TableSchema(tableName);
								if (idxEditForm.ShowDialog() == DialogResult.Cancel)
									return;

								using (IVistaDBTable tbl = db.OpenTable(tableName, true, false))
								{
									// A full-text search index takes only a name and expression;
									// other indexes also take the primary and unique flags.
									switch (idxEditForm.IndexType)
									{
										case IndexType.FullTextSearch:
											tbl.CreateFTSIndex(idxEditForm.IndexName, idxEditForm.KeyExpression);
											break;
										default:
											tbl.CreateIndex(idxEditForm.IndexName, idxEditForm.KeyExpression, idxEditForm.PK, idxEditForm.Unique);
											break;
									}
								}
							} // using

							// Updated current node description
							this.parent.UpdateCurrentNode();
						}
						break;

					case TypeOfInfo.ForeignKeys:
						{
							errorMessage = "Foreign key creation error";
							using (RelationShipEditForm relEdit = new RelationShipEditForm(db, tableName))
							{
								relEdit.Text = "Add Foreign Key";
								// The current table is the foreign side of the new relationship;
								// the dialog supplies the primary table.
								relEdit.ForeignTableName = tableName;
								if (relEdit.ShowDialog() == DialogResult.Cancel)
									return;

								using (IVistaDBTable tbl = db.OpenTable(tableName, true, false))
								{
									tbl.CreateForeignKey(relEdit.RelName, relEdit.ForeignKey, relEdit.PrimaryTableName, relEdit.UpdateIntegrity, relEdit.DeleteIntegrity, relEdit.RelDesc);
								}
							} // using
							// Updated current node description
							this.parent.UpdateCurrentNode();
						}
						break;
				}
				// Refill keeps the existing columns.
				FillMainListView(false, true);
			}
			catch(VistaDBException vdbEx)
			{
				VistaDBErrorBox.Show(vdbEx, errorMessage);
			}
			catch(Exception)
			{
				// Exceptions other than VistaDB ones are swallowed here, reported only through the
				// debug assertion.
				Debug.Assert(false, "Unhandled exception from Add Table Objects method");
			}
		}

		/// <summary>
		/// Lets a caller drop an object by name without using the list. It overwrites the database,
		/// table and kind, but exclusive and readOnly keep their previous values, which are false
		/// if InitializeForm never ran.
		/// </summary>
		public void Delete(IVistaDBDatabase db, string tableName, string objectName, TypeOfInfo info)
		{
			this.db = db;
			this.tableName = tableName;
			this.typeOfInfo = info;

			Delete(objectName);
		}

		/// <summary>
		/// A null name means drop the row selected in the list; with no selection nothing happens.
		/// </summary>
		private void Delete(string objectName)
		{
			string errorMessage = String.Empty;
			IVistaDBTable tbl;

			if (objectName == null)
			{
				if (listViewObjects.SelectedItems.Count == 0)
					return;

				if (listViewObjects.SelectedItems[0] == null)
					return;
			}

			try
			{
				switch (typeOfInfo)
				{
					case TypeOfInfo.Constraints:
						{
							errorMessage = "Deleting constraint error";
							// An explicit name wins over the selection.
							string name = (objectName == null) ? listViewObjects.SelectedItems[0].Text : objectName;
							// Answering No returns before the table is opened, leaving the schema
							// unchanged.
							if (MessageBox.Show("Do you want to drop " + name + " constraint?", "VistaDB Table Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
								return;

							using (tbl = db.OpenTable(this.tableName, this.exclusive, this.readOnly))
							{
								tbl.DropConstraint(name);
							}
						}
						break;

					case TypeOfInfo.Indexes:
						{
							errorMessage = "Deleting index error";
							string name = (objectName == null) ? listViewObjects.SelectedItems[0].Text : objectName;
							if (MessageBox.Show("Do you want to drop " + name + " index?", "VistaDB Table Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
								return;

							using (tbl = db.OpenTable(this.tableName, this.exclusive, this.readOnly))
							{
								tbl.DropIndex(name);
							}
						}
						break;

					case TypeOfInfo.ForeignKeys:
						{
							errorMessage = "Deleting foreign key error";
							string name = (objectName == null) ? listViewObjects.SelectedItems[0].Text : objectName;
							if (MessageBox.Show("Do you want to drop " + name + " relationship?", "VistaDB Table Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
								return;

							using (tbl = db.OpenTable(this.tableName, this.exclusive, this.readOnly))
							{
								// Just Drop it
								tbl.DropForeignKey(name);
							}
						}
						break;
				} // switch

				FillMainListView(false, true);
				// The Modify and Drop buttons are disabled to match the empty selection; the
				// context menu items are left as they are.
				buttonMod.Enabled = false;
				buttonDel.Enabled = false;
				// From FillMainList we loss listviewobject selection
				// Updated current node description
				this.parent.UpdateCurrentNode();
			}
			catch(VistaDBException vdbEx)
			{
				VistaDBErrorBox.Show(vdbEx, errorMessage);
			}
			catch
			{
				Debug.Assert(false, "Unhandled exception happend in DeleteTableObject method");
			}
		}

		/// <summary>
		/// Works on the selected row only. The finally block refills the list on every path,
		/// including a cancelled dialog or a failure.
		/// </summary>
		public void Modify()
		{
			string errorMessage = string.Empty;
			if ((listViewObjects.SelectedItems == null) || (listViewObjects.SelectedItems.Count == 0))
				return;

			if (listViewObjects.SelectedItems[0] == null)
				return;

			try
			{
				// Current values are read back from the row's subitems by position, matching the
				// column order built in FillMainListView.
				ListViewItem item = listViewObjects.SelectedItems[0];

				switch(typeOfInfo)
				{
					case TypeOfInfo.Constraints:
						{
							using(ConstraintsEditForm constrEdit = new ConstraintsEditForm())
							{
								constrEdit.Text = "Modify constraint";
								// The old name is kept apart so the original constraint can be
								// dropped even if the dialog renames it.
								string constrName = item.SubItems[0].Text;
								constrEdit.ConstrName = constrName;
								constrEdit.ConstrDescription = item.SubItems[2].Text;
								constrEdit.ConstrExpression = item.SubItems[1].Text;
								constrEdit.AddIns = item.SubItems[3].Text == "Yes";
								constrEdit.AffUpd = item.SubItems[4].Text == "Yes";
								constrEdit.AffDef = item.SubItems[5].Text == "Yes";
								if (constrEdit.ShowDialog() == DialogResult.Cancel)
									return;

								using(IVistaDBTable tbl = db.OpenTable(tableName, this.exclusive, this.readOnly))
								{
									// Marks a rollback so the finally block does not commit after
									// it; on success the finally block commits.
									bool isRolledback = false;
									try
									{
										// BEGINS TRANSACTION
										db.BeginTransaction();

										// First delete old constraint
										tbl.DropConstraint(constrName);

										// Second create new constraint
										tbl.CreateConstraint(constrEdit.ConstrName, constrEdit.ConstrExpression, constrEdit.ConstrDescription, constrEdit.AddIns, constrEdit.AffUpd, constrEdit.AffDef);
									}
									catch 
									{
										// ROLLBACKS TRANSACTION
										db.RollbackTransaction();
										isRolledback = true;
										// Rethrowing sends VistaDB errors to the outer catch,
										// which shows them after the rollback.
										throw;
									}
									finally
									{
										if (!isRolledback)
											// COMMITS TRANSACTION
											db.CommitTransaction();
									}
								}
							} // using
						}
						break;

					case TypeOfInfo.Indexes:
						{
							using(IndexEditForm idxEdit = new IndexEditForm(new TestSQLExpressionDelegate(this.TestExpression)))
							{
								// Fill all available columns for a combo box
								idxEdit.TableColumns = this.tblSchema;

								string idxName = item.SubItems[0].Text;
								// Looks up full index details in the snapshot by the row's name,
								// since the row holds only display text.
								IVistaDBIndexInformation indInfo = tblSchema.Indexes[idxName];

								idxEdit.Text = "Modify Index";
								idxEdit.IndexName = idxName;
								idxEdit.PK = indInfo.Primary;
								idxEdit.Unique = indInfo.Unique;
								// Any index that is not full-text search is edited as an Sql type
								// index.
								IndexType type = IndexType.Sql;
								if (indInfo.FullTextSearch)
									type = IndexType.FullTextSearch; 
								idxEdit.IndexType = type;
								// The dialog receives the key structure together with the schema
								// to rebuild its key expression.
								idxEdit.SetKeyExpression(indInfo.KeyStructure, this.tblSchema);

								if(idxEdit.ShowDialog() == DialogResult.Cancel)
									return;

								using(IVistaDBTable tbl = db.OpenTable(tableName, this.exclusive, this.readOnly))
								{
									bool isRolledback = false;
									try
									{
										// BEGINS TRANSACTION
										db.BeginTransaction();

										// First delete old index
										tbl.DropIndex(idxName);

										// Second create new index
										switch (idxEdit.IndexType)
										{
											case IndexType.FullTextSearch:
												tbl.CreateFTSIndex(idxEdit.IndexName, idxEdit.KeyExpression);
												break;
											default:
												tbl.CreateIndex(idxEdit.IndexName, idxEdit.KeyExpression, idxEdit.PK, idxEdit.Unique);
												break;
										}
									}
									catch 
									{
										// ROLLBACKS TRANSACTION
										db.RollbackTransaction();
										isRolledback = true;
										throw;
									}
									finally
									{
										if (!isRolledback)
											// COMMITS TRANSACTION
											db.CommitTransaction();
									}
								}
							} // using
						}
						break;

					case TypeOfInfo.ForeignKeys:
						{
							using(RelationShipEditForm relEdit = new RelationShipEditForm(db, tableName))
							{
								string relName = item.SubItems[0].Text;
								// Foreign key details come from the snapshot, keyed by the name
								// shown in the row.
								IVistaDBRelationshipInformation relInfo = tblSchema.ForeignKeys[relName];

								relEdit.Text = "Modify Relationship";
								relEdit.RelName = relInfo.Name;
								relEdit.RelDesc = relInfo.Description;
								relEdit.ForeignTableName = relInfo.ForeignTable;
								relEdit.PrimaryTableName = relInfo.PrimaryTable;
								relEdit.UpdateIntegrity = relInfo.UpdateIntegrity;
								relEdit.DeleteIntegrity = relInfo.DeleteIntegrity;
								relEdit.ForeignKey = relInfo.ForeignKey;

								if (relEdit.ShowDialog() == DialogResult.Cancel)
									return;

								using(IVistaDBTable tbl = db.OpenTable(tableName, this.exclusive, this.readOnly))
								{
									bool isRolledback = false;
									try
									{
										// BEGINS TRANSACTION
										db.BeginTransaction();

										// First delete old foreign key
										tbl.DropForeignKey(relName);

										// Second create new foreign key
										tbl.CreateForeignKey(relEdit.RelName, relEdit.ForeignKey, relEdit.PrimaryTableName, relEdit.UpdateIntegrity, relEdit.DeleteIntegrity, relEdit.RelDesc);

									}
									catch 
									{
										// ROLLBACKS TRANSACTION
										db.RollbackTransaction();
										isRolledback = true;
										throw;
									}
									finally
									{
										if (!isRolledback)
											// COMMITS TRANSACTION
											db.CommitTransaction();
									}
								}
							} // using
						}
						break;

				} // switch

				// The parent's node is refreshed only when the change succeeded.
				parent.UpdateCurrentNode();
			}
			catch(VistaDBException vdbEx)
			{
				VistaDBErrorBox.Show(vdbEx, errorMessage);
			}
			catch
			{
				Debug.Assert(false, "Exception happened in UpdateTableObject method");
			}
			finally
			{
				// Runs even after an early return on cancel.
				FillMainListView(false, true);
			}
		}

		/// <summary>
		/// Modifies the selected index, constraint or foreign key
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonMod_Click(object sender, EventArgs e)
		{
			Modify();
		}

		private void listViewObjects_SelectedIndexChanged(object sender, EventArgs e)
		{
			// For a read-only table Modify and Drop never become enabled, whatever is selected.
			if (readOnly)
				return;

			// The list allows one selected row at most, so any selection enables both actions.
			if (listViewObjects.SelectedItems.Count != 0)
			{
				buttonDel.Enabled = true;
				buttonMod.Enabled = true;
				modifyToolStripMenuItem.Enabled = true;
				dropToolStripMenuItem.Enabled = true;
			}
			else
			{
				buttonDel.Enabled = false;
				buttonMod.Enabled = false;
				modifyToolStripMenuItem.Enabled = false;
				dropToolStripMenuItem.Enabled = false;
			}
		}

		/// <summary>
		/// Adds an index, constraint or foreign key
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonAdd_Click(object sender, EventArgs e)
		{
			Add();
		}

		/// <summary>
		/// Drops the selected index, constraint or foreign key
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonDel_Click(object sender, EventArgs e)
		{
			// Null tells Delete to use the selected row.
			Delete(null);
		}

		private void addToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Add();
		}

		private void modifyToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Modify();
		}

		private void dropToolStripMenuItem_Click(object sender, EventArgs e)
		{
			// Same path as the Drop button.
			Delete(null);
		}

		/// <summary>
		/// Double-clicking a row opens the modify dialog; a click that leaves no row selected is
		/// ignored.
		/// </summary>
		private void listViewObjects_DoubleClick(object sender, EventArgs e)
		{
			if (listViewObjects.SelectedItems == null)
				return;

			if (listViewObjects.SelectedItems.Count == 0)
				return;

			Modify();
		}

		/// <summary>
		/// Clean up any resources being used
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			// Components are released only on an explicit dispose, not from the finalizer path.
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.ListViewGroup listViewGroup1 = new System.Windows.Forms.ListViewGroup("Indexes Information:", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup2 = new System.Windows.Forms.ListViewGroup("Constraints Information:", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup3 = new System.Windows.Forms.ListViewGroup("Relationships Information:", System.Windows.Forms.HorizontalAlignment.Left);
			this.listViewObjects = new System.Windows.Forms.ListView();
			this.contextMenuStripObjects = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.addToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.modifyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.buttonMod = new System.Windows.Forms.Button();
			this.buttonDel = new System.Windows.Forms.Button();
			this.buttonAdd = new System.Windows.Forms.Button();
			this.contextMenuStripObjects.SuspendLayout();
			this.SuspendLayout();
			// 
			// listViewObjects
			// 
			this.listViewObjects.Anchor = ((System.Windows.Forms.AnchorStyles)(((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right))));
			this.listViewObjects.ContextMenuStrip = this.contextMenuStripObjects;
			this.listViewObjects.FullRowSelect = true;
			listViewGroup1.Header = "Indexes Information:";
			listViewGroup1.Name = "listViewGroupIndexes";
			listViewGroup2.Header = "Constraints Information:";
			listViewGroup2.Name = "listViewGroupConstraints";
			listViewGroup3.Header = "Relationships Information:";
			listViewGroup3.Name = "listViewGroupRelationships";
			this.listViewObjects.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
            listViewGroup1,
            listViewGroup2,
            listViewGroup3});
			this.listViewObjects.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listViewObjects.HideSelection = false;
			this.listViewObjects.Location = new System.Drawing.Point(0, 0);
			this.listViewObjects.MultiSelect = false;
			this.listViewObjects.Name = "listViewObjects";
			this.listViewObjects.Size = new System.Drawing.Size(652, 367);
			this.listViewObjects.TabIndex = 0;
			this.listViewObjects.UseCompatibleStateImageBehavior = false;
			this.listViewObjects.View = System.Windows.Forms.View.Details;
			this.listViewObjects.DoubleClick += new System.EventHandler(this.listViewObjects_DoubleClick);
			this.listViewObjects.SelectedIndexChanged += new System.EventHandler(this.listViewObjects_SelectedIndexChanged);
			// 
			// contextMenuStripObjects
			// 
			this.contextMenuStripObjects.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.addToolStripMenuItem,
            this.modifyToolStripMenuItem,
            this.dropToolStripMenuItem});
			this.contextMenuStripObjects.Name = "contextMenuStripObjects";
			this.contextMenuStripObjects.Size = new System.Drawing.Size(121, 70);
			// 
			// addToolStripMenuItem
			// 
			this.addToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.add3;
			this.addToolStripMenuItem.Name = "addToolStripMenuItem";
			this.addToolStripMenuItem.Size = new System.Drawing.Size(120, 22);
			this.addToolStripMenuItem.Text = "First";
			this.addToolStripMenuItem.Click += new System.EventHandler(this.addToolStripMenuItem_Click);
			// 
			// modifyToolStripMenuItem
			// 
			this.modifyToolStripMenuItem.Enabled = false;
			this.modifyToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.refresh;
			this.modifyToolStripMenuItem.Name = "modifyToolStripMenuItem";
			this.modifyToolStripMenuItem.Size = new System.Drawing.Size(120, 22);
			this.modifyToolStripMenuItem.Text = "Second";
			this.modifyToolStripMenuItem.Click += new System.EventHandler(this.modifyToolStripMenuItem_Click);
			// 
			// dropToolStripMenuItem
			// 
			this.dropToolStripMenuItem.Enabled = false;
			this.dropToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.remove;
			this.dropToolStripMenuItem.Name = "dropToolStripMenuItem";
			this.dropToolStripMenuItem.Size = new System.Drawing.Size(120, 22);
			this.dropToolStripMenuItem.Text = "Third";
			this.dropToolStripMenuItem.Click += new System.EventHandler(this.dropToolStripMenuItem_Click);
			// 
			// buttonMod
			// 
			this.buttonMod.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonMod.Enabled = false;
			this.buttonMod.Image = global::DBASampleTool.Properties.Resources.refresh;
			this.buttonMod.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.buttonMod.Location = new System.Drawing.Point(375, 373);
			this.buttonMod.Name = "buttonMod";
			this.buttonMod.Size = new System.Drawing.Size(130, 30);
			this.buttonMod.TabIndex = 2;
			this.buttonMod.Text = "Modify Constraint";
			this.buttonMod.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.buttonMod.UseVisualStyleBackColor = true;
			this.buttonMod.Click += new System.EventHandler(this.buttonMod_Click);
			// 
			// buttonDel
			// 
			this.buttonDel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonDel.Enabled = false;
			this.buttonDel.Image = global::DBASampleTool.Properties.Resources.remove;
			this.buttonDel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.buttonDel.Location = new System.Drawing.Point(511, 373);
			this.buttonDel.Name = "buttonDel";
			this.buttonDel.Size = new System.Drawing.Size(130, 30);
			this.buttonDel.TabIndex = 3;
			this.buttonDel.Text = "Drop Constraint";
			this.buttonDel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.buttonDel.UseVisualStyleBackColor = true;
			this.buttonDel.Click += new System.EventHandler(this.buttonDel_Click);
			// 
			// buttonAdd
			// 
			this.buttonAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonAdd.Image = global::DBASampleTool.Properties.Resources.add3;
			this.buttonAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.buttonAdd.Location = new System.Drawing.Point(239, 373);
			this.buttonAdd.Name = "buttonAdd";
			this.buttonAdd.Size = new System.Drawing.Size(130, 30);
			this.buttonAdd.TabIndex = 1;
			this.buttonAdd.Text = "Add Constraint";
			this.buttonAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.buttonAdd.UseVisualStyleBackColor = true;
			this.buttonAdd.Click += new System.EventHandler(this.buttonAdd_Click);
			// 
			// TableObjectsManagerForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(653, 415);
			this.Controls.Add(this.listViewObjects);
			this.Controls.Add(this.buttonMod);
			this.Controls.Add(this.buttonDel);
			this.Controls.Add(this.buttonAdd);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "TableObjectsManagerForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Constraints Manager";
			this.contextMenuStripObjects.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
