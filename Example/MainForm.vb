Public Class MainForm
    Inherits Form

    Public Shared Sub Main()
        Application.Run(New MainForm())
    End Sub
End Class
