' Fills the about dialog's caption and labels from the application's assembly metadata when the
' form loads.
Namespace About
Public NotInheritable Class AboutDialog

    Private Sub AboutDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim title As String
        If My.Application.Info.Title <> "" Then
            title = My.Application.Info.Title
        Else
            ' With an empty title attribute, the assembly name minus any extension becomes the
            ' displayed title.
            title = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", title)
        Me.ApplicationTitle.Text = title
        Me.Version.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.Copyright.Text = My.Application.Info.Copyright
    End Sub

End Class
End Namespace
