#define DEBUG

using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Globalization;
using System.Drawing.Imaging;
using System.IO;

using VistaDB;
using VistaDB.Diagnostic;
using VistaDB.DDA;

namespace DBASampleTool
{       
    /// <summary>
    /// The MainForm class is the main form of the DBSampleTool.
    /// It processes all the database tasks.
    /// </summary>
    public partial class MainForm : Form
	{

		#region Constants, Statics area
		
		// Settings keys for register
		private const string accessModeKey			= "AccessMode";
		/// <summary>
		/// These strings are the names under which settings are stored and read back, so renaming
		/// one loses the value saved under the old name.
		/// </summary>
		private const string nullTextKey			= "NullText";
		private const string nullTextFontFamilyKey	= "NullTextFontFamily";
		private const string nullTextFontSizeKey	= "NullTextFontSize";
		private const string nullTextColorKey		= "NullTextColor";
		private const string winLeftPosKey			= "WindowLeft";
		private const string winTopPosKey			= "WindowsTop";
		private const string winHeightKey			= "WindowsHeight";		
		private const string cacheSizeKey			= "CacheSize";		
		private const string autoOpenDatabaseKey	= "AutoOpenDatabaseViaSql";
		private const string winWidthKey			= "WindowWidth";
		private const string winMaximizedKey		= "IsWindowMaximized";
		private const string autoSaveConfigKey		= "AutoSaveDatabaseAfterClose";
		private const string autoOpenConfigKey		= "OpenDatabaseWithConfiguration";	
		private const string maxPathsCountKey		= "MaxPathsCount";
		private const string lastPathsKey			= "LastPaths";

        private const string WindowTitle            = "VistaDB Table Editor";

		/// <summary>
		/// Tags of the nodes in the main TreeView
		/// Every node can has one of this tags
		/// </summary>
		internal const string KeyDb					= "keyDb";
		/// <summary>
		/// Each tree node carries one of these tags, and handlers branch on the tag text, so every
		/// value must stay unique.
		/// </summary>
		internal const string KeySQL				= "keySql";
		internal const string KeyTbls				= "keyTbls";
		internal const string KeyTbl				= "keyTbl";
		internal const string KeyData				= "keyData";

		internal const string KeyColumns			= "keyCols";
		internal const string KeyColumn				= "keyCol";

		internal const string KeyIdxs				= "keyIdxs";
		internal const string KeyIdx				= "keyIdx";

		internal const string KeyConstrs			= "keyConstrs";
		internal const string KeyConstr				= "keyConstr";

		internal const string KeyFKeys				= "keyFKeys";
		internal const string KeyRel				= "keyRel";

		internal const string KeyViews				= "keyViews";
		internal const string KeyView				= "keyView";
		internal const string KeyViewData			= "keyViewData";

		internal const string KeyViewColumns		= "keyViewCols";
		internal const string KeyViewCol			= "keyViewCol";

		internal const string KeyRels				= "keyRels";

		internal const string KeyAssms				= "keyAssms";
		internal const string KeyAss				= "keyAsm";

		internal const string KeyProcs				= "keyProcs";
		internal const string KeyProc				= "keyProc";

		internal const string KeyTriggers			= "keyTriggers";
		internal const string KeyTrigger			= "keyTrigger";

        internal const string KeyStoredProcs        = "keyStoredProcs";
        internal const string KeyStoredProc         = "keyStoredProc";
        internal const string KeyProcParameters     = "keyProcParameters";
        internal const string KeyParameter          = "keyStoredProcParam";

        internal const string KeyProgrammability    = "keyProgrammability";

        internal const string KeyUdfs               = "keyUdfs";
        internal const string KeyUdf                = "keyUdf";

		/// <summary>
		/// Window location and size before a resize. The constructor sets them only after the saved
		/// settings are loaded, so they start from the restored position.
		/// </summary>
		private Point	pointBeforeResize = new Point();
		private Size	sizeBeforeResize = new Size();
        #endregion

		/// <summary>
		/// Database variables
		/// </summary>
		string fileName = null;
		private string password = null;
		private bool isolatedStorage = false;

