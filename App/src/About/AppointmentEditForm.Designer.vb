Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppointmentEditForm
    Inherits Telerik.WinControls.UI.RadForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.radTextBoxDescription = New Telerik.WinControls.UI.RadTextBox
        Me.okRadButton = New Telerik.WinControls.UI.RadButton
        Me.RadLabel2 = New Telerik.WinControls.UI.RadLabel
        Me.RadLabel1 = New Telerik.WinControls.UI.RadLabel
        Me.RadLabel3 = New Telerik.WinControls.UI.RadLabel
        Me.radTextBoxTitle = New Telerik.WinControls.UI.RadTextBox
        Me.radTextBoxNotes = New Telerik.WinControls.UI.RadTextBox
        Me.radTextBoxStart = New Telerik.WinControls.UI.RadTextBox
        CType(Me.radTextBoxDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.okRadButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RadLabel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RadLabel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RadLabel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.radTextBoxTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.radTextBoxNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.radTextBoxStart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'radTextBoxDescription
        '
        Me.radTextBoxDescription.Location = New System.Drawing.Point(87, 65)
        Me.radTextBoxDescription.Multiline = True
        Me.radTextBoxDescription.Name = "radTextBoxDescription"
        Me.radTextBoxDescription.Size = New System.Drawing.Size(225, 24)
        Me.radTextBoxDescription.TabIndex = 0
        '
        'okRadButton
        '
        Me.okRadButton.Location = New System.Drawing.Point(192, 310)
        Me.okRadButton.Name = "okRadButton"
        Me.okRadButton.Size = New System.Drawing.Size(81, 21)
        Me.okRadButton.TabIndex = 1
        Me.okRadButton.Text = "&OK"
        '
        'RadLabel2
        '
        Me.RadLabel2.Location = New System.Drawing.Point(9, 65)
        Me.RadLabel2.Name = "RadLabel2"
        '
        '
        '
        Me.RadLabel2.RootElement.StringAlignment = System.Drawing.StringAlignment.Near
        Me.RadLabel2.Size = New System.Drawing.Size(72, 18)
        Me.RadLabel2.TabIndex = 3
        Me.RadLabel2.Text = "Description"
        '
        'RadLabel1
        '
        Me.RadLabel1.Location = New System.Drawing.Point(9, 35)
        Me.RadLabel1.Name = "RadLabel1"
        Me.RadLabel1.Size = New System.Drawing.Size(25, 18)
        Me.RadLabel1.TabIndex = 4
        Me.RadLabel1.Text = "Title"
        '
        'RadLabel3
        '
        Me.RadLabel3.Location = New System.Drawing.Point(9, 170)
        Me.RadLabel3.Name = "RadLabel3"
        Me.RadLabel3.Size = New System.Drawing.Size(35, 18)
        Me.RadLabel3.TabIndex = 5
        Me.RadLabel3.Text = "Notes"
        '
        'radTextBoxTitle
        '
        Me.radTextBoxTitle.Location = New System.Drawing.Point(87, 35)
        Me.radTextBoxTitle.Name = "radTextBoxTitle"
        Me.radTextBoxTitle.Size = New System.Drawing.Size(225, 20)
        Me.radTextBoxTitle.TabIndex = 6
        '
        'radTextBoxNotes
        '
        Me.radTextBoxNotes.Location = New System.Drawing.Point(87, 170)
        Me.radTextBoxNotes.Multiline = True
        Me.radTextBoxNotes.Name = "radTextBoxNotes"
        Me.radTextBoxNotes.Size = New System.Drawing.Size(225, 50)
        Me.radTextBoxNotes.TabIndex = 7
        '
        'radTextBoxStart
        '
        Me.radTextBoxStart.Location = New System.Drawing.Point(87, 98)
        Me.radTextBoxStart.Multiline = True
        Me.radTextBoxStart.Name = "radTextBoxStart"
        Me.radTextBoxStart.Size = New System.Drawing.Size(225, 50)
        Me.radTextBoxStart.TabIndex = 8
        '
        'NewForm
        '
        Me.ClientSize = New System.Drawing.Size(322, 345)
        Me.Controls.Add(Me.radTextBoxStart)
        Me.Controls.Add(Me.radTextBoxNotes)
        Me.Controls.Add(Me.radTextBoxTitle)
        Me.Controls.Add(Me.RadLabel3)
        Me.Controls.Add(Me.RadLabel1)
        Me.Controls.Add(Me.RadLabel2)
        Me.Controls.Add(Me.okRadButton)
        Me.Controls.Add(Me.radTextBoxDescription)
        Me.Name = "NewForm"
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        CType(Me.radTextBoxDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.okRadButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RadLabel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RadLabel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RadLabel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.radTextBoxTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.radTextBoxNotes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.radTextBoxStart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents radTextBoxDescription As Telerik.WinControls.UI.RadTextBox
    Private WithEvents okRadButton As Telerik.WinControls.UI.RadButton
    Friend WithEvents RadLabel2 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel1 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents RadLabel3 As Telerik.WinControls.UI.RadLabel
    Friend WithEvents radTextBoxTitle As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents radTextBoxNotes As Telerik.WinControls.UI.RadTextBox
    Friend WithEvents radTextBoxStart As Telerik.WinControls.UI.RadTextBox
End Class
End Namespace
