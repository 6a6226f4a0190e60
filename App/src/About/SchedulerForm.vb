' Runs the main ribbon window of a scheduling application: a Telerik scheduler whose appointments
' are read from and written back to a data set, a contacts grid saved through a table adapter
' manager, and ribbon buttons for a new appointment, iCalendar import and export, and an about
' box. Load fills the appointment table and the contact sheet, then hooks a second handler onto
' the contact navigator's add button. Scheduler changes are written back as soon as the
' AppointmentsChanged event fires. Contact edits stay in the data set until the save button
' commits them in a fixed order: first the grid's open edit, then the binding source's row edit,
' then the table adapter manager's update. Import and export go through CalendarImporter and
' CalendarExporter, each reading or writing a whole file in one call.
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI.Localization
Imports Telerik.WinControls.UI
Imports Telerik
Imports Telerik.WinControls
Imports System.Drawing.Printing
Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SchedulerForm
    Inherits Telerik.WinControls.UI.RadRibbonForm

    Private _formState As Object
    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' Contact data set whose Sheet1 table is filled once in Load and written back only when the
    ''' save button passes the whole set to TableAdapterManager.UpdateAll.
    ''' </summary>
    Friend WithEvents ContactsDataSet As RecordSet
    Friend WithEvents BindingSource2 As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' Scheduler data set; its Appointments table is filled in Load and handed whole to
    ''' AppointmentsTableAdapter.Update each time RadScheduler1 raises AppointmentsChanged.
    ''' </summary>
    Friend WithEvents SchedulerDataSet As EventDataSet
    ''' <summary>
    ''' Binding source for the contact rows. The save handler and the added-row handler both end its
    ''' pending edit and then call ResetBindings(False), and the added-row handler also moves its
    ''' Position to the last item.
    ''' </summary>
    Friend WithEvents Sheet1BindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents SchedulerDataSetBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents AppointmentsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ResourcesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents AppointmentsResourcesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents AppointmentsBindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents ResourcesBindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Used only to fill ContactsDataSet.Sheet1 in Load; saving goes through TableAdapterManager
    ''' instead.
    ''' </summary>
    Friend WithEvents Sheet1TableAdapter As Global.DataAccess.VistaDbTableAdapter
    ''' <summary>
    ''' Given the whole ContactsDataSet by the save handler, which first ends the grid and binding
    ''' source edits so that the rows it writes hold their final values.
    ''' </summary>
    Friend WithEvents TableAdapterManager As Global.DataAccess.TableAdapterManager
    Friend WithEvents Sheet1BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents RecordNumberDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FirstNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LastNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TitleDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RecordNumberDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RecordNumberDataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DateOfBirthDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RecordNumberDataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FirstNameDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LastNameDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TitleDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SchedulerBindingDataSource1 As Telerik.WinControls.UI.SchedulerBindingDataSource
    Friend WithEvents RadDesktopAlert1 As Telerik.WinControls.UI.RadDesktopAlert
    Friend WithEvents RadStatusStrip1 As Telerik.WinControls.UI.RadStatusStrip
    Friend WithEvents ToolStripProgressBar As Telerik.WinControls.UI.RadProgressBarElement
    Friend WithEvents RadCheckBoxElement1 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadCheckBoxElement2 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadCheckBoxElement4 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadLabelElement1 As Telerik.WinControls.UI.RadLabelElement
    Friend WithEvents CustomShape1 As Telerik.WinControls.OldShapeEditor.CustomShape
    Friend WithEvents AppointmentsBindingSource2 As System.Windows.Forms.BindingSource
    Friend WithEvents ResourcesBindingSource2 As System.Windows.Forms.BindingSource
    Friend WithEvents FKResourcesAppointmentsResourcesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents SchedulerDataSetBindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents SchedulerDataSetBindingSource2 As System.Windows.Forms.BindingSource
    Friend WithEvents CommandBarSeparator3 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents TabVsShape1 As Telerik.WinControls.UI.TabVsShape
    Friend WithEvents TabIEShape1 As Telerik.WinControls.UI.TabIEShape
    Friend WithEvents TabOffice12Shape1 As Telerik.WinControls.UI.TabOffice12Shape
    Friend WithEvents TrackBarUThumbShape1 As Telerik.WinControls.UI.TrackBarUThumbShape
    Friend WithEvents RadSchedulerReminder1 As Telerik.WinControls.UI.RadSchedulerReminder
    Friend WithEvents OfficeShape1 As Telerik.WinControls.UI.OfficeShape
    Friend WithEvents RadRibbonBarGroup4 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement24 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement25 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement26 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement27 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement28 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement29 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement30 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents CommandBarSeparator6 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents CommandBarSeparator4 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RadLabelElement6 As Telerik.WinControls.UI.RadLabelElement
    Friend WithEvents CommandBarSeparator7 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RoundRectShape1 As Telerik.WinControls.RoundRectShape
    Friend WithEvents QaShape1 As Telerik.WinControls.Tests.QAShape
    Friend WithEvents TrackBarRThumbShape1 As Telerik.WinControls.UI.TrackBarRThumbShape
    Friend WithEvents RadRibbonBarGroup6 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement8 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadPageViewPage4 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadButton5 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadLabel4 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel5 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadTextBox2 As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents RadTextBox3 As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents RadLabel3 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel2 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadPageViewPage3 As Telerik.WinControls.UI.RadPageViewPage
    ''' <summary>
    ''' Contact grid; the save handler calls its EndEdit before the binding source's, so a value
    ''' still in an open cell reaches its row before that row edit is committed.
    ''' </summary>
    Friend WithEvents RadGridView1 As Telerik.WinControls.UI.RadGridView
    ''' <summary>
    ''' This navigator carries its standard items and the Save Data button. Unless a button is assigned to one of
    ''' the navigator's item properties, it does nothing to the rows on its own.
    ''' </summary>
    Friend WithEvents Sheet1BindingNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Save button of the contact navigator. Because the field is WithEvents, the Handles clause on
    ''' the save handler follows whatever button the field holds, and assigning another button moves
    ''' the handler to it.
    ''' </summary>
    Friend WithEvents Sheet1BindingNavigatorSaveItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton12 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton13 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton14 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripTextBox2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents RadPageViewPage2 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents RadCalendar2 As Telerik.WinControls.UI.RadCalendar
    Friend WithEvents RadPageViewPage1 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPanel1 As Telerik.WinControls.UI.RadPanel
    Friend WithEvents RadSchedulerNavigator1 As Telerik.WinControls.UI.RadSchedulerNavigator
    ''' <summary>
    ''' Central scheduler control: the new-appointment and import paths add to its Appointments, the
    ''' export path reads its Appointments and Resources, and its AppointmentsChanged event drives
    ''' the write-back to the appointment table.
    ''' </summary>
    Friend WithEvents RadScheduler1 As Telerik.WinControls.UI.RadScheduler
    Friend WithEvents RadTextBox1 As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents RadButton3 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadButton4 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadLabel1 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadButton1 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadButton2 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadCalendar1 As Telerik.WinControls.UI.RadCalendar
    Friend WithEvents RadPageView1 As Telerik.WinControls.UI.RadPageView
    Friend WithEvents RadPageView2 As Telerik.WinControls.UI.RadPageView
    Friend WithEvents RadPageViewPage5 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadButton9 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadPageViewPage6 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents RadPageViewPage7 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPageViewPage8 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadLabel7 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadClock2 As Telerik.WinControls.UI.RadClock
    Friend WithEvents RadLabel8 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadClock1 As Telerik.WinControls.UI.RadClock
    Friend WithEvents RadButton10 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadLabel9 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel10 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel11 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel12 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadPanel2 As Telerik.WinControls.UI.RadPanel
    Friend WithEvents RadCalendar3 As Telerik.WinControls.UI.RadCalendar
    Friend WithEvents RadCheckBoxElement3 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadButtonElement1 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement2 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement3 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement4 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RibbonTab1 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RadRibbonBarGroup1 As Telerik.WinControls.UI.RadRibbonBarGroup
    ''' <summary>
    ''' Ribbon button that opens AppointmentEditForm and, on OK, adds the result to RadScheduler1.
    ''' </summary>
    Friend WithEvents NewAppointmentButton As Telerik.WinControls.UI.RadButtonElement
    ''' <summary>
    ''' Ribbon button that asks for a file and passes it to ImportCalendar, showing any exception in
    ''' a message box.
    ''' </summary>
    Friend WithEvents ImportButton As Telerik.WinControls.UI.RadButtonElement
    ''' <summary>
    ''' Ribbon button that asks for a target file and passes it to ExportCalendar.
    ''' </summary>
    Friend WithEvents ExportButton As Telerik.WinControls.UI.RadButtonElement
    ''' <summary>
    ''' Ribbon button that shows AboutDialog modally over this form.
    ''' </summary>
    Friend WithEvents AboutButton As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement9 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement11 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RibbonTab3 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RadRibbonBarGroup2 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement12 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement13 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement14 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement15 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement16 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement17 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RibbonTab4 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RadRibbonBarGroup3 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement19 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement20 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement21 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement22 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement23 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadRibbonBarGroup5 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement39 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement40 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement41 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement42 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement43 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement32 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement33 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement34 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement35 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement36 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement37 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement38 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadMenuItem1 As Telerik.WinControls.UI.RadMenuItem
    Friend WithEvents RadMenuSeparatorItem1 As Telerik.WinControls.UI.RadMenuSeparatorItem
    Friend WithEvents RadMenuItem2 As Telerik.WinControls.UI.RadMenuItem
    Friend WithEvents RadMenuSeparatorItem2 As Telerik.WinControls.UI.RadMenuSeparatorItem
    Friend WithEvents RadMenuItem3 As Telerik.WinControls.UI.RadMenuItem
    Friend WithEvents RadMenuSeparatorItem3 As Telerik.WinControls.UI.RadMenuSeparatorItem
    Friend WithEvents RadMenuItem6 As Telerik.WinControls.UI.RadMenuItem
    Friend WithEvents RadMenuSeparatorItem4 As Telerik.WinControls.UI.RadMenuSeparatorItem
    Friend WithEvents RadMenuItem4 As Telerik.WinControls.UI.RadMenuItem
    Friend WithEvents RadMenuSeparatorItem5 As Telerik.WinControls.UI.RadMenuSeparatorItem
    Friend WithEvents RadMenuItem5 As Telerik.WinControls.UI.RadMenuItem
    Friend WithEvents RadRibbonBar1 As Telerik.WinControls.UI.RadRibbonBar
    Friend WithEvents RadRibbonBarGroup7 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RibbonTab2 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RibbonTab5 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RibbonTab6 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RadButtonElement44 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement45 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement46 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement47 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement48 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement49 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement50 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement51 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement52 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement53 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement54 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement55 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement56 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement57 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement58 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement59 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement60 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement61 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement62 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement63 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement64 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement65 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement66 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement67 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement68 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement69 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement70 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement71 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement72 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement73 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement74 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement75 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement76 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement77 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement78 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement79 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RibbonTab8 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RibbonTab9 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RadButtonElement81 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement82 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement88 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement89 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement90 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement91 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadTBarDay As Telerik.WinControls.UI.RadTrackBarElement
    Friend WithEvents CommandBarSeparator11 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RadLabelElement7 As Telerik.WinControls.UI.RadLabelElement
    Friend WithEvents CommandBarSeparator12 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RadLabelElement2 As Telerik.WinControls.UI.RadLabelElement
    Friend WithEvents CommandBarSeparator13 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RadTBarWeek As Telerik.WinControls.UI.RadTrackBarElement
    Friend WithEvents CommandBarSeparator2 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents BindingNavigator1 As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorDeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton15 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton16 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton17 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton18 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton19 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton20 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton21 As System.Windows.Forms.ToolStripButton
    Friend WithEvents RadButtonElement80 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement83 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement84 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement92 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement93 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement94 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement95 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents CommandBarSeparator8 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RadButtonElement96 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement97 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement10 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement98 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement99 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement100 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RadTrackBarElement5 As Telerik.WinControls.UI.RadTrackBarElement
    Friend WithEvents RadButtonElement104 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement85 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement86 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement87 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadTrackBarElement1 As Telerik.WinControls.UI.RadTrackBarElement
    Friend WithEvents RadTBarMonth As Telerik.WinControls.UI.RadTrackBarElement
    Friend WithEvents RadButtonElement103 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents CommandBarSeparator1 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents RadDesktopAlert2 As Telerik.WinControls.UI.RadDesktopAlert
    Friend WithEvents RadPageViewPage9 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPdfViewer1 As Telerik.WinControls.UI.RadPdfViewer
    Friend WithEvents RadPdfViewerNavigator1 As Telerik.WinControls.UI.RadPdfViewerNavigator
    Friend WithEvents ToolStripTextBox4 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents RadButton6 As Telerik.WinControls.UI.RadButton
    Friend WithEvents RibbonTab7 As Telerik.WinControls.UI.RibbonTab
    Friend WithEvents RadRibbonBarGroup8 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement101 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement105 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement106 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement108 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement109 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadRibbonBarGroup9 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement110 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement111 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement112 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement114 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement115 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement116 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement117 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement107 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadCheckBox8 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadCheck10 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadCheckBox9 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadCheckBoxElement6 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadCheckBoxElement5 As Telerik.WinControls.UI.RadCheckBoxElement
    Friend WithEvents RadButtonElement113 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadRibbonBarGroup10 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement102 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement118 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadRibbonBarGroup11 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement121 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents DonutShape1 As Telerik.WinControls.Tests.DonutShape
    Friend WithEvents MediaShape1 As Telerik.WinControls.Tests.MediaShape
    Friend WithEvents EllipseShape1 As Telerik.WinControls.EllipseShape
    Friend WithEvents RadWaitingBar1 As Telerik.WinControls.UI.RadWaitingBar
    Friend WithEvents RadRibbonBarGroup12 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadButtonElement119 As Telerik.WinControls.UI.RadButtonElement
    ''' <summary>
    ''' Visual Basic ignores case, so this field name reads the same as the RadGridView type. It
    ''' differs from RadGridView1 only by the digit. The declarations in this class spell every Telerik type
    ''' with its full namespace, which keeps the field name out of type lookups.
    ''' </summary>
    Friend WithEvents radgridview As Telerik.WinControls.UI.RadGridView
    Friend WithEvents RadButtonElement18 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement120 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadRibbonBarButtonGroup1 As Telerik.WinControls.UI.RadRibbonBarButtonGroup
    Friend WithEvents ToolStripButton22 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RadButtonElement122 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadButtonElement123 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents RadRibbonBarGroup13 As Telerik.WinControls.UI.RadRibbonBarGroup
    Friend WithEvents RadThemeManager1 As Telerik.WinControls.RadThemeManager
    Friend WithEvents RadToggleButtonElement1 As Telerik.WinControls.UI.RadToggleButtonElement
    Friend WithEvents RadToggleButtonElement2 As Telerik.WinControls.UI.RadToggleButtonElement
    Friend WithEvents RadToggleButtonElement3 As Telerik.WinControls.UI.RadToggleButtonElement
    Friend WithEvents RadToggleButtonElement4 As Telerik.WinControls.UI.RadToggleButtonElement
    Friend WithEvents RadToggleButtonElement5 As Telerik.WinControls.UI.RadToggleButtonElement
    Friend WithEvents RadToggleButtonElement6 As Telerik.WinControls.UI.RadToggleButtonElement
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents BreezeTheme1 As Telerik.WinControls.Themes.BreezeTheme
    Friend WithEvents Office2010BlueTheme1 As Telerik.WinControls.Themes.Office2010BlueTheme
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CommandBarSeparator5 As Telerik.WinControls.UI.CommandBarSeparator
    Friend WithEvents RadLabelElement3 As Telerik.WinControls.UI.RadLabelElement
    ''' <summary>
    ''' Reads and writes SchedulerDataSet.Appointments: Fill in Load and Update on every
    ''' AppointmentsChanged event of RadScheduler1.
    ''' </summary>
    Friend WithEvents AppointmentsTableAdapter As Global.App.Data.EventStatusTableAdapter
    Friend WithEvents ResourcesTableAdapter As Global.App.Data.RecordTableAdapter
    Friend WithEvents AppointmentsResourcesTableAdapter As Global.App.Data.EventTableAdapter
    Friend WithEvents RadPageViewPage10 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPdfViewer2 As Telerik.WinControls.UI.RadPdfViewer
    Friend WithEvents RadPdfViewerNavigator2 As Telerik.WinControls.UI.RadPdfViewerNavigator
    Friend WithEvents RadPageViewPage11 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPageViewPage12 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPageViewPage13 As Telerik.WinControls.UI.RadPageViewPage
    Friend WithEvents RadPdfViewer3 As Telerik.WinControls.UI.RadPdfViewer
    Friend WithEvents RadPdfViewerNavigator3 As Telerik.WinControls.UI.RadPdfViewerNavigator
    Friend WithEvents RadPdfViewer4 As Telerik.WinControls.UI.RadPdfViewer
    Friend WithEvents RadPdfViewerNavigator4 As Telerik.WinControls.UI.RadPdfViewerNavigator
    Friend WithEvents RadPdfViewer5 As Telerik.WinControls.UI.RadPdfViewer
    Friend WithEvents RadPdfViewerNavigator5 As Telerik.WinControls.UI.RadPdfViewerNavigator
    Private _cachedState As Object
    Private _selectedItem As Object
    Private _reminders As List(Of Telerik.WinControls.UI.IRemindObject)

    ''' <summary>
    ''' Fills both data sets before the window is first shown, then attaches the extra add-row
    ''' handler. That handler is attached with AddHandler rather than a Handles clause because it
    ''' hangs on the button held by the navigator's AddNewItem property, not on a field of this
    ''' form. If that property is later given another button, the handler stays on the old one.
    ''' </summary>
    Private Sub SchedulerForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' An exception from this fill is not caught here; it ends the Load handler at this point,
        ' so the contact fill on the next line does not run.
        Me.AppointmentsTableAdapter.Fill(Me.SchedulerDataSet.Appointments)
        Me.Sheet1TableAdapter.Fill(Me.ContactsDataSet.Sheet1)
        ' Handlers of one event run in the order they were attached. The navigator attaches its
        ' own AddNew handler when a button is assigned to AddNewItem, so with that assignment made
        ' before Load, this handler runs second, after the new row already exists.
        AddHandler Me.Sheet1BindingNavigator.AddNewItem.Click, AddressOf Sheet1BindingNavigatorAddNewItem_Click
    End Sub

    ''' <summary>
    ''' Passes the whole Appointments table to the adapter on every change the scheduler reports, so
    ''' edits reach the store without a separate save step.
    ''' </summary>
    Private Sub RadScheduler1_AppointmentsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadScheduler1.AppointmentsChanged
        Me.AppointmentsTableAdapter.Update(Me.SchedulerDataSet.Appointments)
    End Sub

    ''' <summary>
    ''' Saves the contact edits, and the order of the steps matters. Validate runs the focused
    ''' control's validation. The grid's EndEdit pushes the open cell value into its row. The
    ''' binding source's EndEdit commits that row edit to the table, and only then does UpdateAll
    ''' see the row as changed. Swapping the middle steps would leave the last typed value out of
    ''' the write.
    ''' </summary>
    Private Sub Sheet1BindingNavigatorSaveItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Sheet1BindingNavigatorSaveItem.Click
        Me.Validate()
        ' Validate commits the grid's open cell edit on .NET; Mono's does not, so the grid ends it here.
        Me.RadGridView1.EndEdit()
        Me.Sheet1BindingSource.EndEdit()
        Me.TableAdapterManager.UpdateAll(Me.ContactsDataSet)
        ' Refreshes the bound controls from the table after the write; False tells the binding
        ' source the column layout is unchanged, so only values are reread.
        Me.Sheet1BindingSource.ResetBindings(False)
    End Sub

    ' Runs after the navigator's own AddNew, which under Mono may leave the old row current. Mono's DataView reports
    ' a row added through AddNew twice (at AddNew and when it is committed), so the grid would hold a row that no
    ' data row stands behind: the new row is made current and committed here at once, and the reset brings the grid
    ' back to the table's rows.
    Private Sub Sheet1BindingNavigatorAddNewItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' After the navigator's AddNew the new row is last in the list, so Count - 1 selects it:
        ' with five rows, AddNew makes Count six and Position becomes five.
        Me.Sheet1BindingSource.Position = Me.Sheet1BindingSource.Count - 1
        ' Ends the pending AddNew so the new row becomes a committed row of Sheet1 rather than a
        ' provisional one that a later CancelEdit would drop.
        Me.Sheet1BindingSource.EndEdit()
        ' False keeps the column layout, so only the rows and their values are reread.
        Me.Sheet1BindingSource.ResetBindings(False)
    End Sub

    ''' <summary>
    ''' Shows the edit form modally and, on OK only, builds an EventBase from its fields and adds it
    ''' to the scheduler; Cancel or closing the form adds nothing. Using disposes the form after
    ''' ShowDialog returns, which a modal form needs because closing it does not dispose it.
    ''' </summary>
    Private Sub NewAppointmentButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NewAppointmentButton.Click
        ' The edit form has no end box (GetEventEnd gives Nothing): the appointment then lasts an hour.
        Using editor As New AppointmentEditForm()
            If editor.ShowDialog(Me) = DialogResult.OK Then
                Dim appointment As New EventBase()
                ' Subject, description and location are copied exactly as the form returns them,
                ' with no trimming or check for empty text.
                appointment.Text = editor.GetEventSubject()
                appointment.Description = editor.GetEventDescription()
                appointment.Location = editor.GetEventLocation()
                Dim start, finish As Date
                ' Date.TryParse reads the text by the current culture's date format. Text it
                ' cannot parse, or Nothing, gives the current time as the start instead of an
                ' error.
                If Not Date.TryParse(editor.GetEventStart(), start) Then start = Date.Now
                ' An end that does not parse falls back to one hour after the start. A start
                ' parsed as 9:30 gives an end of 10:30, and when the start itself fell back to the
                ' current time, the end is an hour from now.
                If Not Date.TryParse(editor.GetEventEnd(), finish) Then finish = start.AddHours(1)
                appointment.BeginDate = start
                appointment.EndDate = finish
                RadScheduler1.Appointments.Add(appointment)
                ' Set after the add, so the scheduler's view moves to begin at the appointment
                ' just created.
                RadScheduler1.StartDate = start
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Lets the user pick a file and imports it. Any exception while reading or importing is shown
    ''' in a message box rather than leaving the handler.
    ''' </summary>
    Private Sub ImportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportButton.Click
        Using dialog As New OpenFileDialog()
            ' The filter holds description and pattern pairs separated by bars. There are two
            ' pairs here, .ics files and all files, and the first is the default choice, so any
            ' file can still be picked.
            dialog.Filter = "iCalendar files (*.ics)|*.ics|All files (*.*)|*.*"
            ' A cancelled dialog skips the import entirely.
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Try
                    ImportCalendar(dialog.FileName)
                Catch ex As Exception
                    ' The exception's Message is shown with this form as owner, so the box stays
                    ' above it, and the handler then returns normally.
                    MessageBox.Show(Me, ex.Message, "Import", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the scheduler's appointments to a chosen file. The filter has a single pair, so only
    ''' the .ics choice is offered. Unlike the import path, an exception from ExportCalendar is not
    ''' caught in this handler.
    ''' </summary>
    Private Sub ExportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportButton.Click
        Using dialog As New SaveFileDialog()
            dialog.Filter = "iCalendar files (*.ics)|*.ics"
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                ExportCalendar(dialog.FileName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Shows AboutDialog modally with this form as owner and disposes it once it closes.
    ''' </summary>
    Private Sub AboutButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutButton.Click
        Using about As New AboutDialog()
            about.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Adds the appointments of an iCalendar file; a file that fails to import adds none.</summary>
    Friend Sub ImportCalendar(ByVal fileName As String)
        ' Imported appointments are gathered in this list first and added to the scheduler only
        ' after Import returns. An exception from reading or parsing therefore leaves the
        ' scheduler as it was.
        Dim appointments As New List(Of IEvent)
        Dim importer As New CalendarImporter()
        ' ReadAllText loads the whole file as one string, detecting the encoding from a byte order
        ' mark and reading UTF-8 otherwise. A missing or unreadable file throws here, before the
        ' importer runs.
        importer.Import(System.IO.File.ReadAllText(fileName), appointments)
        ' If the importer puts no items in the list, this loop does nothing and the scheduler is
        ' unchanged.
        For Each appointment As IEvent In appointments
            RadScheduler1.Appointments.Add(appointment)
        Next
    End Sub

    ''' <summary>Writes the scheduler's appointments to an iCalendar file.</summary>
    Friend Sub ExportCalendar(ByVal fileName As String)
        ' The exporter is built over the scheduler's Resources and then given its Appointments, so
        ' both come from the same control at the moment of export.
        Dim exporter As New CalendarExporter(RadScheduler1.Resources)
        ' WriteAllText creates the file or replaces an existing one, writing the exported text as
        ' UTF-8 without a byte order mark.
        System.IO.File.WriteAllText(fileName, exporter.Export(RadScheduler1.Appointments))
    End Sub
End Class
End Namespace