		/// <summary>
		///  Various database objects
		/// </summary>
		/// 
		private IVistaDBDDA connection = engine.OpenDDA();
		internal IVistaDBDatabase database = null;
		private IVistaDBTableSchema currentTableSchema = null;

		private DataGridView dataGridView = null;

		/// <summary>
		/// This collection contains references to the all child forms
		/// </summary>
		private Hashtable childForms = new Hashtable();

		/// <summary>
		/// Contains all menu items of the context menu panel
		/// and maps to a Right panel 
		/// </summary>
		private Hashtable cmItemsMap = new Hashtable();

		/// <summary>
		/// A reference to the textbox of the SQLForm to manage RTB through MainForm
		/// </summary>
		TextBox sqlTextBox = null;

		/// <summary>
        /// forms UI fields
        /// </summary>
        private TypeOfInfo currentInfo;
        private DBPropertyForm databasePropertyForm;
        private SQLForm sqlForm;
		private DataForm dataForm;
		private TableObjectsManagerForm tableObjectsManagerForm;

		/// <summary>
		/// DataBase configuration
		/// </summary>
		private DataBaseConfiguration dbConfig;

		/// <summary>
		/// Cached variables
		/// </summary>
        private CultureInfo culture;
		private bool closingFromMain	= false;
		private bool optimisticLock		= false;		
		private bool autoSaveConfigFile = false;
		private bool autoOpenConfigFile = false;
		private bool autoOpenDatabase	= false;
		/// <summary>
		/// Index of the selected access mode item, or -1 when none has been chosen.
		/// </summary>
		private int selAccessItem		= -1;
		private bool listViewReady		= false;
		private bool copySchemaFlag		= false;
		private string nullText;
		private Color nullColor;
		private Font nullFont			= null;
		private int maxPathsCount;
		private int cacheSize;		
		private ArrayList lastPaths;

		private VistaDBDDAEventDelegate eventHandler;
		private Bitmap memoryImage = null;

