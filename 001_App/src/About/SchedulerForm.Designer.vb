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
        Me.RadButtonElement5 = New Telerik.WinControls.UI.RadButtonElement()
        Me.RadButtonElement6 = New Telerik.WinControls.UI.RadButtonElement()
        Me.RadButtonElement7 = New Telerik.WinControls.UI.RadButtonElement()
        Me.RadButtonElement31 = New Telerik.WinControls.UI.RadButtonElement()
        Me.RadPageView1 = New Telerik.WinControls.UI.RadPageView()
        Me.RadPageViewPage1 = New Telerik.WinControls.UI.RadPageViewPage()
        Me.RadSchedulerNavigator1 = New Telerik.WinControls.UI.RadSchedulerNavigator()
        Me.RadScheduler1 = New Telerik.WinControls.UI.RadScheduler()
        Me.RadRibbonBar1.SuspendLayout()
        Me.RibbonTab1.SuspendLayout()
        Me.RadPageView1.SuspendLayout()
        Me.RadPageViewPage1.SuspendLayout()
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
        Me.RadRibbonBarGroup1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RadButtonElement5, Me.RadButtonElement6, Me.RadButtonElement7, Me.RadButtonElement31})
        Me.RadRibbonBarGroup1.Name = "RadRibbonBarGroup1"
        Me.RadRibbonBarGroup1.Text = "Calendar"
        '
        'RadButtonElement5
        '
        Me.RadButtonElement5.Name = "RadButtonElement5"
        Me.RadButtonElement5.Text = "New Appointment"
        '
        'RadButtonElement6
        '
        Me.RadButtonElement6.Name = "RadButtonElement6"
        Me.RadButtonElement6.Text = "Import"
        '
        'RadButtonElement7
        '
        Me.RadButtonElement7.Name = "RadButtonElement7"
        Me.RadButtonElement7.Text = "Export"
        '
        'RadButtonElement31
        '
        Me.RadButtonElement31.Name = "RadButtonElement31"
        Me.RadButtonElement31.Text = "About"
        '
        'RadPageView1
        '
        Me.RadPageView1.Controls.Add(Me.RadPageViewPage1)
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
        Me.RadScheduler1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RadScheduler1.Name = "RadScheduler1"
        Me.RadScheduler1.TabIndex = 1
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
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
