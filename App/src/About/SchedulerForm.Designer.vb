Namespace About
Partial Public Class SchedulerForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.RadRibbonBar1 = New Telerik.WinControls.UI.RadRibbonBar()
        Me.RibbonTab1 = New Telerik.WinControls.UI.RibbonTab()
        Me.RadRibbonBarGroup1 = New Telerik.WinControls.UI.RadRibbonBarGroup()
        Me.NewAppointmentButton = New Telerik.WinControls.UI.RadButtonElement()
        Me.ImportButton = New Telerik.WinControls.UI.RadButtonElement()
        Me.ExportButton = New Telerik.WinControls.UI.RadButtonElement()
        Me.AboutButton = New Telerik.WinControls.UI.RadButtonElement()
        Me.RadPageView1 = New Telerik.WinControls.UI.RadPageView()
        Me.RadPageViewPage1 = New Telerik.WinControls.UI.RadPageViewPage()
        Me.RadSchedulerNavigator1 = New Telerik.WinControls.UI.RadSchedulerNavigator()
        Me.RadScheduler1 = New Telerik.WinControls.UI.RadScheduler()
        Me.SchedulerDataSet = New Global.App.About.EventDataSet()
        Me.AppointmentsTableAdapter = New Global.App.Data.EventStatusTableAdapter()
        Me.SchedulerBindingDataSource1 = New Telerik.WinControls.UI.SchedulerBindingDataSource(Me.components)
        Me.RadPageViewPage3 = New Telerik.WinControls.UI.RadPageViewPage()
        Me.RadGridView1 = New Telerik.WinControls.UI.RadGridView()
        Me.RecordNumberDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FirstNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LastNameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TitleDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DateOfBirthDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Sheet1BindingNavigator = New System.Windows.Forms.BindingNavigator(True)
        Me.Sheet1BindingNavigatorSaveItem = New System.Windows.Forms.ToolStripButton()
        Me.Sheet1BindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ContactsDataSet = New Global.App.About.RecordSet()
        Me.Sheet1TableAdapter = New Global.DataAccess.VistaDbTableAdapter()
        Me.TableAdapterManager = New Global.DataAccess.TableAdapterManager()
        CType(Me.SchedulerDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SchedulerBindingDataSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RadGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sheet1BindingNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sheet1BindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContactsDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RadRibbonBar1.SuspendLayout()
        Me.RibbonTab1.SuspendLayout()
        Me.RadPageView1.SuspendLayout()
        Me.RadPageViewPage1.SuspendLayout()
        Me.RadPageViewPage3.SuspendLayout()
        Me.Sheet1BindingNavigator.SuspendLayout()
        Me.SuspendLayout()
        '
        'RadRibbonBar1
        '
        Me.RadRibbonBar1.CommandTabs.Add(Me.RibbonTab1)
        Me.RadRibbonBar1.Name = "RadRibbonBar1"
        Me.RadRibbonBar1.TabIndex = 0
        '
        'RibbonTab1
        '
        Me.RibbonTab1.Items.Add(Me.RadRibbonBarGroup1)
        Me.RibbonTab1.Name = "RibbonTab1"
        Me.RibbonTab1.Text = "Home"
        '
        'RadRibbonBarGroup1
        '
        Me.RadRibbonBarGroup1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewAppointmentButton, Me.ImportButton, Me.ExportButton, Me.AboutButton})
        Me.RadRibbonBarGroup1.Name = "RadRibbonBarGroup1"
        Me.RadRibbonBarGroup1.Text = "Calendar"
        '
        'NewAppointmentButton
        '
        Me.NewAppointmentButton.Name = "NewAppointmentButton"
        Me.NewAppointmentButton.Text = "New Appointment"
        '
        'ImportButton
        '
        Me.ImportButton.Name = "ImportButton"
        Me.ImportButton.Text = "Import"
        '
        'ExportButton
        '
        Me.ExportButton.Name = "ExportButton"
        Me.ExportButton.Text = "Export"
        '
        'AboutButton
        '
        Me.AboutButton.Name = "AboutButton"
        Me.AboutButton.Text = "About"
        '
        'RadPageView1
        '
        Me.RadPageView1.Controls.Add(Me.RadPageViewPage1)
        Me.RadPageView1.Controls.Add(Me.RadPageViewPage3)
        Me.RadPageView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RadPageView1.Name = "RadPageView1"
        Me.RadPageView1.TabIndex = 1
        '
        'RadPageViewPage1
        '
        Me.RadPageViewPage1.Controls.Add(Me.RadScheduler1)
        Me.RadPageViewPage1.Controls.Add(Me.RadSchedulerNavigator1)
        Me.RadPageViewPage1.Name = "RadPageViewPage1"
        Me.RadPageViewPage1.Text = "Calendar"
        '
        'RadSchedulerNavigator1
        '
        Me.RadSchedulerNavigator1.AssociatedScheduler = Me.RadScheduler1
        Me.RadSchedulerNavigator1.Dock = System.Windows.Forms.DockStyle.Top
        Me.RadSchedulerNavigator1.Name = "RadSchedulerNavigator1"
        Me.RadSchedulerNavigator1.TabIndex = 0
        '
        'RadScheduler1
        '
        Me.RadScheduler1.DataSource = Me.SchedulerBindingDataSource1
        Me.RadScheduler1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RadScheduler1.Name = "RadScheduler1"
        Me.RadScheduler1.TabIndex = 1
        '
        'SchedulerDataSet
        '
        Me.SchedulerDataSet.DataSetName = "EventDataSet"
        '
        'SchedulerBindingDataSource1
        '
        Me.SchedulerBindingDataSource1.DataMember = "Appointments"
        Me.SchedulerBindingDataSource1.DataSource = Me.SchedulerDataSet
        Me.SchedulerBindingDataSource1.EventMapping.AllDay = "flag"
        Me.SchedulerBindingDataSource1.EventMapping.Description = "secondText"
        Me.SchedulerBindingDataSource1.EventMapping.End = "endDate"
        Me.SchedulerBindingDataSource1.EventMapping.Location = "thirdText"
        Me.SchedulerBindingDataSource1.EventMapping.Start = "startDate"
        Me.SchedulerBindingDataSource1.EventMapping.Summary = "firstText"
        '
        'AppointmentsTableAdapter
        '
        Me.AppointmentsTableAdapter.ClearBeforeFill = True
        '
        'RadPageViewPage3
        '
        Me.RadPageViewPage3.Controls.Add(Me.RadGridView1)
        Me.RadPageViewPage3.Controls.Add(Me.Sheet1BindingNavigator)
        Me.RadPageViewPage3.Name = "RadPageViewPage3"
        Me.RadPageViewPage3.Text = "Contacts"
        '
        'RadGridView1
        '
        Me.RadGridView1.AllowUserToAddRows = False
        Me.RadGridView1.AutoGenerateColumns = False
        Me.RadGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RecordNumberDataGridViewTextBoxColumn, Me.FirstNameDataGridViewTextBoxColumn, Me.LastNameDataGridViewTextBoxColumn, Me.TitleDataGridViewTextBoxColumn, Me.DateOfBirthDataGridViewTextBoxColumn})
        Me.RadGridView1.DataSource = Me.Sheet1BindingSource
        Me.RadGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RadGridView1.Name = "RadGridView1"
        Me.RadGridView1.TabIndex = 1
        '
        'RecordNumberDataGridViewTextBoxColumn
        '
        Me.RecordNumberDataGridViewTextBoxColumn.DataPropertyName = "RecordNumber"
        Me.RecordNumberDataGridViewTextBoxColumn.HeaderText = "RecordNumber"
        Me.RecordNumberDataGridViewTextBoxColumn.Name = "RecordNumberDataGridViewTextBoxColumn"
        Me.RecordNumberDataGridViewTextBoxColumn.ReadOnly = True
        '
        'FirstNameDataGridViewTextBoxColumn
        '
        Me.FirstNameDataGridViewTextBoxColumn.DataPropertyName = "FirstName"
        Me.FirstNameDataGridViewTextBoxColumn.HeaderText = "FirstName"
        Me.FirstNameDataGridViewTextBoxColumn.Name = "FirstNameDataGridViewTextBoxColumn"
        '
        'LastNameDataGridViewTextBoxColumn
        '
        Me.LastNameDataGridViewTextBoxColumn.DataPropertyName = "LastName"
        Me.LastNameDataGridViewTextBoxColumn.HeaderText = "LastName"
        Me.LastNameDataGridViewTextBoxColumn.Name = "LastNameDataGridViewTextBoxColumn"
        '
        'TitleDataGridViewTextBoxColumn
        '
        Me.TitleDataGridViewTextBoxColumn.DataPropertyName = "Title"
        Me.TitleDataGridViewTextBoxColumn.HeaderText = "Title"
        Me.TitleDataGridViewTextBoxColumn.Name = "TitleDataGridViewTextBoxColumn"
        '
        'DateOfBirthDataGridViewTextBoxColumn
        '
        Me.DateOfBirthDataGridViewTextBoxColumn.DataPropertyName = "DateOfBirth"
        Me.DateOfBirthDataGridViewTextBoxColumn.HeaderText = "DateOfBirth"
        Me.DateOfBirthDataGridViewTextBoxColumn.Name = "DateOfBirthDataGridViewTextBoxColumn"
        '
        'Sheet1BindingNavigator
        '
        Me.Sheet1BindingNavigator.BindingSource = Me.Sheet1BindingSource
        Me.Sheet1BindingNavigator.Items.Add(Me.Sheet1BindingNavigatorSaveItem)
        Me.Sheet1BindingNavigator.Name = "Sheet1BindingNavigator"
        Me.Sheet1BindingNavigator.TabIndex = 0
        '
        'Sheet1BindingNavigatorSaveItem
        '
        Me.Sheet1BindingNavigatorSaveItem.Name = "Sheet1BindingNavigatorSaveItem"
        Me.Sheet1BindingNavigatorSaveItem.Text = "Save Data"
        '
        'Sheet1BindingSource
        '
        Me.Sheet1BindingSource.DataMember = "Sheet1"
        Me.Sheet1BindingSource.DataSource = Me.ContactsDataSet
        '
        'ContactsDataSet
        '
        Me.ContactsDataSet.DataSetName = "RecordSet"
        '
        'Sheet1TableAdapter
        '
        Me.Sheet1TableAdapter.ClearBeforeFill = True
        '
        'TableAdapterManager
        '
        Me.TableAdapterManager.VistaDbTableAdapter = Me.Sheet1TableAdapter
        '
        'SchedulerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.RadPageView1)
        Me.Controls.Add(Me.RadRibbonBar1)
        Me.Name = "SchedulerForm"
        Me.Text = "Scheduler"
        Me.RadRibbonBar1.ResumeLayout(False)
        Me.RibbonTab1.ResumeLayout(False)
        Me.RadPageView1.ResumeLayout(False)
        Me.RadPageViewPage1.ResumeLayout(False)
        Me.RadPageViewPage3.ResumeLayout(False)
        Me.RadPageViewPage3.PerformLayout()
        CType(Me.SchedulerDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SchedulerBindingDataSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RadGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sheet1BindingNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sheet1BindingNavigator.ResumeLayout(False)
        Me.Sheet1BindingNavigator.PerformLayout()
        CType(Me.Sheet1BindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContactsDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