		#region Designer fields
		private System.ComponentModel.IContainer components = null;
		private SplitContainer mainSplitContainer;
		private MenuStrip menuStrip1;
		private ToolStripMenuItem fileToolStripMenuItem;
		private ToolStripMenuItem dataBAseToolStripMenuItem;
		private ToolStripMenuItem newToolStripMenuItem;
		private ToolStripMenuItem openVistaDB3DatabaseToolStripMenuItem;
		private ToolStripMenuItem tableToolStripMenuItem;
		private ToolStripMenuItem toolsToolStripMenuItem;
		private ToolStripMenuItem helpToolStripMenuItem;
		private ToolStripMenuItem openDatabaseConfigurationToolStripMenuItem;
		private ToolStripMenuItem xMLImportAndExportToolStripMenuItem;
		private ToolStripMenuItem saveConfigurationToolStripMenuItem;
		private ToolStripMenuItem saveConfigurationAsToolStripMenuItem;
		private ToolStripMenuItem exitToolStripMenuItem;
		private ToolStrip toolStripMain;
		private ToolTip toolTip1;
		private ToolStripButton toolStripButtonNewDatabase;
		private ToolStripButton toolStripClose;
		private ToolStripSeparator toolStripSeparator2;
		private ImageList imageListDBIcons;
		private ContextMenuStrip contextMenuStripMain;
		private ToolStripMenuItem cmCreateTbl;
		private ToolStripSeparator cmSep1;
		private ToolStripMenuItem cmCopyTblStruct;
		private ToolStripMenuItem cmDelRecords;
		private ToolStripMenuItem cmDropTbl;
		private ToolStripSeparator cmSep2;
		private ToolStripMenuItem cmCreateIdx;
		private ToolStripMenuItem cmDropIdx;
		private ToolStripSeparator cmSep4;
		private ToolStripMenuItem cmCreateConstr;
		private ToolStripMenuItem cmDropConstr;
		private ToolStripSeparator cmSep5;
		private ToolStripMenuItem dropTableToolStripMenuItem;
		private ToolStripMenuItem DelIndexToolStripMenuItem;
		private ToolStripMenuItem CreateConstraintsToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator8;
		private ToolStripSeparator toolStripSeparator12;
		private ToolStripMenuItem closeDBtoolStripMenuItem;
		private ToolStripSeparator toolStripSeparator13;
		private ToolStripSplitButton toolStripSplitButtonOpen;
		private ToolStripSeparator toolStripSeparator14;
		private ToolStripSeparator toolStripSeparator17;
		private ToolStripMenuItem optionsToolStripMenuItem;
		private ToolStripMenuItem encryptionSettingsToolStripMenuItem;
		private ToolStripMenuItem databasePropertiesToolStripMenuItem;
		private ListView listViewMain;
		private ToolStripDropDownButton toolStripDropDownButtonAccessMode;
		private ToolStripSeparator toolStripSeparator15;
		private ToolStripMenuItem copyStructToolStripMenuItem;
		private ToolStripMenuItem createToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator18;
		private ToolStripMenuItem DelAlltoolStripMenuItem;
		private ToolStripSeparator toolStripSeparator19;
		private ToolStripMenuItem createNewIndexToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator20;
		private ToolStripMenuItem deleteConstraintToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator21;
		private ToolStripMenuItem createFKMenuItem;
		private ToolStripMenuItem deleteFKToolStripMenuItem;
		private ToolStripMenuItem ReopenDBMenuItem;
		private ToolStripSeparator toolStripSeparator22;
		private ToolStripButton toolStripCreateTable;
		private ToolStripButton toolStripDropTableButton;
		private ToolStripSeparator toolStripSeparator23;
		private ToolStripButton toolStripMngIndexButton;
		private ToolStripButton toolStripDelIndex;
		private ToolStripSeparator toolStripSeparator24;
		private ToolStripButton toolStripMngFKButton;
		private ToolStripButton toolStripDelFK;
		private ToolStripButton toolStripMngConstraintsButton;
		private ToolStripButton toolStripDelConstraint;
		private ToolStripSeparator toolStripSeparator25;
		private ToolStripSeparator toolStripSeparator26;
		private ToolStripMenuItem cmCreateFK;
		private ToolStripMenuItem cmDropFK;
		private ToolStripMenuItem cmAlterTbl;
		private ToolStripMenuItem toolStripMenuItemAlterTbl;
		private ContextMenuStrip contextMenuColProp;
		private ToolStripMenuItem setIdentityToolStripMenuItem;
		private ToolStripMenuItem setDefaultValueToolStripMenuItem;
		private ToolStripMenuItem dropIdentityToolStripMenuItem;
		private ToolStripMenuItem dropDefaultValueToolStripMenuItem;
		private ToolStripMenuItem viewToolStripMenuItem;
		private ToolStripMenuItem createNewVIewToolStripMenuItem;
		private ToolStripMenuItem deleteNewViewToolStripMenuItem;
		private ToolStripMenuItem alterViewToolStripMenuItem;
		private ToolStripSeparator toolStripMenuItem1;
		private ToolStripSeparator toolStripMenuItem2;
		private ToolStripMenuItem WndtoolStripMenuItem;
		private ToolStripButton toolStripButtonNewView;
		private ToolStripButton toolStripButtonDropView;
		private ToolStripSeparator toolStripSeparator27;
		private ToolStripMenuItem cmCreateView;
		private ToolStripMenuItem cmDropView;
		private ToolStripSeparator cmSep3;
		private ToolStripButton toolStripButtonCreateAss;
		private ToolStripButton toolStripButtonDropAss;
		private ToolStripButton toolStripButtonCreateCLR;
		private ToolStripButton toolStripButtonDropCLR;
		private ToolStripMenuItem cLRProceduresToolStripMenuItem;
		private ToolStripMenuItem createNewAssemblyToolStripMenuItem;
		private ToolStripMenuItem dropAssemblyToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator29;
		private ToolStripMenuItem registerNewProcedureToolStripMenuItem;
		private ToolStripMenuItem dropProcedureToolStripMenuItem;
		private ToolStripSeparator cmSep6;
		private ToolStripMenuItem cmCreateAssem;
		private ToolStripMenuItem cmDropAssem;
		private ToolStripSeparator cmSep7;
		private ToolStripMenuItem cmRegProc;
		private ToolStripMenuItem cmUnregProc;
		private ToolStripMenuItem cmAlterView;
		private ToolStripMenuItem cmAlterIdx;
		private ToolStripMenuItem cmAlterConstr;
		private ToolStripMenuItem cmAlterFK;
		private TreeView mainTreeView;
		private ToolStripSeparator cmSep8;
		private ToolStripMenuItem cmAddColumn;
		private ToolStripMenuItem cmAlterColumn;
		private ToolStripMenuItem cmDropColumn;
		private ToolStripMenuItem newQueryToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator3;
		private ToolStripMenuItem loadQueryToolStripMenuItem;
		private ToolStripMenuItem saveQueryToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator4;
		private ToolStripButton toolStripButtonOpenQuery;
		private ToolStripButton toolStripButtonNewQuery;
		private ToolStripButton toolStripButtonSaveSQL;
		private ToolStripSeparator toolStripSeparator1;
		private ToolStripButton toolStripButtonStart;
		private ToolStripButton toolStripButtonCommit;
		private ToolStripButton toolStripButtonRollBack;
		private ToolStripLabel toolStripLabelTransLevelCaption;
		private ToolStripLabel toolStripLabelTransLevel;
		private ToolStripSeparator cmSep10;
		private ToolStripMenuItem cmRefresh;
		private ToolStripMenuItem cmNewDatabase;
		private ToolStripSeparator cmSep11;
		private ToolStripSeparator toolStripSeparator6;
		private ToolStripMenuItem defineCLRTriggerToolStripMenuItem;
		private ToolStripMenuItem dropCLRTriggerToolStripMenuItem;
		private ToolStripMenuItem cmNewTrigger;
		private ToolStripMenuItem cmDropTrigger;
		private ToolStripMenuItem printMainWindowToolStripMenuItem;
		private ToolStripSeparator toolStripSeparator7;
		private ToolStripMenuItem cmRenameView;
		private ToolStripMenuItem cmCreateSP;
		private ToolStripMenuItem cmAlterSP;
		private ToolStripMenuItem cmDropSp;
		private ToolStripMenuItem cmCreateUdf;
		private ToolStripMenuItem cmAlterUdf;
		private ToolStripMenuItem cmDropUdf;
		private ToolStripMenuItem aboutToolStripMenuItem;
		#endregion

