using System;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Security.Cryptography;
using VistaDB.Provider;
using VistaDB.DDA;


namespace DBASampleTool
{
	public partial class MainForm : Form
	{
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
			System.Windows.Forms.ListViewGroup listViewGroup118 = new System.Windows.Forms.ListViewGroup("Tables", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup119 = new System.Windows.Forms.ListViewGroup("Table", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup120 = new System.Windows.Forms.ListViewGroup("Columns", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup121 = new System.Windows.Forms.ListViewGroup("Column", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup122 = new System.Windows.Forms.ListViewGroup("Indexes", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup123 = new System.Windows.Forms.ListViewGroup("Index", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup124 = new System.Windows.Forms.ListViewGroup("Constraint", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup125 = new System.Windows.Forms.ListViewGroup("Relationship", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup126 = new System.Windows.Forms.ListViewGroup("Relationships", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup127 = new System.Windows.Forms.ListViewGroup("Views", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup128 = new System.Windows.Forms.ListViewGroup("View", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup129 = new System.Windows.Forms.ListViewGroup("CLR Procs", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup130 = new System.Windows.Forms.ListViewGroup("CLR Procs", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup131 = new System.Windows.Forms.ListViewGroup("CLR Proc", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup132 = new System.Windows.Forms.ListViewGroup("CLR Triggers", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup133 = new System.Windows.Forms.ListViewGroup("CLR Trigger", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup134 = new System.Windows.Forms.ListViewGroup("Assembly", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup135 = new System.Windows.Forms.ListViewGroup("Stored Procedures ", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup136 = new System.Windows.Forms.ListViewGroup("Stored Procedure", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup137 = new System.Windows.Forms.ListViewGroup("Parameters", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup138 = new System.Windows.Forms.ListViewGroup("Parameter", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup139 = new System.Windows.Forms.ListViewGroup("Programmability", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup140 = new System.Windows.Forms.ListViewGroup("UDF Function", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroup141 = new System.Windows.Forms.ListViewGroup("UDF Functions", System.Windows.Forms.HorizontalAlignment.Left);
			this.mainSplitContainer = new System.Windows.Forms.SplitContainer();
			this.mainTreeView = new System.Windows.Forms.TreeView();
			this.contextMenuStripMain = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.cmNewDatabase = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep11 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCreateTbl = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep1 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCopyTblStruct = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterTbl = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDelRecords = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropTbl = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep2 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCreateView = new System.Windows.Forms.ToolStripMenuItem();
			this.cmRenameView = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterView = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropView = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep3 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCreateIdx = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterIdx = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropIdx = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep4 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCreateConstr = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterConstr = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropConstr = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep5 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCreateFK = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterFK = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropFK = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep6 = new System.Windows.Forms.ToolStripSeparator();
			this.cmCreateAssem = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropAssem = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep7 = new System.Windows.Forms.ToolStripSeparator();
			this.cmNewTrigger = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropTrigger = new System.Windows.Forms.ToolStripMenuItem();
			this.cmRegProc = new System.Windows.Forms.ToolStripMenuItem();
			this.cmUnregProc = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep8 = new System.Windows.Forms.ToolStripSeparator();
			this.cmAddColumn = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterColumn = new System.Windows.Forms.ToolStripMenuItem();
			this.cmCreateSP = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropColumn = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterSP = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropSp = new System.Windows.Forms.ToolStripMenuItem();
			this.cmCreateUdf = new System.Windows.Forms.ToolStripMenuItem();
			this.cmAlterUdf = new System.Windows.Forms.ToolStripMenuItem();
			this.cmDropUdf = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSep10 = new System.Windows.Forms.ToolStripSeparator();
			this.cmRefresh = new System.Windows.Forms.ToolStripMenuItem();
			this.imageListDBIcons = new System.Windows.Forms.ImageList(this.components);
			this.listViewMain = new System.Windows.Forms.ListView();
			this.menuStrip1 = new System.Windows.Forms.MenuStrip();
			this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.newToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.openVistaDB3DatabaseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ReopenDBMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.closeDBtoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
			this.newQueryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.loadQueryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.saveQueryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.xMLImportAndExportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
			this.openDatabaseConfigurationToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.saveConfigurationToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.saveConfigurationAsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
			this.printMainWindowToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
			this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dataBAseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.encryptionSettingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.databasePropertiesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.tableToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.createToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator18 = new System.Windows.Forms.ToolStripSeparator();
			this.copyStructToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripMenuItemAlterTbl = new System.Windows.Forms.ToolStripMenuItem();
			this.DelAlltoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropTableToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator19 = new System.Windows.Forms.ToolStripSeparator();
			this.createNewIndexToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.DelIndexToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator20 = new System.Windows.Forms.ToolStripSeparator();
			this.CreateConstraintsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.deleteConstraintToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator21 = new System.Windows.Forms.ToolStripSeparator();
			this.createFKMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.deleteFKToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
			this.defineCLRTriggerToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropCLRTriggerToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.createNewVIewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
			this.deleteNewViewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripSeparator();
			this.alterViewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.cLRProceduresToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.createNewAssemblyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropAssemblyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator29 = new System.Windows.Forms.ToolStripSeparator();
			this.registerNewProcedureToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropProcedureToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.optionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.WndtoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator17 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripMain = new System.Windows.Forms.ToolStrip();
			this.toolStripSeparator15 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonNewDatabase = new System.Windows.Forms.ToolStripButton();
			this.toolStripSplitButtonOpen = new System.Windows.Forms.ToolStripSplitButton();
			this.toolStripClose = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator14 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonNewQuery = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonOpenQuery = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonSaveSQL = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripDropDownButtonAccessMode = new System.Windows.Forms.ToolStripDropDownButton();
			this.toolStripSeparator22 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripCreateTable = new System.Windows.Forms.ToolStripButton();
			this.toolStripDropTableButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator23 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonNewView = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonDropView = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator27 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripMngIndexButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripDelIndex = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator24 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripMngConstraintsButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripDelConstraint = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator25 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripMngFKButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripDelFK = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator26 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonCreateAss = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonDropAss = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonCreateCLR = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonDropCLR = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButtonStart = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonCommit = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonRollBack = new System.Windows.Forms.ToolStripButton();
			this.toolStripLabelTransLevelCaption = new System.Windows.Forms.ToolStripLabel();
			this.toolStripLabelTransLevel = new System.Windows.Forms.ToolStripLabel();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.contextMenuColProp = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.setIdentityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.setDefaultValueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropIdentityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.dropDefaultValueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.mainSplitContainer.Panel1.SuspendLayout();
			this.mainSplitContainer.Panel2.SuspendLayout();
			this.mainSplitContainer.SuspendLayout();
			this.contextMenuStripMain.SuspendLayout();
			this.menuStrip1.SuspendLayout();
			this.toolStripMain.SuspendLayout();
			this.contextMenuColProp.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainSplitContainer
			// 
			this.mainSplitContainer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mainSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.mainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
			this.mainSplitContainer.Location = new System.Drawing.Point(0, 52);
			this.mainSplitContainer.Name = "mainSplitContainer";
			// 
			// mainSplitContainer.Panel1
			// 
			this.mainSplitContainer.Panel1.Controls.Add(this.mainTreeView);
			this.mainSplitContainer.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			// 
			// mainSplitContainer.Panel2
			// 
			this.mainSplitContainer.Panel2.BackColor = System.Drawing.SystemColors.Window;
			this.mainSplitContainer.Panel2.Controls.Add(this.listViewMain);
			this.mainSplitContainer.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.mainSplitContainer.Size = new System.Drawing.Size(792, 518);
			this.mainSplitContainer.SplitterDistance = 223;
			this.mainSplitContainer.SplitterWidth = 3;
			this.mainSplitContainer.TabIndex = 0;
			// 
			// mainTreeView
			// 
			this.mainTreeView.BackColor = System.Drawing.SystemColors.Window;
			this.mainTreeView.ContextMenuStrip = this.contextMenuStripMain;
			this.mainTreeView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mainTreeView.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.mainTreeView.HideSelection = false;
			this.mainTreeView.ImageIndex = 0;
			this.mainTreeView.ImageList = this.imageListDBIcons;
			this.mainTreeView.Location = new System.Drawing.Point(0, 0);
			this.mainTreeView.Name = "mainTreeView";
			this.mainTreeView.SelectedImageIndex = 0;
			this.mainTreeView.Size = new System.Drawing.Size(219, 514);
			this.mainTreeView.TabIndex = 0;
			this.mainTreeView.MouseClick += new System.Windows.Forms.MouseEventHandler(this.mainTreeView_MouseClick);
			this.mainTreeView.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.mainTreeView_AfterLabelEdit);
			this.mainTreeView.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.mainTreeView_AfterSelect);
			this.mainTreeView.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.mainTreeView_BeforeSelect);
			// 
			// contextMenuStripMain
			// 
			this.contextMenuStripMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cmNewDatabase,
            this.cmSep11,
            this.cmCreateTbl,
            this.cmSep1,
            this.cmCopyTblStruct,
            this.cmAlterTbl,
            this.cmDelRecords,
            this.cmDropTbl,
            this.cmSep2,
            this.cmCreateView,
            this.cmRenameView,
            this.cmAlterView,
            this.cmDropView,
            this.cmSep3,
            this.cmCreateIdx,
            this.cmAlterIdx,
            this.cmDropIdx,
            this.cmSep4,
            this.cmCreateConstr,
            this.cmAlterConstr,
            this.cmDropConstr,
            this.cmSep5,
            this.cmCreateFK,
            this.cmAlterFK,
            this.cmDropFK,
            this.cmSep6,
            this.cmCreateAssem,
            this.cmDropAssem,
            this.cmSep7,
            this.cmNewTrigger,
            this.cmDropTrigger,
            this.cmRegProc,
            this.cmUnregProc,
            this.cmSep8,
            this.cmAddColumn,
            this.cmAlterColumn,
            this.cmCreateSP,
            this.cmDropColumn,
            this.cmAlterSP,
            this.cmDropSp,
            this.cmCreateUdf,
            this.cmAlterUdf,
            this.cmDropUdf,
            this.cmSep10,
            this.cmRefresh});
			this.contextMenuStripMain.Name = "contextMenuStripMain";
			this.contextMenuStripMain.Size = new System.Drawing.Size(203, 834);
			// 
			// cmNewDatabase
			// 
			this.cmNewDatabase.Image = global::DBASampleTool.Properties.Resources.v_new_database;
			this.cmNewDatabase.Name = "cmNewDatabase";
			this.cmNewDatabase.Size = new System.Drawing.Size(202, 22);
			this.cmNewDatabase.Text = "New Database...";
			this.cmNewDatabase.Click += new System.EventHandler(this.cmNewDatabase_Click);
			// 
			// cmSep11
			// 
			this.cmSep11.Name = "cmSep11";
			this.cmSep11.Size = new System.Drawing.Size(199, 6);
			// 
			// cmCreateTbl
			// 
			this.cmCreateTbl.Image = global::DBASampleTool.Properties.Resources.table_icon;
			this.cmCreateTbl.ImageTransparentColor = System.Drawing.Color.White;
			this.cmCreateTbl.Name = "cmCreateTbl";
			this.cmCreateTbl.Size = new System.Drawing.Size(202, 22);
			this.cmCreateTbl.Text = "New Table";
			this.cmCreateTbl.Visible = false;
			this.cmCreateTbl.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// cmSep1
			// 
			this.cmSep1.Name = "cmSep1";
			this.cmSep1.Size = new System.Drawing.Size(199, 6);
			this.cmSep1.Visible = false;
			// 
			// cmCopyTblStruct
			// 
			this.cmCopyTblStruct.Name = "cmCopyTblStruct";
			this.cmCopyTblStruct.Size = new System.Drawing.Size(202, 22);
			this.cmCopyTblStruct.Text = "Copy Table Schema";
			this.cmCopyTblStruct.Visible = false;
			this.cmCopyTblStruct.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// cmAlterTbl
			// 
			this.cmAlterTbl.Name = "cmAlterTbl";
			this.cmAlterTbl.Size = new System.Drawing.Size(202, 22);
			this.cmAlterTbl.Text = "Alter Table";
			this.cmAlterTbl.Visible = false;
			this.cmAlterTbl.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// cmDelRecords
			// 
			this.cmDelRecords.Name = "cmDelRecords";
			this.cmDelRecords.Size = new System.Drawing.Size(202, 22);
			this.cmDelRecords.Text = "Delete all records";
			this.cmDelRecords.Visible = false;
			this.cmDelRecords.Click += new System.EventHandler(this.cmDelRecords_Click);
			// 
			// cmDropTbl
			// 
			this.cmDropTbl.Image = ((System.Drawing.Image)(resources.GetObject("cmDropTbl.Image")));
			this.cmDropTbl.ImageTransparentColor = System.Drawing.Color.White;
			this.cmDropTbl.Name = "cmDropTbl";
			this.cmDropTbl.Size = new System.Drawing.Size(202, 22);
			this.cmDropTbl.Text = "Drop Table";
			this.cmDropTbl.Visible = false;
			this.cmDropTbl.Click += new System.EventHandler(this.cmDropTbl_Click);
			// 
			// cmSep2
			// 
			this.cmSep2.Name = "cmSep2";
			this.cmSep2.Size = new System.Drawing.Size(199, 6);
			this.cmSep2.Visible = false;
			// 
			// cmCreateView
			// 
			this.cmCreateView.Image = global::DBASampleTool.Properties.Resources.view_bmp;
			this.cmCreateView.ImageTransparentColor = System.Drawing.Color.White;
			this.cmCreateView.Name = "cmCreateView";
			this.cmCreateView.Size = new System.Drawing.Size(202, 22);
			this.cmCreateView.Text = "New View";
			this.cmCreateView.Visible = false;
			this.cmCreateView.Click += new System.EventHandler(this.CreateViewForm);
			// 
			// cmRenameView
			// 
			this.cmRenameView.Name = "cmRenameView";
			this.cmRenameView.Size = new System.Drawing.Size(202, 22);
			this.cmRenameView.Text = "Rename View";
			this.cmRenameView.Click += new System.EventHandler(this.cmRenameView_Click);
			// 
			// cmAlterView
			// 
			this.cmAlterView.Name = "cmAlterView";
			this.cmAlterView.Size = new System.Drawing.Size(202, 22);
			this.cmAlterView.Text = "Alter View";
			this.cmAlterView.Visible = false;
			this.cmAlterView.Click += new System.EventHandler(this.CreateViewForm);
			// 
			// cmDropView
			// 
			this.cmDropView.Image = global::DBASampleTool.Properties.Resources.drop_view_bmp;
			this.cmDropView.Name = "cmDropView";
			this.cmDropView.Size = new System.Drawing.Size(202, 22);
			this.cmDropView.Text = "Drop View";
			this.cmDropView.Visible = false;
			this.cmDropView.Click += new System.EventHandler(this.DropView);
			// 
			// cmSep3
			// 
			this.cmSep3.Name = "cmSep3";
			this.cmSep3.Size = new System.Drawing.Size(199, 6);
			this.cmSep3.Visible = false;
			// 
			// cmCreateIdx
			// 
			this.cmCreateIdx.Image = ((System.Drawing.Image)(resources.GetObject("cmCreateIdx.Image")));
			this.cmCreateIdx.ImageTransparentColor = System.Drawing.Color.White;
			this.cmCreateIdx.Name = "cmCreateIdx";
			this.cmCreateIdx.Size = new System.Drawing.Size(202, 22);
			this.cmCreateIdx.Text = "New Index";
			this.cmCreateIdx.Visible = false;
			this.cmCreateIdx.Click += new System.EventHandler(this.cmCreateIdx_Click);
			// 
			// cmAlterIdx
			// 
			this.cmAlterIdx.Name = "cmAlterIdx";
			this.cmAlterIdx.Size = new System.Drawing.Size(202, 22);
			this.cmAlterIdx.Text = "Modify Index";
			this.cmAlterIdx.Visible = false;
			this.cmAlterIdx.Click += new System.EventHandler(this.cmAlterIdx_Click);
			// 
			// cmDropIdx
			// 
			this.cmDropIdx.Image = ((System.Drawing.Image)(resources.GetObject("cmDropIdx.Image")));
			this.cmDropIdx.ImageTransparentColor = System.Drawing.Color.White;
			this.cmDropIdx.Name = "cmDropIdx";
			this.cmDropIdx.Size = new System.Drawing.Size(202, 22);
			this.cmDropIdx.Text = "Drop Index";
			this.cmDropIdx.Visible = false;
			this.cmDropIdx.Click += new System.EventHandler(this.cmDropIdx_Click);
			// 
			// cmSep4
			// 
			this.cmSep4.Name = "cmSep4";
			this.cmSep4.Size = new System.Drawing.Size(199, 6);
			this.cmSep4.Visible = false;
			// 
			// cmCreateConstr
			// 
			this.cmCreateConstr.Image = ((System.Drawing.Image)(resources.GetObject("cmCreateConstr.Image")));
			this.cmCreateConstr.ImageTransparentColor = System.Drawing.Color.White;
			this.cmCreateConstr.Name = "cmCreateConstr";
			this.cmCreateConstr.Size = new System.Drawing.Size(202, 22);
			this.cmCreateConstr.Text = "Create Constraint";
			this.cmCreateConstr.Visible = false;
			this.cmCreateConstr.Click += new System.EventHandler(this.cmCreateConstr_Click);
			// 
			// cmAlterConstr
			// 
			this.cmAlterConstr.Name = "cmAlterConstr";
			this.cmAlterConstr.Size = new System.Drawing.Size(202, 22);
			this.cmAlterConstr.Text = "Modify Constraint";
			this.cmAlterConstr.Visible = false;
			this.cmAlterConstr.Click += new System.EventHandler(this.cmAlterConstr_Click);
			// 
			// cmDropConstr
			// 
			this.cmDropConstr.Image = ((System.Drawing.Image)(resources.GetObject("cmDropConstr.Image")));
			this.cmDropConstr.ImageTransparentColor = System.Drawing.Color.White;
			this.cmDropConstr.Name = "cmDropConstr";
			this.cmDropConstr.Size = new System.Drawing.Size(202, 22);
			this.cmDropConstr.Text = "Drop Constraint";
			this.cmDropConstr.Visible = false;
			this.cmDropConstr.Click += new System.EventHandler(this.cmDropConstr_Click);
			// 
			// cmSep5
			// 
			this.cmSep5.Name = "cmSep5";
			this.cmSep5.Size = new System.Drawing.Size(199, 6);
			this.cmSep5.Visible = false;
			// 
			// cmCreateFK
			// 
			this.cmCreateFK.Image = ((System.Drawing.Image)(resources.GetObject("cmCreateFK.Image")));
			this.cmCreateFK.ImageTransparentColor = System.Drawing.Color.White;
			this.cmCreateFK.Name = "cmCreateFK";
			this.cmCreateFK.Size = new System.Drawing.Size(202, 22);
			this.cmCreateFK.Text = "Create Foreign Key";
			this.cmCreateFK.Visible = false;
			this.cmCreateFK.Click += new System.EventHandler(this.cmCreateFK_Click);
			// 
			// cmAlterFK
			// 
			this.cmAlterFK.Name = "cmAlterFK";
			this.cmAlterFK.Size = new System.Drawing.Size(202, 22);
			this.cmAlterFK.Text = "Modify Foreign Key";
			this.cmAlterFK.Visible = false;
			this.cmAlterFK.Click += new System.EventHandler(this.cmAlterFK_Click);
			// 
			// cmDropFK
			// 
			this.cmDropFK.Image = ((System.Drawing.Image)(resources.GetObject("cmDropFK.Image")));
			this.cmDropFK.ImageTransparentColor = System.Drawing.Color.White;
			this.cmDropFK.Name = "cmDropFK";
			this.cmDropFK.Size = new System.Drawing.Size(202, 22);
			this.cmDropFK.Text = "Drop Foreign Key";
			this.cmDropFK.Visible = false;
			this.cmDropFK.Click += new System.EventHandler(this.cmDropFK_Click);
			// 
			// cmSep6
			// 
			this.cmSep6.Name = "cmSep6";
			this.cmSep6.Size = new System.Drawing.Size(199, 6);
			this.cmSep6.Visible = false;
			// 
			// cmCreateAssem
			// 
			this.cmCreateAssem.Image = ((System.Drawing.Image)(resources.GetObject("cmCreateAssem.Image")));
			this.cmCreateAssem.ImageTransparentColor = System.Drawing.Color.White;
			this.cmCreateAssem.Name = "cmCreateAssem";
			this.cmCreateAssem.Size = new System.Drawing.Size(202, 22);
			this.cmCreateAssem.Text = "Add Assembly";
			this.cmCreateAssem.Visible = false;
			this.cmCreateAssem.Click += new System.EventHandler(this.CreateAssemblyForm);
			// 
			// cmDropAssem
			// 
			this.cmDropAssem.Image = ((System.Drawing.Image)(resources.GetObject("cmDropAssem.Image")));
			this.cmDropAssem.ImageTransparentColor = System.Drawing.Color.White;
			this.cmDropAssem.Name = "cmDropAssem";
			this.cmDropAssem.Size = new System.Drawing.Size(202, 22);
			this.cmDropAssem.Text = "Drop Assembly";
			this.cmDropAssem.Visible = false;
			this.cmDropAssem.Click += new System.EventHandler(this.DropAssembly);
			// 
			// cmSep7
			// 
			this.cmSep7.Name = "cmSep7";
			this.cmSep7.Size = new System.Drawing.Size(199, 6);
			this.cmSep7.Visible = false;
			// 
			// cmNewTrigger
			// 
			this.cmNewTrigger.Image = global::DBASampleTool.Properties.Resources.trigger;
			this.cmNewTrigger.ImageTransparentColor = System.Drawing.Color.White;
			this.cmNewTrigger.Name = "cmNewTrigger";
			this.cmNewTrigger.Size = new System.Drawing.Size(202, 22);
			this.cmNewTrigger.Text = "New Trigger";
			this.cmNewTrigger.Click += new System.EventHandler(this.CreateTriggerForm);
			// 
			// cmDropTrigger
			// 
			this.cmDropTrigger.Name = "cmDropTrigger";
			this.cmDropTrigger.Size = new System.Drawing.Size(202, 22);
			this.cmDropTrigger.Text = "DropTrigger";
			this.cmDropTrigger.Click += new System.EventHandler(this.cmDropTrigger_Click);
			// 
			// cmRegProc
			// 
			this.cmRegProc.Image = ((System.Drawing.Image)(resources.GetObject("cmRegProc.Image")));
			this.cmRegProc.ImageTransparentColor = System.Drawing.Color.White;
			this.cmRegProc.Name = "cmRegProc";
			this.cmRegProc.Size = new System.Drawing.Size(202, 22);
			this.cmRegProc.Text = "Register CLR Proc";
			this.cmRegProc.Visible = false;
			this.cmRegProc.Click += new System.EventHandler(this.CreateCLRProcForm);
			// 
			// cmUnregProc
			// 
			this.cmUnregProc.Image = global::DBASampleTool.Properties.Resources.drop_clrProc_icon;
			this.cmUnregProc.ImageTransparentColor = System.Drawing.Color.White;
			this.cmUnregProc.Name = "cmUnregProc";
			this.cmUnregProc.Size = new System.Drawing.Size(202, 22);
			this.cmUnregProc.Text = "Unregister CLR Proc";
			this.cmUnregProc.Visible = false;
			this.cmUnregProc.Click += new System.EventHandler(this.DropCLRProc);
			// 
			// cmSep8
			// 
			this.cmSep8.Name = "cmSep8";
			this.cmSep8.Size = new System.Drawing.Size(199, 6);
			this.cmSep8.Visible = false;
			// 
			// cmAddColumn
			// 
			this.cmAddColumn.Image = global::DBASampleTool.Properties.Resources.column_icon;
			this.cmAddColumn.ImageTransparentColor = System.Drawing.Color.White;
			this.cmAddColumn.Name = "cmAddColumn";
			this.cmAddColumn.Size = new System.Drawing.Size(202, 22);
			this.cmAddColumn.Text = "Add New Column";
			this.cmAddColumn.Visible = false;
			this.cmAddColumn.Click += new System.EventHandler(this.cmAddColumn_Click);
			// 
			// cmAlterColumn
			// 
			this.cmAlterColumn.Name = "cmAlterColumn";
			this.cmAlterColumn.Size = new System.Drawing.Size(202, 22);
			this.cmAlterColumn.Text = "Alter Column";
			this.cmAlterColumn.Visible = false;
			this.cmAlterColumn.Click += new System.EventHandler(this.CreateColumnForm);
			// 
			// cmCreateSP
			// 
			this.cmCreateSP.Image = global::DBASampleTool.Properties.Resources.clrProc_icon1;
			this.cmCreateSP.Name = "cmCreateSP";
			this.cmCreateSP.Size = new System.Drawing.Size(202, 22);
			this.cmCreateSP.Text = "Create Stored Procedure";
			this.cmCreateSP.Click += new System.EventHandler(this.CreateSPForm);
			// 
			// cmDropColumn
			// 
			this.cmDropColumn.Image = global::DBASampleTool.Properties.Resources.drop_column_icon;
			this.cmDropColumn.ImageTransparentColor = System.Drawing.Color.White;
			this.cmDropColumn.Name = "cmDropColumn";
			this.cmDropColumn.Size = new System.Drawing.Size(202, 22);
			this.cmDropColumn.Text = "Drop Column";
			this.cmDropColumn.Visible = false;
			this.cmDropColumn.Click += new System.EventHandler(this.DropColumn);
			// 
			// cmAlterSP
			// 
			this.cmAlterSP.Name = "cmAlterSP";
			this.cmAlterSP.Size = new System.Drawing.Size(202, 22);
			this.cmAlterSP.Text = "Alter Stored Procedure";
			this.cmAlterSP.Click += new System.EventHandler(this.CreateSPForm);
			// 
			// cmDropSp
			// 
			this.cmDropSp.Name = "cmDropSp";
			this.cmDropSp.Size = new System.Drawing.Size(202, 22);
			this.cmDropSp.Text = "Drop Stored Procedure";
			this.cmDropSp.Click += new System.EventHandler(this.cmDropSp_Click);
			// 
			// cmCreateUdf
			// 
			this.cmCreateUdf.Name = "cmCreateUdf";
			this.cmCreateUdf.Size = new System.Drawing.Size(202, 22);
			this.cmCreateUdf.Text = "Create Function";
			this.cmCreateUdf.Click += new System.EventHandler(this.cmCreateUdf_Click);
			// 
			// cmAlterUdf
			// 
			this.cmAlterUdf.Name = "cmAlterUdf";
			this.cmAlterUdf.Size = new System.Drawing.Size(202, 22);
			this.cmAlterUdf.Text = "Alter Function";
			this.cmAlterUdf.Click += new System.EventHandler(this.cmAlterUdf_Click);
			// 
			// cmDropUdf
			// 
			this.cmDropUdf.Name = "cmDropUdf";
			this.cmDropUdf.Size = new System.Drawing.Size(202, 22);
			this.cmDropUdf.Text = "Drop Function";
			this.cmDropUdf.Click += new System.EventHandler(this.cmDropUdf_Click);
			// 
			// cmSep10
			// 
			this.cmSep10.Name = "cmSep10";
			this.cmSep10.Size = new System.Drawing.Size(199, 6);
			// 
			// cmRefresh
			// 
			this.cmRefresh.Image = global::DBASampleTool.Properties.Resources.refresh;
			this.cmRefresh.Name = "cmRefresh";
			this.cmRefresh.Size = new System.Drawing.Size(202, 22);
			this.cmRefresh.Text = "Refresh";
			this.cmRefresh.Click += new System.EventHandler(this.cmRefresh_Click);
			// 
			// imageListDBIcons
			// 
			this.imageListDBIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListDBIcons.ImageStream")));
			this.imageListDBIcons.TransparentColor = System.Drawing.Color.Transparent;
			this.imageListDBIcons.Images.SetKeyName(0, "column_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(1, "db_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(2, "folder_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(3, "index_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(4, "PK_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(5, "table_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(6, "unique_index.bmp");
			this.imageListDBIcons.Images.SetKeyName(7, "constraint.bmp");
			this.imageListDBIcons.Images.SetKeyName(8, "foreign_key.bmp");
			this.imageListDBIcons.Images.SetKeyName(9, "view_bmp.bmp");
			this.imageListDBIcons.Images.SetKeyName(10, "assebmly_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(11, "clrProc_icon.bmp");
			this.imageListDBIcons.Images.SetKeyName(12, "v_sql.bmp");
			this.imageListDBIcons.Images.SetKeyName(13, "disabledTrigger.bmp");
			this.imageListDBIcons.Images.SetKeyName(14, "trigger.bmp");
			this.imageListDBIcons.Images.SetKeyName(15, "param_icon.bmp");
			// 
			// listViewMain
			// 
			this.listViewMain.Dock = System.Windows.Forms.DockStyle.Fill;
			listViewGroup118.Header = "Tables";
			listViewGroup118.Name = "listViewGroupTables";
			listViewGroup119.Header = "Table";
			listViewGroup119.Name = "listViewGroupTable";
			listViewGroup120.Header = "Columns";
			listViewGroup120.Name = "listViewGroupColumns";
			listViewGroup121.Header = "Column";
			listViewGroup121.Name = "listViewGroupColumn";
			listViewGroup122.Header = "Indexes";
			listViewGroup122.Name = "listViewIndexesInfo";
			listViewGroup123.Header = "Index";
			listViewGroup123.Name = "listViewGroupIndexInfo";
			listViewGroup124.Header = "Constraint";
			listViewGroup124.Name = "listViewConstraintGroup";
			listViewGroup125.Header = "Relationship";
			listViewGroup125.Name = "listViewRelationshipGroup";
			listViewGroup126.Header = "Relationships";
			listViewGroup126.Name = "listViewRelationshipsGroup";
			listViewGroup127.Header = "Views";
			listViewGroup127.Name = "listViewGroup1";
			listViewGroup128.Header = "View";
			listViewGroup128.Name = "listViewGroup2";
			listViewGroup129.Header = "CLR Procs";
			listViewGroup129.Name = "listViewGroup3";
			listViewGroup130.Header = "CLR Procs";
			listViewGroup130.Name = "listViewGroup4";
			listViewGroup131.Header = "CLR Proc";
			listViewGroup131.Name = "listViewGroup5";
			listViewGroup132.Header = "CLR Triggers";
			listViewGroup132.Name = "listViewGroup6";
			listViewGroup133.Header = "CLR Trigger";
			listViewGroup133.Name = "listViewGroup7";
			listViewGroup134.Header = "Assembly";
			listViewGroup134.Name = "listViewGroup8";
			listViewGroup135.Header = "Stored Procedures ";
			listViewGroup135.Name = "listViewGroup9";
			listViewGroup136.Header = "Stored Procedure";
			listViewGroup136.Name = "listViewGroup10";
			listViewGroup137.Header = "Parameters";
			listViewGroup137.Name = "listViewGroup11";
			listViewGroup138.Header = "Parameter";
			listViewGroup138.Name = "listViewGroup12";
			listViewGroup139.Header = "Programmability";
			listViewGroup139.Name = "listViewGroup13";
			listViewGroup140.Header = "UDF Function";
			listViewGroup140.Name = "listViewGroup14";
			listViewGroup141.Header = "UDF Functions";
			listViewGroup141.Name = "listViewGroup15";
			this.listViewMain.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
            listViewGroup118,
            listViewGroup119,
            listViewGroup120,
            listViewGroup121,
            listViewGroup122,
            listViewGroup123,
            listViewGroup124,
            listViewGroup125,
            listViewGroup126,
            listViewGroup127,
            listViewGroup128,
            listViewGroup129,
            listViewGroup130,
            listViewGroup131,
            listViewGroup132,
            listViewGroup133,
            listViewGroup134,
            listViewGroup135,
            listViewGroup136,
            listViewGroup137,
            listViewGroup138,
            listViewGroup139,
            listViewGroup140,
            listViewGroup141});
			this.listViewMain.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listViewMain.Location = new System.Drawing.Point(0, 0);
			this.listViewMain.MultiSelect = false;
			this.listViewMain.Name = "listViewMain";
			this.listViewMain.Size = new System.Drawing.Size(562, 514);
			this.listViewMain.SmallImageList = this.imageListDBIcons;
			this.listViewMain.TabIndex = 0;
			this.listViewMain.UseCompatibleStateImageBehavior = false;
			this.listViewMain.View = System.Windows.Forms.View.Details;
			this.listViewMain.Visible = false;
			this.listViewMain.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listViewMain_ItemChecked);
			this.listViewMain.BeforeLabelEdit += new System.Windows.Forms.LabelEditEventHandler(this.listViewMain_BeforeLabelEdit);
			this.listViewMain.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewMain_KeyDown);
			// 
			// menuStrip1
			// 
			this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.dataBAseToolStripMenuItem,
            this.tableToolStripMenuItem,
            this.viewToolStripMenuItem,
            this.cLRProceduresToolStripMenuItem,
            this.toolsToolStripMenuItem,
            this.WndtoolStripMenuItem,
            this.helpToolStripMenuItem});
			this.menuStrip1.Location = new System.Drawing.Point(0, 0);
			this.menuStrip1.Name = "menuStrip1";
			this.menuStrip1.Size = new System.Drawing.Size(792, 24);
			this.menuStrip1.TabIndex = 1;
			this.menuStrip1.Text = "menuStrip1";
			// 
			// fileToolStripMenuItem
			// 
			this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.newToolStripMenuItem,
            this.openVistaDB3DatabaseToolStripMenuItem,
            this.ReopenDBMenuItem,
            this.closeDBtoolStripMenuItem,
            this.toolStripSeparator13,
            this.newQueryToolStripMenuItem,
            this.loadQueryToolStripMenuItem,
            this.saveQueryToolStripMenuItem,
            this.toolStripSeparator3,
            this.xMLImportAndExportToolStripMenuItem,
            this.toolStripSeparator8,
            this.openDatabaseConfigurationToolStripMenuItem,
            this.saveConfigurationToolStripMenuItem,
            this.saveConfigurationAsToolStripMenuItem,
            this.toolStripSeparator12,
            this.printMainWindowToolStripMenuItem,
            this.toolStripSeparator7,
            this.exitToolStripMenuItem});
			this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
			this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
			this.fileToolStripMenuItem.Text = "&File";
			// 
			// newToolStripMenuItem
			// 
			this.newToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.v_new_database;
			this.newToolStripMenuItem.Name = "newToolStripMenuItem";
			this.newToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.N)));
			this.newToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.newToolStripMenuItem.Text = "&New Database";
			this.newToolStripMenuItem.Click += new System.EventHandler(this.newToolStripMenuItem_Click);
			// 
			// openVistaDB3DatabaseToolStripMenuItem
			// 
			this.openVistaDB3DatabaseToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.v_open_database;
			this.openVistaDB3DatabaseToolStripMenuItem.Name = "openVistaDB3DatabaseToolStripMenuItem";
			this.openVistaDB3DatabaseToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O)));
			this.openVistaDB3DatabaseToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.openVistaDB3DatabaseToolStripMenuItem.Text = "&Open Database";
			this.openVistaDB3DatabaseToolStripMenuItem.Click += new System.EventHandler(this.openVistaDBDatabaseToolStripMenuItem_Click);
			// 
			// ReopenDBMenuItem
			// 
			this.ReopenDBMenuItem.Name = "ReopenDBMenuItem";
			this.ReopenDBMenuItem.Size = new System.Drawing.Size(249, 22);
			this.ReopenDBMenuItem.Text = "Reopen Database";
			// 
			// closeDBtoolStripMenuItem
			// 
			this.closeDBtoolStripMenuItem.Enabled = false;
			this.closeDBtoolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.v_close_database;
			this.closeDBtoolStripMenuItem.Name = "closeDBtoolStripMenuItem";
			this.closeDBtoolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.closeDBtoolStripMenuItem.Text = "Close Database";
			this.closeDBtoolStripMenuItem.Click += new System.EventHandler(this.closeDBtoolStripMenuItem_Click);
			// 
			// toolStripSeparator13
			// 
			this.toolStripSeparator13.Name = "toolStripSeparator13";
			this.toolStripSeparator13.Size = new System.Drawing.Size(246, 6);
			// 
			// newQueryToolStripMenuItem
			// 
			this.newQueryToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.v_new_sql;
			this.newQueryToolStripMenuItem.Name = "newQueryToolStripMenuItem";
			this.newQueryToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.newQueryToolStripMenuItem.Text = "New &Query";
			this.newQueryToolStripMenuItem.Click += new System.EventHandler(this.newQueryToolStripMenuItem_Click_1);
			// 
			// loadQueryToolStripMenuItem
			// 
			this.loadQueryToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.v_open_sql;
			this.loadQueryToolStripMenuItem.Name = "loadQueryToolStripMenuItem";
			this.loadQueryToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.loadQueryToolStripMenuItem.Text = "Open Query";
			this.loadQueryToolStripMenuItem.Click += new System.EventHandler(this.loadQueryToolStripMenuItem_Click);
			// 
			// saveQueryToolStripMenuItem
			// 
			this.saveQueryToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.v_save_sql;
			this.saveQueryToolStripMenuItem.Name = "saveQueryToolStripMenuItem";
			this.saveQueryToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.saveQueryToolStripMenuItem.Text = "Save Query";
			this.saveQueryToolStripMenuItem.Click += new System.EventHandler(this.saveQueryToolStripMenuItem_Click_1);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(246, 6);
			// 
			// xMLImportAndExportToolStripMenuItem
			// 
			this.xMLImportAndExportToolStripMenuItem.Enabled = false;
			this.xMLImportAndExportToolStripMenuItem.Name = "xMLImportAndExportToolStripMenuItem";
			this.xMLImportAndExportToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.xMLImportAndExportToolStripMenuItem.Text = "XML Import and Export";
			this.xMLImportAndExportToolStripMenuItem.Click += new System.EventHandler(this.xMLImportAndExportToolStripMenuItem_Click);
			// 
			// toolStripSeparator8
			// 
			this.toolStripSeparator8.Name = "toolStripSeparator8";
			this.toolStripSeparator8.Size = new System.Drawing.Size(246, 6);
			// 
			// openDatabaseConfigurationToolStripMenuItem
			// 
			this.openDatabaseConfigurationToolStripMenuItem.Enabled = false;
			this.openDatabaseConfigurationToolStripMenuItem.Name = "openDatabaseConfigurationToolStripMenuItem";
			this.openDatabaseConfigurationToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.openDatabaseConfigurationToolStripMenuItem.Text = "Open Database Configuration";
			this.openDatabaseConfigurationToolStripMenuItem.Click += new System.EventHandler(this.openDatabaseConfigurationToolStripMenuItem_Click);
			// 
			// saveConfigurationToolStripMenuItem
			// 
			this.saveConfigurationToolStripMenuItem.Enabled = false;
			this.saveConfigurationToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.config_save;
			this.saveConfigurationToolStripMenuItem.Name = "saveConfigurationToolStripMenuItem";
			this.saveConfigurationToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.saveConfigurationToolStripMenuItem.Text = "&Save Database Configuration";
			this.saveConfigurationToolStripMenuItem.Click += new System.EventHandler(this.saveConfigurationToolStripMenuItem_Click);
			// 
			// saveConfigurationAsToolStripMenuItem
			// 
			this.saveConfigurationAsToolStripMenuItem.Enabled = false;
			this.saveConfigurationAsToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.config_save;
			this.saveConfigurationAsToolStripMenuItem.Name = "saveConfigurationAsToolStripMenuItem";
			this.saveConfigurationAsToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.saveConfigurationAsToolStripMenuItem.Text = "S&ave Database Configuration as...";
			this.saveConfigurationAsToolStripMenuItem.Click += new System.EventHandler(this.saveConfigurationAsToolStripMenuItem_Click);
			// 
			// toolStripSeparator12
			// 
			this.toolStripSeparator12.Name = "toolStripSeparator12";
			this.toolStripSeparator12.Size = new System.Drawing.Size(246, 6);
			// 
			// printMainWindowToolStripMenuItem
			// 
			this.printMainWindowToolStripMenuItem.Name = "printMainWindowToolStripMenuItem";
			this.printMainWindowToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.P)));
			this.printMainWindowToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.printMainWindowToolStripMenuItem.Text = "Print Control Window";
			this.printMainWindowToolStripMenuItem.Click += new System.EventHandler(this.printMainWindowToolStripMenuItem_Click);
			// 
			// toolStripSeparator7
			// 
			this.toolStripSeparator7.Name = "toolStripSeparator7";
			this.toolStripSeparator7.Size = new System.Drawing.Size(246, 6);
			// 
			// exitToolStripMenuItem
			// 
			this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
			this.exitToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.F4 | System.Windows.Forms.Keys.Alt)));
			this.exitToolStripMenuItem.Size = new System.Drawing.Size(249, 22);
			this.exitToolStripMenuItem.Text = "E&xit";
			this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
			// 
			// dataBAseToolStripMenuItem
			// 
			this.dataBAseToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.encryptionSettingsToolStripMenuItem,
            this.databasePropertiesToolStripMenuItem,
            this.toolStripSeparator4});
			this.dataBAseToolStripMenuItem.Name = "dataBAseToolStripMenuItem";
			this.dataBAseToolStripMenuItem.Size = new System.Drawing.Size(67, 20);
			this.dataBAseToolStripMenuItem.Text = "&Database";
			// 
			// encryptionSettingsToolStripMenuItem
			// 
			this.encryptionSettingsToolStripMenuItem.Enabled = false;
			this.encryptionSettingsToolStripMenuItem.Name = "encryptionSettingsToolStripMenuItem";
			this.encryptionSettingsToolStripMenuItem.Size = new System.Drawing.Size(178, 22);
			this.encryptionSettingsToolStripMenuItem.Text = "Encryption Settings";
			this.encryptionSettingsToolStripMenuItem.Click += new System.EventHandler(this.encryptionSettingsToolStripMenuItem_Click);
			// 
			// databasePropertiesToolStripMenuItem
			// 
			this.databasePropertiesToolStripMenuItem.Enabled = false;
			this.databasePropertiesToolStripMenuItem.Name = "databasePropertiesToolStripMenuItem";
			this.databasePropertiesToolStripMenuItem.Size = new System.Drawing.Size(178, 22);
			this.databasePropertiesToolStripMenuItem.Text = "Database Properties";
			this.databasePropertiesToolStripMenuItem.Click += new System.EventHandler(this.databasePropertiesToolStripMenuItem_Click);
			// 
			// toolStripSeparator4
			// 
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			this.toolStripSeparator4.Size = new System.Drawing.Size(175, 6);
			// 
			// tableToolStripMenuItem
			// 
			this.tableToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.createToolStripMenuItem,
            this.toolStripSeparator18,
            this.copyStructToolStripMenuItem,
            this.toolStripMenuItemAlterTbl,
            this.DelAlltoolStripMenuItem,
            this.dropTableToolStripMenuItem,
            this.toolStripSeparator19,
            this.createNewIndexToolStripMenuItem,
            this.DelIndexToolStripMenuItem,
            this.toolStripSeparator20,
            this.CreateConstraintsToolStripMenuItem,
            this.deleteConstraintToolStripMenuItem,
            this.toolStripSeparator21,
            this.createFKMenuItem,
            this.deleteFKToolStripMenuItem,
            this.toolStripSeparator6,
            this.defineCLRTriggerToolStripMenuItem,
            this.dropCLRTriggerToolStripMenuItem});
			this.tableToolStripMenuItem.Name = "tableToolStripMenuItem";
			this.tableToolStripMenuItem.Size = new System.Drawing.Size(48, 20);
			this.tableToolStripMenuItem.Text = "&Table";
			// 
			// createToolStripMenuItem
			// 
			this.createToolStripMenuItem.Enabled = false;
			this.createToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.table_icon;
			this.createToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.createToolStripMenuItem.Name = "createToolStripMenuItem";
			this.createToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.T)));
			this.createToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.createToolStripMenuItem.Text = "Create New Table";
			this.createToolStripMenuItem.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// toolStripSeparator18
			// 
			this.toolStripSeparator18.Name = "toolStripSeparator18";
			this.toolStripSeparator18.Size = new System.Drawing.Size(205, 6);
			// 
			// copyStructToolStripMenuItem
			// 
			this.copyStructToolStripMenuItem.Enabled = false;
			this.copyStructToolStripMenuItem.Name = "copyStructToolStripMenuItem";
			this.copyStructToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.copyStructToolStripMenuItem.Text = "Copy Table Structure";
			this.copyStructToolStripMenuItem.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// toolStripMenuItemAlterTbl
			// 
			this.toolStripMenuItemAlterTbl.Enabled = false;
			this.toolStripMenuItemAlterTbl.Name = "toolStripMenuItemAlterTbl";
			this.toolStripMenuItemAlterTbl.Size = new System.Drawing.Size(208, 22);
			this.toolStripMenuItemAlterTbl.Text = "Alter Table";
			this.toolStripMenuItemAlterTbl.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// DelAlltoolStripMenuItem
			// 
			this.DelAlltoolStripMenuItem.Enabled = false;
			this.DelAlltoolStripMenuItem.Name = "DelAlltoolStripMenuItem";
			this.DelAlltoolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.DelAlltoolStripMenuItem.Text = "Delete All Records";
			this.DelAlltoolStripMenuItem.Click += new System.EventHandler(this.DelAlltoolStripMenuItem_Click);
			// 
			// dropTableToolStripMenuItem
			// 
			this.dropTableToolStripMenuItem.Enabled = false;
			this.dropTableToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("dropTableToolStripMenuItem.Image")));
			this.dropTableToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.dropTableToolStripMenuItem.Name = "dropTableToolStripMenuItem";
			this.dropTableToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.dropTableToolStripMenuItem.Text = "Drop Table";
			this.dropTableToolStripMenuItem.Click += new System.EventHandler(this.dropTableToolStripMenuItem_Click);
			// 
			// toolStripSeparator19
			// 
			this.toolStripSeparator19.Name = "toolStripSeparator19";
			this.toolStripSeparator19.Size = new System.Drawing.Size(205, 6);
			// 
			// createNewIndexToolStripMenuItem
			// 
			this.createNewIndexToolStripMenuItem.Enabled = false;
			this.createNewIndexToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.index_icon;
			this.createNewIndexToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.createNewIndexToolStripMenuItem.Name = "createNewIndexToolStripMenuItem";
			this.createNewIndexToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.createNewIndexToolStripMenuItem.Text = "Create Index";
			this.createNewIndexToolStripMenuItem.Click += new System.EventHandler(this.createNewIndexToolStripMenuItem_Click);

			this.DelIndexToolStripMenuItem.Enabled = false;
			this.DelIndexToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("DelIndexToolStripMenuItem.Image")));
			this.DelIndexToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.DelIndexToolStripMenuItem.Name = "DelIndexToolStripMenuItem";
			this.DelIndexToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.DelIndexToolStripMenuItem.Text = "Drop Index";
			this.DelIndexToolStripMenuItem.Click += new System.EventHandler(this.DelIndexToolStripMenuItem_Click);
			// 
			// toolStripSeparator20
			// 
			this.toolStripSeparator20.Name = "toolStripSeparator20";
			this.toolStripSeparator20.Size = new System.Drawing.Size(205, 6);
			// 
			// CreateConstraintsToolStripMenuItem
			// 
			this.CreateConstraintsToolStripMenuItem.Enabled = false;
			this.CreateConstraintsToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.constraint;
			this.CreateConstraintsToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.CreateConstraintsToolStripMenuItem.Name = "CreateConstraintsToolStripMenuItem";
			this.CreateConstraintsToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.CreateConstraintsToolStripMenuItem.Text = "Create Constraint";
			this.CreateConstraintsToolStripMenuItem.Click += new System.EventHandler(this.CreateConstraintsToolStripMenuItem_Click);
			// 
			// deleteConstraintToolStripMenuItem
			// 
			this.deleteConstraintToolStripMenuItem.Enabled = false;
			this.deleteConstraintToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("deleteConstraintToolStripMenuItem.Image")));
			this.deleteConstraintToolStripMenuItem.Name = "deleteConstraintToolStripMenuItem";
			this.deleteConstraintToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.deleteConstraintToolStripMenuItem.Text = "Drop Constraint";
			this.deleteConstraintToolStripMenuItem.Click += new System.EventHandler(this.deleteConstraintToolStripMenuItem_Click);
			// 
			// toolStripSeparator21
			// 
			this.toolStripSeparator21.Name = "toolStripSeparator21";
			this.toolStripSeparator21.Size = new System.Drawing.Size(205, 6);
			// 
			// createFKMenuItem
			// 
			this.createFKMenuItem.Enabled = false;
			this.createFKMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("createFKMenuItem.Image")));
			this.createFKMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.createFKMenuItem.Name = "createFKMenuItem";
			this.createFKMenuItem.Size = new System.Drawing.Size(208, 22);
			this.createFKMenuItem.Text = "Create Foreign Key";
			this.createFKMenuItem.Click += new System.EventHandler(this.CreateFKMenuItem_Click);
			// 
			// deleteFKToolStripMenuItem
			// 
			this.deleteFKToolStripMenuItem.Enabled = false;
			this.deleteFKToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("deleteFKToolStripMenuItem.Image")));
			this.deleteFKToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.deleteFKToolStripMenuItem.Name = "deleteFKToolStripMenuItem";
			this.deleteFKToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.deleteFKToolStripMenuItem.Text = "DeleteForeign Key";
			this.deleteFKToolStripMenuItem.Click += new System.EventHandler(this.deleteFKToolStripMenuItem_Click);
			// 
			// toolStripSeparator6
			// 
			this.toolStripSeparator6.Name = "toolStripSeparator6";
			this.toolStripSeparator6.Size = new System.Drawing.Size(205, 6);
			// 
			// defineCLRTriggerToolStripMenuItem
			// 
			this.defineCLRTriggerToolStripMenuItem.Enabled = false;
			this.defineCLRTriggerToolStripMenuItem.Name = "defineCLRTriggerToolStripMenuItem";
			this.defineCLRTriggerToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.defineCLRTriggerToolStripMenuItem.Text = "Define CLR Trigger";
			this.defineCLRTriggerToolStripMenuItem.Click += new System.EventHandler(this.CreateTriggerForm);
			// 
			// dropCLRTriggerToolStripMenuItem
			// 
			this.dropCLRTriggerToolStripMenuItem.Enabled = false;
			this.dropCLRTriggerToolStripMenuItem.Name = "dropCLRTriggerToolStripMenuItem";
			this.dropCLRTriggerToolStripMenuItem.Size = new System.Drawing.Size(208, 22);
			this.dropCLRTriggerToolStripMenuItem.Text = "Drop CLR Trigger";
			this.dropCLRTriggerToolStripMenuItem.Click += new System.EventHandler(this.cmDropTrigger_Click);
			// 
			// viewToolStripMenuItem
			// 
			this.viewToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.createNewVIewToolStripMenuItem,
            this.toolStripMenuItem1,
            this.deleteNewViewToolStripMenuItem,
            this.toolStripMenuItem2,
            this.alterViewToolStripMenuItem});
			this.viewToolStripMenuItem.Name = "viewToolStripMenuItem";
			this.viewToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
			this.viewToolStripMenuItem.Text = "&View";
			// 
			// createNewVIewToolStripMenuItem
			// 
			this.createNewVIewToolStripMenuItem.Enabled = false;
			this.createNewVIewToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.view_bmp;
			this.createNewVIewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.createNewVIewToolStripMenuItem.Name = "createNewVIewToolStripMenuItem";
			this.createNewVIewToolStripMenuItem.Size = new System.Drawing.Size(163, 22);
			this.createNewVIewToolStripMenuItem.Text = "Create New View";
			this.createNewVIewToolStripMenuItem.Click += new System.EventHandler(this.CreateViewForm);
			// 
			// toolStripMenuItem1
			// 
			this.toolStripMenuItem1.Name = "toolStripMenuItem1";
			this.toolStripMenuItem1.Size = new System.Drawing.Size(160, 6);
			// 
			// deleteNewViewToolStripMenuItem
			// 
			this.deleteNewViewToolStripMenuItem.Enabled = false;
			this.deleteNewViewToolStripMenuItem.Image = global::DBASampleTool.Properties.Resources.drop_view_bmp;
			this.deleteNewViewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.deleteNewViewToolStripMenuItem.Name = "deleteNewViewToolStripMenuItem";
			this.deleteNewViewToolStripMenuItem.Size = new System.Drawing.Size(163, 22);
			this.deleteNewViewToolStripMenuItem.Text = "Drop View";
			this.deleteNewViewToolStripMenuItem.Click += new System.EventHandler(this.DropView);
			// 
			// toolStripMenuItem2
			// 
			this.toolStripMenuItem2.Name = "toolStripMenuItem2";
			this.toolStripMenuItem2.Size = new System.Drawing.Size(160, 6);
			// 
			// alterViewToolStripMenuItem
			// 
			this.alterViewToolStripMenuItem.Enabled = false;
			this.alterViewToolStripMenuItem.Name = "alterViewToolStripMenuItem";
			this.alterViewToolStripMenuItem.Size = new System.Drawing.Size(163, 22);
			this.alterViewToolStripMenuItem.Text = "Alter View";
			this.alterViewToolStripMenuItem.Click += new System.EventHandler(this.CreateViewForm);
			// 
			// cLRProceduresToolStripMenuItem
			// 
			this.cLRProceduresToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.createNewAssemblyToolStripMenuItem,
            this.dropAssemblyToolStripMenuItem,
            this.toolStripSeparator29,
            this.registerNewProcedureToolStripMenuItem,
            this.dropProcedureToolStripMenuItem});
			this.cLRProceduresToolStripMenuItem.Name = "cLRProceduresToolStripMenuItem";
			this.cLRProceduresToolStripMenuItem.Size = new System.Drawing.Size(72, 20);
			this.cLRProceduresToolStripMenuItem.Text = "&CLR Procs";
			// 
			// createNewAssemblyToolStripMenuItem
			// 
			this.createNewAssemblyToolStripMenuItem.Enabled = false;
			this.createNewAssemblyToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("createNewAssemblyToolStripMenuItem.Image")));
			this.createNewAssemblyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.createNewAssemblyToolStripMenuItem.Name = "createNewAssemblyToolStripMenuItem";
			this.createNewAssemblyToolStripMenuItem.Size = new System.Drawing.Size(179, 22);
			this.createNewAssemblyToolStripMenuItem.Text = "Add Assembly";
			this.createNewAssemblyToolStripMenuItem.Click += new System.EventHandler(this.CreateAssemblyForm);
			// 
			// dropAssemblyToolStripMenuItem
			// 
			this.dropAssemblyToolStripMenuItem.Enabled = false;
			this.dropAssemblyToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("dropAssemblyToolStripMenuItem.Image")));
			this.dropAssemblyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.dropAssemblyToolStripMenuItem.Name = "dropAssemblyToolStripMenuItem";
			this.dropAssemblyToolStripMenuItem.Size = new System.Drawing.Size(179, 22);
			this.dropAssemblyToolStripMenuItem.Text = "Drop Assembly";
			this.dropAssemblyToolStripMenuItem.Click += new System.EventHandler(this.DropAssembly);
			// 
			// toolStripSeparator29
			// 
			this.toolStripSeparator29.Name = "toolStripSeparator29";
			this.toolStripSeparator29.Size = new System.Drawing.Size(176, 6);
			// 
			// registerNewProcedureToolStripMenuItem
			// 
			this.registerNewProcedureToolStripMenuItem.Enabled = false;
			this.registerNewProcedureToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("registerNewProcedureToolStripMenuItem.Image")));
			this.registerNewProcedureToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.registerNewProcedureToolStripMenuItem.Name = "registerNewProcedureToolStripMenuItem";
			this.registerNewProcedureToolStripMenuItem.Size = new System.Drawing.Size(179, 22);
			this.registerNewProcedureToolStripMenuItem.Text = "Register CLR Proc";
			this.registerNewProcedureToolStripMenuItem.Visible = false;
			this.registerNewProcedureToolStripMenuItem.Click += new System.EventHandler(this.CreateCLRProcForm);
			// 
			// dropProcedureToolStripMenuItem
			// 
			this.dropProcedureToolStripMenuItem.Enabled = false;
			this.dropProcedureToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("dropProcedureToolStripMenuItem.Image")));
			this.dropProcedureToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.White;
			this.dropProcedureToolStripMenuItem.Name = "dropProcedureToolStripMenuItem";
			this.dropProcedureToolStripMenuItem.Size = new System.Drawing.Size(179, 22);
			this.dropProcedureToolStripMenuItem.Text = "Unregister CLR Proc";
			this.dropProcedureToolStripMenuItem.Click += new System.EventHandler(this.DropCLRProc);
			// 
			// toolsToolStripMenuItem
			// 
			this.toolsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.optionsToolStripMenuItem});
			this.toolsToolStripMenuItem.Name = "toolsToolStripMenuItem";
			this.toolsToolStripMenuItem.Size = new System.Drawing.Size(48, 20);
			this.toolsToolStripMenuItem.Text = "&Tools";
			// 
			// optionsToolStripMenuItem
			// 
			this.optionsToolStripMenuItem.Name = "optionsToolStripMenuItem";
			this.optionsToolStripMenuItem.Size = new System.Drawing.Size(116, 22);
			this.optionsToolStripMenuItem.Text = "Options";
			this.optionsToolStripMenuItem.Click += new System.EventHandler(this.optionsToolStripMenuItem_Click);
			// 
			// WndtoolStripMenuItem
			// 
			this.WndtoolStripMenuItem.Name = "WndtoolStripMenuItem";
			this.WndtoolStripMenuItem.Size = new System.Drawing.Size(63, 20);
			this.WndtoolStripMenuItem.Text = "&Window";

			//
			// helpToolStripMenuItem
			// 
			this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aboutToolStripMenuItem});
			this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
			this.helpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
			this.helpToolStripMenuItem.Text = "&Help";
			// 
			// aboutToolStripMenuItem
			// 
			this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
			this.aboutToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
			this.aboutToolStripMenuItem.Text = "About";
			this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
			// 
			// toolStripSeparator17
			// 
			this.toolStripSeparator17.Name = "toolStripSeparator17";
			this.toolStripSeparator17.Size = new System.Drawing.Size(180, 6);
			// 
			// toolStripMain
			// 
			this.toolStripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStripMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator15,
            this.toolStripButtonNewDatabase,
            this.toolStripSplitButtonOpen,
            this.toolStripClose,
            this.toolStripSeparator14,
            this.toolStripButtonNewQuery,
            this.toolStripButtonOpenQuery,
            this.toolStripButtonSaveSQL,
            this.toolStripSeparator2,
            this.toolStripDropDownButtonAccessMode,
            this.toolStripSeparator22,
            this.toolStripCreateTable,
            this.toolStripDropTableButton,
            this.toolStripSeparator23,
            this.toolStripButtonNewView,
            this.toolStripButtonDropView,
            this.toolStripSeparator27,
            this.toolStripMngIndexButton,
            this.toolStripDelIndex,
            this.toolStripSeparator24,
            this.toolStripMngConstraintsButton,
            this.toolStripDelConstraint,
            this.toolStripSeparator25,
            this.toolStripMngFKButton,
            this.toolStripDelFK,
            this.toolStripSeparator26,
            this.toolStripButtonCreateAss,
            this.toolStripButtonDropAss,
            this.toolStripButtonCreateCLR,
            this.toolStripButtonDropCLR,
            this.toolStripSeparator1,
            this.toolStripButtonStart,
            this.toolStripButtonCommit,
            this.toolStripButtonRollBack,
            this.toolStripLabelTransLevelCaption,
            this.toolStripLabelTransLevel});
			this.toolStripMain.Location = new System.Drawing.Point(0, 24);
			this.toolStripMain.Name = "toolStripMain";
			this.toolStripMain.Size = new System.Drawing.Size(792, 25);
			this.toolStripMain.TabIndex = 2;
			this.toolStripMain.Text = "Drop Index";
			// 
			// toolStripSeparator15
			// 
			this.toolStripSeparator15.Name = "toolStripSeparator15";
			this.toolStripSeparator15.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripButtonNewDatabase
			// 
			this.toolStripButtonNewDatabase.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonNewDatabase.Image = global::DBASampleTool.Properties.Resources.v_new_database;
			this.toolStripButtonNewDatabase.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonNewDatabase.Name = "toolStripButtonNewDatabase";
			this.toolStripButtonNewDatabase.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonNewDatabase.Text = "toolStripButton1";
			this.toolStripButtonNewDatabase.ToolTipText = "New Database";
			this.toolStripButtonNewDatabase.Click += new System.EventHandler(this.toolStripButtonNewDatabase_Click);
			// 
			// toolStripSplitButtonOpen
			// 
			this.toolStripSplitButtonOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripSplitButtonOpen.Image = global::DBASampleTool.Properties.Resources.v_open_database;
			this.toolStripSplitButtonOpen.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripSplitButtonOpen.Name = "toolStripSplitButtonOpen";
			this.toolStripSplitButtonOpen.Size = new System.Drawing.Size(32, 22);
			this.toolStripSplitButtonOpen.Text = "Open Database";
			this.toolStripSplitButtonOpen.ButtonClick += new System.EventHandler(this.toolStripSplitButtonOpen_ButtonClick);
			// 
			// toolStripClose
			// 
			this.toolStripClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripClose.Enabled = false;
			this.toolStripClose.Image = global::DBASampleTool.Properties.Resources.v_close_database;
			this.toolStripClose.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripClose.Name = "toolStripClose";
			this.toolStripClose.Size = new System.Drawing.Size(23, 22);
			this.toolStripClose.Text = "toolStripButton3";
			this.toolStripClose.ToolTipText = "Close Database";
			this.toolStripClose.Click += new System.EventHandler(this.toolStripClose_Click);
			// 
			// toolStripSeparator14
			// 
			this.toolStripSeparator14.Name = "toolStripSeparator14";
			this.toolStripSeparator14.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripButtonNewQuery
			// 
			this.toolStripButtonNewQuery.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonNewQuery.Image = global::DBASampleTool.Properties.Resources.v_new_sql;
			this.toolStripButtonNewQuery.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonNewQuery.Name = "toolStripButtonNewQuery";
			this.toolStripButtonNewQuery.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonNewQuery.Text = "New Query";
			this.toolStripButtonNewQuery.Click += new System.EventHandler(this.toolStripButtonNewQuery_Click);
			// 
			// toolStripButtonOpenQuery
			// 
			this.toolStripButtonOpenQuery.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonOpenQuery.Image = global::DBASampleTool.Properties.Resources.v_open_sql;
			this.toolStripButtonOpenQuery.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripButtonOpenQuery.Name = "toolStripButtonOpenQuery";
			this.toolStripButtonOpenQuery.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonOpenQuery.Text = "Open Query";
			this.toolStripButtonOpenQuery.Click += new System.EventHandler(this.toolStripButtonOpenQuery_Click);
			// 
			// toolStripButtonSaveSQL
			// 
			this.toolStripButtonSaveSQL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonSaveSQL.Image = global::DBASampleTool.Properties.Resources.v_save_sql;
			this.toolStripButtonSaveSQL.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonSaveSQL.Name = "toolStripButtonSaveSQL";
			this.toolStripButtonSaveSQL.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonSaveSQL.Text = "Save Query";
			this.toolStripButtonSaveSQL.Click += new System.EventHandler(this.toolStripButtonSaveSQL_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripDropDownButtonAccessMode
			// 
			this.toolStripDropDownButtonAccessMode.AutoSize = false;
			this.toolStripDropDownButtonAccessMode.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripDropDownButtonAccessMode.Name = "toolStripDropDownButtonAccessMode";
			this.toolStripDropDownButtonAccessMode.Size = new System.Drawing.Size(195, 22);
			this.toolStripDropDownButtonAccessMode.Text = "Access Mode";
			this.toolStripDropDownButtonAccessMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// toolStripSeparator22
			// 
			this.toolStripSeparator22.Name = "toolStripSeparator22";
			this.toolStripSeparator22.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripCreateTable
			// 
			this.toolStripCreateTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripCreateTable.Enabled = false;
			this.toolStripCreateTable.Image = global::DBASampleTool.Properties.Resources.table_icon;
			this.toolStripCreateTable.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripCreateTable.Name = "toolStripCreateTable";
			this.toolStripCreateTable.Size = new System.Drawing.Size(23, 22);
			this.toolStripCreateTable.Text = "Create New Table";
			this.toolStripCreateTable.Click += new System.EventHandler(this.CreateTableForm);
			// 
			// toolStripDropTableButton
			// 
			this.toolStripDropTableButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripDropTableButton.Enabled = false;
			this.toolStripDropTableButton.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDropTableButton.Image")));
			this.toolStripDropTableButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripDropTableButton.Name = "toolStripDropTableButton";
			this.toolStripDropTableButton.Size = new System.Drawing.Size(23, 22);
			this.toolStripDropTableButton.Text = "Drop Table";
			this.toolStripDropTableButton.Click += new System.EventHandler(this.toolStripDropTableButton_Click);
			// 
			// toolStripSeparator23
			// 
			this.toolStripSeparator23.Name = "toolStripSeparator23";
			this.toolStripSeparator23.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripButtonNewView
			// 
			this.toolStripButtonNewView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonNewView.Enabled = false;
			this.toolStripButtonNewView.Image = global::DBASampleTool.Properties.Resources.view_bmp;
			this.toolStripButtonNewView.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripButtonNewView.Name = "toolStripButtonNewView";
			this.toolStripButtonNewView.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonNewView.Text = "Create New View";
			this.toolStripButtonNewView.Click += new System.EventHandler(this.CreateViewForm);
			// 
			// toolStripButtonDropView
			// 
			this.toolStripButtonDropView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonDropView.Enabled = false;
			this.toolStripButtonDropView.Image = global::DBASampleTool.Properties.Resources.drop_view_bmp;
			this.toolStripButtonDropView.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripButtonDropView.Name = "toolStripButtonDropView";
			this.toolStripButtonDropView.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonDropView.Text = "Drop View";
			this.toolStripButtonDropView.Click += new System.EventHandler(this.DropView);
			// 
			// toolStripSeparator27
			// 
			this.toolStripSeparator27.Name = "toolStripSeparator27";
			this.toolStripSeparator27.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripMngIndexButton
			// 
			this.toolStripMngIndexButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripMngIndexButton.Enabled = false;
			this.toolStripMngIndexButton.Image = ((System.Drawing.Image)(resources.GetObject("toolStripMngIndexButton.Image")));
			this.toolStripMngIndexButton.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripMngIndexButton.Name = "toolStripMngIndexButton";
			this.toolStripMngIndexButton.Size = new System.Drawing.Size(23, 22);
			this.toolStripMngIndexButton.Text = "Create Index";
			this.toolStripMngIndexButton.Click += new System.EventHandler(this.toolStripMngIndexButton_Click);
			// 
			// toolStripDelIndex
			// 
			this.toolStripDelIndex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripDelIndex.Enabled = false;
			this.toolStripDelIndex.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDelIndex.Image")));
			this.toolStripDelIndex.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripDelIndex.Name = "toolStripDelIndex";
			this.toolStripDelIndex.Size = new System.Drawing.Size(23, 22);
			this.toolStripDelIndex.Text = "Drop Index";
			this.toolStripDelIndex.Click += new System.EventHandler(this.toolStripDelIndex_Click);
			// 
			// toolStripSeparator24
			// 
			this.toolStripSeparator24.Name = "toolStripSeparator24";
			this.toolStripSeparator24.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripMngConstraintsButton
			// 
			this.toolStripMngConstraintsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripMngConstraintsButton.Enabled = false;
			this.toolStripMngConstraintsButton.Image = ((System.Drawing.Image)(resources.GetObject("toolStripMngConstraintsButton.Image")));
			this.toolStripMngConstraintsButton.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripMngConstraintsButton.Name = "toolStripMngConstraintsButton";
			this.toolStripMngConstraintsButton.Size = new System.Drawing.Size(23, 22);
			this.toolStripMngConstraintsButton.Text = "Create Constraint";
			this.toolStripMngConstraintsButton.Click += new System.EventHandler(this.toolStripMngConstraintsButton_Click);
			// 
			// toolStripDelConstraint
			// 
			this.toolStripDelConstraint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripDelConstraint.Enabled = false;
			this.toolStripDelConstraint.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDelConstraint.Image")));
			this.toolStripDelConstraint.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripDelConstraint.Name = "toolStripDelConstraint";
			this.toolStripDelConstraint.Size = new System.Drawing.Size(23, 22);
			this.toolStripDelConstraint.Text = "Drop Constraint";
			this.toolStripDelConstraint.Click += new System.EventHandler(this.toolStripDelConstraint_Click);
			// 
			// toolStripSeparator25
			// 
			this.toolStripSeparator25.Name = "toolStripSeparator25";
			this.toolStripSeparator25.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripMngFKButton
			// 
			this.toolStripMngFKButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripMngFKButton.Enabled = false;
			this.toolStripMngFKButton.Image = ((System.Drawing.Image)(resources.GetObject("toolStripMngFKButton.Image")));
			this.toolStripMngFKButton.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripMngFKButton.Name = "toolStripMngFKButton";
			this.toolStripMngFKButton.Size = new System.Drawing.Size(23, 22);
			this.toolStripMngFKButton.Text = "Create Foreign Key";
			this.toolStripMngFKButton.Click += new System.EventHandler(this.toolStripMngFKButton_Click);
			// 
			// toolStripDelFK
			// 
			this.toolStripDelFK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripDelFK.Enabled = false;
			this.toolStripDelFK.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDelFK.Image")));
			this.toolStripDelFK.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripDelFK.Name = "toolStripDelFK";
			this.toolStripDelFK.Size = new System.Drawing.Size(23, 22);
			this.toolStripDelFK.Text = "Drop Foreign Key";
			this.toolStripDelFK.Click += new System.EventHandler(this.toolStripDelFK_Click);
			// 
			// toolStripSeparator26
			// 
			this.toolStripSeparator26.Name = "toolStripSeparator26";
			this.toolStripSeparator26.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripButtonCreateAss
			// 
			this.toolStripButtonCreateAss.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonCreateAss.Enabled = false;
			this.toolStripButtonCreateAss.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonCreateAss.Image")));
			this.toolStripButtonCreateAss.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripButtonCreateAss.Name = "toolStripButtonCreateAss";
			this.toolStripButtonCreateAss.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonCreateAss.Text = "Add Assembly";
			this.toolStripButtonCreateAss.Click += new System.EventHandler(this.CreateAssemblyForm);
			// 
			// toolStripButtonDropAss
			// 
			this.toolStripButtonDropAss.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonDropAss.Enabled = false;
			this.toolStripButtonDropAss.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonDropAss.Image")));
			this.toolStripButtonDropAss.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripButtonDropAss.Name = "toolStripButtonDropAss";
			this.toolStripButtonDropAss.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonDropAss.Text = "Drop Assembly";
			this.toolStripButtonDropAss.Click += new System.EventHandler(this.DropAssembly);
			// 
			// toolStripButtonCreateCLR
			// 
			this.toolStripButtonCreateCLR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonCreateCLR.Enabled = false;
			this.toolStripButtonCreateCLR.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonCreateCLR.Image")));
			this.toolStripButtonCreateCLR.ImageTransparentColor = System.Drawing.Color.White;
			this.toolStripButtonCreateCLR.Name = "toolStripButtonCreateCLR";
			this.toolStripButtonCreateCLR.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonCreateCLR.Text = "Register CLR Proc";
			this.toolStripButtonCreateCLR.Visible = false;
			this.toolStripButtonCreateCLR.Click += new System.EventHandler(this.CreateCLRProcForm);
			// 
			// toolStripButtonDropCLR
			// 
			this.toolStripButtonDropCLR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonDropCLR.Enabled = false;
			this.toolStripButtonDropCLR.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonDropCLR.Image")));
			this.toolStripButtonDropCLR.ImageTransparentColor = System.Drawing.Color.Transparent;
			this.toolStripButtonDropCLR.Name = "toolStripButtonDropCLR";
			this.toolStripButtonDropCLR.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonDropCLR.Text = "Unregister CLR Proc";
			this.toolStripButtonDropCLR.Click += new System.EventHandler(this.DropCLRProc);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripButtonStart
			// 
			this.toolStripButtonStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonStart.Enabled = false;
			this.toolStripButtonStart.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonStart.Image")));
			this.toolStripButtonStart.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonStart.Name = "toolStripButtonStart";
			this.toolStripButtonStart.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonStart.Text = "Start Transaction";
			this.toolStripButtonStart.Click += new System.EventHandler(this.toolStripButtonStart_Click);
			// 
			// toolStripButtonCommit
			// 
			this.toolStripButtonCommit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonCommit.Enabled = false;
			this.toolStripButtonCommit.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonCommit.Image")));
			this.toolStripButtonCommit.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonCommit.Name = "toolStripButtonCommit";
			this.toolStripButtonCommit.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonCommit.Text = "Commit Transaction";
			this.toolStripButtonCommit.Click += new System.EventHandler(this.toolStripButtonCommit_Click);
			// 
			// toolStripButtonRollBack
			// 
			this.toolStripButtonRollBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButtonRollBack.Enabled = false;
			this.toolStripButtonRollBack.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonRollBack.Image")));
			this.toolStripButtonRollBack.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButtonRollBack.Name = "toolStripButtonRollBack";
			this.toolStripButtonRollBack.Size = new System.Drawing.Size(23, 22);
			this.toolStripButtonRollBack.Text = "Rollback Transaction";
			this.toolStripButtonRollBack.Click += new System.EventHandler(this.toolStripButtonRollBack_Click);
			// 
			// toolStripLabelTransLevelCaption
			// 
			this.toolStripLabelTransLevelCaption.Name = "toolStripLabelTransLevelCaption";
			this.toolStripLabelTransLevelCaption.Size = new System.Drawing.Size(102, 15);
			this.toolStripLabelTransLevelCaption.Text = "Transaction Level:";
			this.toolStripLabelTransLevelCaption.Visible = false;
			// 
			// toolStripLabelTransLevel
			// 
			this.toolStripLabelTransLevel.Name = "toolStripLabelTransLevel";
			this.toolStripLabelTransLevel.Size = new System.Drawing.Size(13, 22);
			this.toolStripLabelTransLevel.Text = "0";
			this.toolStripLabelTransLevel.Visible = false;
			// 
			// contextMenuColProp
			// 
			this.contextMenuColProp.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.setIdentityToolStripMenuItem,
            this.setDefaultValueToolStripMenuItem,
            this.dropIdentityToolStripMenuItem,
            this.dropDefaultValueToolStripMenuItem});
			this.contextMenuColProp.Name = "contextMenuColProp";
			this.contextMenuColProp.Size = new System.Drawing.Size(174, 92);
			// 
			// setIdentityToolStripMenuItem
			// 
			this.setIdentityToolStripMenuItem.Name = "setIdentityToolStripMenuItem";
			this.setIdentityToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
			this.setIdentityToolStripMenuItem.Text = "Set Identity";
			this.setIdentityToolStripMenuItem.Click += new System.EventHandler(this.setIdentityToolStripMenuItem_Click);
			// 
			// setDefaultValueToolStripMenuItem
			// 
			this.setDefaultValueToolStripMenuItem.Name = "setDefaultValueToolStripMenuItem";
			this.setDefaultValueToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
			this.setDefaultValueToolStripMenuItem.Text = "Set Default Value";
			this.setDefaultValueToolStripMenuItem.Click += new System.EventHandler(this.setDefaultValueToolStripMenuItem_Click);
			// 
			// dropIdentityToolStripMenuItem
			// 
			this.dropIdentityToolStripMenuItem.Name = "dropIdentityToolStripMenuItem";
			this.dropIdentityToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
			this.dropIdentityToolStripMenuItem.Text = "Drop Identity";
			this.dropIdentityToolStripMenuItem.Click += new System.EventHandler(this.dropIdentityToolStripMenuItem_Click);
			// 
			// dropDefaultValueToolStripMenuItem
			// 
			this.dropDefaultValueToolStripMenuItem.Name = "dropDefaultValueToolStripMenuItem";
			this.dropDefaultValueToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
			this.dropDefaultValueToolStripMenuItem.Text = "Drop Default Value";
			this.dropDefaultValueToolStripMenuItem.Click += new System.EventHandler(this.dropDefaultValueToolStripMenuItem_Click);

			// 
			// MainForm
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.ClientSize = new System.Drawing.Size(792, 566);
			this.Controls.Add(toolStripMain);
			this.Controls.Add(this.mainSplitContainer);
			this.Controls.Add(this.menuStrip1);
			this.Name = "MainForm";
			this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.ShowIcon = false;
			this.StartPosition = FormStartPosition.Manual;
			this.Move += new System.EventHandler(this.MainForm_Move);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
			this.Resize += new System.EventHandler(this.MainForm_Resize);
			this.mainSplitContainer.Panel1.ResumeLayout(false);
			this.mainSplitContainer.Panel2.ResumeLayout(false);
			this.mainSplitContainer.ResumeLayout(false);
			this.contextMenuStripMain.ResumeLayout(false);
			this.menuStrip1.ResumeLayout(false);
			this.menuStrip1.PerformLayout();
			this.toolStripMain.ResumeLayout(false);
			this.toolStripMain.PerformLayout();
			this.contextMenuColProp.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
