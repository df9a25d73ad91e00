''' <summary>
''' A NavA filling a form; the status line shows the file chosen with a click and with a
''' double-click.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private WithEvents Navigator As New FileNavigator.NavA
    Private Status As New Label

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "FileNavigator example"
        ClientSize = New Size(760, 480)
        Status.Dock = DockStyle.Bottom
        Status.Height = 20
        Navigator.Dock = DockStyle.Fill
        Controls.Add(Navigator)
        Controls.Add(Status)
    End Sub

    Private Sub Navigator_FileSelectionChanged(ByVal strPath As String) Handles Navigator.FileSelectionChanged
        Status.Text = "Selected: " & strPath
    End Sub

    Private Sub Navigator_FileSelected(ByVal strPath As String) Handles Navigator.FileSelected
        Status.Text = "Opened: " & strPath
        Text = "FileNavigator example - " & strPath
    End Sub
End Class