		#region Constructors
		/// <summary>
        /// Initializes MainForm class
		/// </summary>
        public MainForm()
        {
			InitializeComponent();
			dataBAseToolStripMenuItem.DropDownItems.Add("&Pack Database", null, packDatabaseToolStripMenuItem_Click);
			dataBAseToolStripMenuItem.DropDownItems.Add("&Repair Database", null, repairDatabaseToolStripMenuItem_Click);

			// Init access mode items
			ArrayList al					= new ArrayList();
			// The access mode list follows the order of the enum's values. AccessModeStrings and
			// AccessModeImages must have at least as many entries as the enum, or the index will
			// run past the end.
			Type type						= typeof(VistaDBDatabaseOpenMode);
			Array tempArray					= Enum.GetValues(type);
			
			// Loop down the enum and collect all the string descriptions
			for (int i = 0 ; i < tempArray.Length ; i++)
				al.Add(AccessModeStrings[i]);

			// Specify items to access mode drop down button
			for (int i = 0 ; i < al.Count ; i++)
			{
				string str		= al[i] as string;
                // The string and the icon share index i, so both arrays must list the modes in the
                // same order.
                Icon icon       = AccessModeImages[i];

				toolStripDropDownButtonAccessMode.DropDownItems.Add(
                                str, icon.ToBitmap(), new EventHandler(accessModeButton_Click));
			}

			// Show the first mode image and text
			toolStripDropDownButtonAccessMode.Text	= toolStripDropDownButtonAccessMode.DropDownItems[0].Text;
			// Item 0 is shown until a mode is chosen or loaded from settings.
			toolStripDropDownButtonAccessMode.Image	= AccessModeImages[0].ToBitmap();

			lastPaths = new ArrayList();

			// Init database configuration
			dbConfig						= new DataBaseConfiguration();

            // One delegate instance is kept so the same reference can be attached to and removed
            // from the database events.
            eventHandler = new VistaDBDDAEventDelegate(OnChangeDBStructure);

            listViewReady				    = false;

			// create settings form
            databasePropertyForm			= new DBPropertyForm(this);
            // Each panel form is made a child control that fills Panel2. Only one is meant to be
            // visible at a time, and showing it swaps the right-hand view.
            databasePropertyForm.TopLevel   = false;
			databasePropertyForm.Parent     = mainSplitContainer.Panel2;
            databasePropertyForm.Dock       = DockStyle.Fill;

            // create sql editor        
            sqlForm							= new SQLForm(this);
            sqlForm.TopLevel				= false;
			sqlForm.Parent					= mainSplitContainer.Panel2;
            sqlForm.Dock					= DockStyle.Fill;

			// create data view
			dataForm						= new DataForm(this);
			dataForm.TopLevel				= false;
			dataForm.Parent					= mainSplitContainer.Panel2;
			dataForm.Dock					= DockStyle.Fill;

			// create indexes manager
			tableObjectsManagerForm			= new TableObjectsManagerForm(imageListDBIcons, this);
			tableObjectsManagerForm.TopLevel= false;
			tableObjectsManagerForm.Parent	= mainSplitContainer.Panel2;
			tableObjectsManagerForm.Dock	= DockStyle.Fill;

			// Load all settings
			LoadSettingsFromRegister();

			pointBeforeResize				= this.Location;
			sizeBeforeResize				= this.Size;

            culture							= CultureInfo.CurrentCulture;

			this.Text						= WindowTitle;

            NewQuery();
		}

		/// <summary>
		/// Initializes new instance of the MainForm
		/// </summary>
		/// <param name="fileName">the name of the file [this may be sql query or database]</param>
		public MainForm(string fileName) : this()
		{
            // Only the extension picks the branch, and CompareTo is case-sensitive. So "q.vsql5"
            // loads as a query, while "q.VSQL5" or any other name is opened as a database.
            if (Path.GetExtension(fileName).CompareTo(".vsql5") == 0)
            {
                sqlForm.LoadQueryFromFile(fileName);
                ShowSQLWnd();
            }
            else
            {
                this.fileName = fileName;
                // The window becomes visible before the open attempt, so prompts raised while
                // opening have a shown main form behind them.
                Show();

                OpenDatabase(false);
            }
		}
		#endregion

		#region UI Config methods
		/// <summary>
		/// Gets whether the current access mode does not allow writing
		/// </summary>
		internal bool ReadOnly
		{
			get
			{
				bool readOnly						= true;

				// Only the two ReadWrite modes count as writable. Any other mode, including one
				// added to the enum later, reads as read-only.
				if (AccessMode == VistaDBDatabaseOpenMode.ExclusiveReadWrite || AccessMode == VistaDBDatabaseOpenMode.NonexclusiveReadWrite)
					readOnly							= false;

				return readOnly;
			}
		}


		/// <summary>
		/// Simple ImageList wrapper
		/// </summary>
		internal ImageList IconsList
		{
			get
			{
				return imageListDBIcons;
			}
		}
		#endregion

		/// <summary>
        /// Gets the Schema of the current table specified by tableName
        /// Caches this value to the currentTableSchema variable
		/// </summary>
		/// <param name="tableName">a string type value that specifies the name of the table</param>
		/// <returns type="VistaDB.DDA.IVistaDBTableSchema">the IVistaDBTableSchema instance that represents the table schema</returns>
		private IVistaDBTableSchema LoadTableSchema(string tableName, bool force)
		{
			// With no open database, null is returned without touching the cache.
			if (database == null || database.IsClosed)
				return null;

            // The cache is reused only for an exact, case-sensitive name match when force is
            // false. Passing force = true always reloads, for example after the table has been
            // altered.
            if ((currentTableSchema != null) && (currentTableSchema.Name.CompareTo(tableName) == 0) && !force)
				return currentTableSchema;
			
				// Try to set the new table schema
			try
			{
				// If this throws, currentTableSchema keeps the schema it held before, and null is
				// returned below.
				currentTableSchema = database.TableSchema(tableName);

				return currentTableSchema;
            }
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Table schema loading");
            }
            catch (Exception ex)
            {
                Debug.Assert(false, string.Format("LoadTableSchema method raised Unhandled exception: {0}", ex.Message));
            }
			
			// If failed then null is returned
            return null;
        }

		/// <summary>
		/// Closes the database connection and clears all controls on the UI
		/// If the pwd argument equals true then the current password will be saved
		/// </summary>
		/// <param name="savePassword">a bool type value</param>
		private void ClearDatabase(bool savePassword)
		{
			// ClearDatabase() resets password only when a database was open. The copy taken here
			// lets the caller keep it across the close.
			string oldPwd					= password;

			ClearDatabase();

			// Store password if required
			if (savePassword)
				password					= oldPwd;
			else
				password					= null;
		}


		/// <summary>
		/// Just closes the database connection and clears all control on the UI
		/// </summary>
		private void ClearDatabase()
		{
			#region Clear fields
			try
			{
				// The tree and the right panel are cleared even when no database is open. The
				// early return below still runs the finally block, so database always ends as null
				// and the UI is switched to the closed state.
				mainTreeView.Nodes.Clear();
				ClearRightPanel();

				if (database == null || database.IsClosed)
					return;

                Text                        = WindowTitle;
                // The window title and password reset happen only when an open database is
                // actually being closed.
                password                    = null;                

                // Close all the child windows and clear all collection
                CloseAllWindows();

				// Release database
				if (database != null)
				{
					// If transaction has been started the roll it back
					if (database.NestedTransactionLevel != 0)
						database.RollbackTransaction();

					// An open transaction is rolled back before Dispose, so uncommitted changes
					// are dropped and not left pending when the file is released.
					database.Dispose();
                }

                // Cleanup SQL panel
                if (sqlForm != null)
                    sqlForm.ClearForm();

                // Check config params
                if (autoSaveConfigFile || 
                    MessageBox.Show("Save Database Configuration?", WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					SaveDBConfiguration(false);
			}
			finally
			{
				database					= null;
				OnDatabaseManipulation(false, false);
			}
			#endregion
        }

		#region Internal methods
		/// <summary>
		/// Sets "Read only" mode for a window, so user can't change content of the window
		/// </summary>
		internal void LockGui()
		{
			mainTreeView.Enabled			= false;

			menuStrip1.Enabled				= false;
			toolStripButtonNewDatabase.Enabled		= false;
			toolStripSplitButtonOpen.Enabled= false;
			toolStripClose.Enabled			= false;
			toolStripButtonNewQuery.Enabled	= false;
			toolStripButtonOpenQuery.Enabled= false;
			toolStripButtonSaveSQL.Enabled	= false;
			toolStripDropDownButtonAccessMode.Enabled = false;
			toolStripCreateTable.Enabled	= false;
			toolStripButtonNewView.Enabled	= false;
			toolStripButtonCreateAss.Enabled= false;
			toolStripButtonStart.Enabled	= false;
		}

		/// <summary>
		/// Resets "Read only" mode for a window, so user can change the content of the window
		/// </summary>
		internal void UnLockGui()
		{
			mainTreeView.Enabled			= true;

			menuStrip1.Enabled				= true;
			toolStripButtonNewDatabase.Enabled		= true;
			toolStripSplitButtonOpen.Enabled= true;
			toolStripClose.Enabled			= true;
			toolStripButtonNewQuery.Enabled	= true;
			toolStripButtonOpenQuery.Enabled= true;
			toolStripButtonSaveSQL.Enabled	= true;
			toolStripDropDownButtonAccessMode.Enabled = true;
			toolStripCreateTable.Enabled	= true;
			toolStripButtonNewView.Enabled	= true;
			toolStripButtonCreateAss.Enabled= true;
			toolStripButtonStart.Enabled	= true;
        }
		#endregion

		/// <summary>
        /// Packs the specified database
		/// </summary>
        /// <param name="fileName">Database file name</param>
		/// <param name="pwd">Password to connect to the database</param>
        /// <param name="pageSize">Page size</param>
        /// <param name="LCID">Culture of the database</param>
        /// <param name="caseSensitive">true if the database is case sensitive; otherwise false</param>
        /// <param name="description">The brief description of the database</param>
		public void PackDatabase(string fileName, 
                string pwd, string newPwd, int pageSize, 
				int LCID, bool caseSensitive, string description,
                bool showMessage)
		{
			try
			{
				if (database == null)
                    return;

                if (showMessage)
                {
                    if (MessageBox.Show(
                        "This will pack the database. Do not kill this process while packing the database or you may corrupt your data.  Make a backup if this data is vital PRIOR to packing. Continue?",
                        "Pack database",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question) == DialogResult.No)

					return;
                }

                // Selecting the root node first moves the view away from any table or data panel
                // that would still read from the database being closed.
                mainTreeView.SelectedNode           = mainTreeView.Nodes[0];

				databasePropertyForm.ShowPackingStatus();

				// Pending changes are rolled back, and the file is closed, because packing works
				// on the file itself.
				if (database.NestedTransactionLevel != 0)
					database.RollbackTransaction();

				// close the database connection
				database.Close();
				// The pack reads from fileName with pwd and writes the result with newPwd, so
				// passing a different newPwd re-encrypts the file.
				connection.PackDatabase(fileName, pwd, newPwd, pageSize, LCID, caseSensitive, 
					false, new OperationCallbackDelegate(databasePropertyForm.OnPackInfo));

                // A forced full collection with pending finalizers lets objects left from the
                // closed database finish finalizing before the file is reopened.
                GC.Collect(2, GCCollectionMode.Forced);
                GC.WaitForPendingFinalizers();

                if (showMessage)
				    MessageBox.Show("Database packed", WindowTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
				
                // Re-open the database
				if (isolatedStorage)
                    database = connection.OpenIsolatedDatabase(this.fileName, AccessMode, newPwd);
				else
					database = connection.OpenDatabase(this.fileName, AccessMode, newPwd);
				
				ShowTransactionLevel();

				password							= newPwd;

				databasePropertyForm.UpdateInfo();
			}
			catch (VistaDBException ex)
			{
                Extra.VistaDBErrorBox.Show(ex, "Pack Database");
				// On any failure the database is treated as closed and the UI is reset, because
				// the database object may be closed or half-open at this point.
				ClearDatabase();
			}
			catch (Exception)
			{
				Debug.Assert(false, "Unhandled exception happened in PackDatabase method");
				ClearDatabase();
				return;
			}
			finally
			{
				// The packing status is hidden on every path, including an early return and a
				// failure.
				databasePropertyForm.HidePackingStatus();
			}
		}

		/// <summary>
		/// Changes the password of the opened database
		/// </summary>
		public void ChangeDatabasePassword()
		{
			try
			{
				if (database == null)
					return;

				// As in PackDatabase, the root node is selected before the file is closed.
				mainTreeView.SelectedNode = mainTreeView.Nodes[0];

				using (EncryptionForm form = new EncryptionForm(password))
				{
					if (form.ShowDialog() == DialogResult.Cancel)
						return;

					if (MessageBox.Show("This will pack and encrypt database. Continue?", WindowTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
						return;

					// Encrypt and pack the database into the same file
					if (database == null)
						return;
					// The database is packed into its own file with the new password, so changing
					// the password always rewrites the whole file. showMessage is false because
					// the user already confirmed above.
					PackDatabase(fileName, password,
						form.NewPwd, database.PageSize,
						database.Culture.LCID, database.CaseSensitive, database.Description, false);
				}
			}
            catch (VistaDBException ex)
            {
                Extra.VistaDBErrorBox.Show(ex, "Database packing error.  You may try the Repair Database option to drop all non table data repair.");
                ClearDatabase();
            }
            catch (Exception)
            {
                Debug.Assert(false, "Unhandled exception happened in OpenDatabase method");

                ClearDatabase();
            }
        }

        /// <summary>
        /// Repairs the specified database
        /// </summary>
        /// <param name="fileName">the name of the database file</param>
        /// <param name="password">the password of the database</param>
        /// <returns>returns true if the database has been successfully repaired; otherwise false</returns>
		private bool RepairDatabase(string fileName, string password)
		{
			try
			{
				using (PackingProcessForm form = new PackingProcessForm())
				{
					// The progress form stays open while RepairDatabase runs and receives its
					// status through the callback. If the call throws, the using block still
					// disposes the form.
					form.SetInformation("VistaDB 3 Repair Database Progress...", "Repair in progress...");
					form.Show(this);

					connection.RepairDatabase(fileName, password, new OperationCallbackDelegate(form.SetStatusValue));

					form.Close();

					return true;
				}
			}
			catch (VistaDBException ex)
			{
				Extra.VistaDBErrorBox.Show(ex, WindowTitle);
			}
			catch (Exception ex)
			{
			    Debug.Assert(false,
			        $"Unhandled exception raised in the RepairDatabase method: {ex.Message}");
			}

			return false;
		}

		/// <summary>
		/// Packs the database specified by fileName and password.
		/// During packing, the progress status message box is shown.
		/// The current database will be closed
		/// </summary>
        /// <param name="fileName">the name of the database file</param>
		/// <param name="password">the password of the database</param>
        /// <returns>returns true if the database has been successfully packed; false otherwise</returns>
		private bool PackDatabase(string fileName, string password)
		{
			try
			{
				using (PackingProcessForm form = new PackingProcessForm())
				{
					form.Show(this);

					// This overload packs without changing the password, shows its own progress
					// form, and does not reopen the database.
					connection.PackDatabase(fileName, password, false, new OperationCallbackDelegate(form.SetStatusValue));
						
					form.Close();

					return true;
				}
			}
			catch (VistaDBException ex)
			{
                Extra.VistaDBErrorBox.Show(ex, WindowTitle);
			}
			catch (Exception ex)
			{
                Debug.Assert(false, "Unhandled exception raised in the PackDatabase method" + ex.Message);
			}

			return false;
		}

		/// <summary>
		/// Specifies a database to pack
		/// </summary>
		public void PackDatabaseHandlePassword()
		{
			// This path runs only when no database is open. It opens the chosen file just to check
			// access and the password, then closes it again before packing.
			if (database != null)
				return;

			// Get the file name
            using (OpenFileDialog fdlg = new OpenFileDialog())
            {
                fdlg.Title              = "Choose Database to Pack";
                fdlg.FileName           = string.Empty;
                fdlg.Filter             = "Database files (*.vdb5)|*.vdb5|All Files (*.*)|*.*";
                fdlg.FilterIndex        = 0;
                fdlg.InitialDirectory   = Directory.GetCurrentDirectory();

                if  (fdlg.ShowDialog() != DialogResult.OK)
                {
                    MessageBox.Show("Canceled without selecting a database.  No pack operation will be performed");
                    return;
                }

                // Only files with the exact ".vdb5" extension go on, and the check is
                // case-sensitive.
                if (Path.GetExtension(fdlg.FileName) != ".vdb5")
                {
                    MessageBox.Show("Not a VistaDB database.  No pack operation will be performed");
                    return;
                }

                fileName                = fdlg.FileName;
            }

            //open the database with a password if necessary
			bool isValid				= false;
			// The loop retries the open until it succeeds. Each error 116 asks for a password and
			// tries again, and cancelling that prompt ends the method with nothing opened.
			while (!isValid)
			{
				try
				{
					if (isolatedStorage)
						database		= connection.OpenIsolatedDatabase(fileName, AccessMode, password);
					else
						database		= connection.OpenDatabase(fileName, AccessMode, password);
				     
				    isValid             = true;

				}
				catch (VistaDBException ex)
				{
					if (ex.Contains(116))
					{
						using (PasswordInputForm pForm = new PasswordInputForm())
						{
							// Stop if user cancled
							if (pForm.ShowDialog() != DialogResult.OK)
								return;

							// Save the pwd
							password				= pForm.Password.Equals(string.Empty) ? null : pForm.Password;
						}
					}
					else if (ex.Contains(50)) //Unable to Update structures: format change
					{
                        Extra.VistaDBErrorBox.Show(ex, this, "Open database first - format has changed.");
						return;
					}
					else
					{
						Extra.VistaDBErrorBox.Show(ex, WindowTitle);
						return;
					}
				}
				catch (Exception ex)
				{ 
					Extra.VistaDBErrorBox.Show(ex, WindowTitle);
					return;
                }
			}

			// Close database to speed up packing
			ClearDatabase(true);			// Keep password

			// Close all the child windows and clear all collection
			CloseAllWindows();

			// Pack the database
			PackDatabase(fileName, password);

			// Close the database to release it and clear the password
			ClearDatabase(false);
		}
    }
}
