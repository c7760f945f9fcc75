Imports Brarevia.NetExplorerBar

''' <summary>
''' Shows controls on real forms under Xvfb. The bar's licence check shows its notice modally the
''' first time a bar is entered; a timer closes it and counts how often it was shown.
''' </summary>
Friend Module TestHost
    Friend NoticesShown As Integer
    Private WithEvents NoticeCloser As Timer

    Friend Function ShowForm(ByVal ParamArray controls() As Control) As Form
        If NoticeCloser Is Nothing Then
            NoticeCloser = New Timer With {.Interval = 50}
            NoticeCloser.Start()
        End If
        Dim f As New Form With {.ClientSize = New Size(300, 400), .StartPosition = FormStartPosition.Manual}
        f.Controls.AddRange(controls)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Private Sub NoticeCloser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles NoticeCloser.Tick
        For Each f As Form In Application.OpenForms
            If TypeOf f Is App.Toggles.AboutForm Then
                NoticesShown += 1
                CType(f, App.Toggles.AboutForm).OkButton.PerformClick()
                Exit For
            End If
        Next
    End Sub
End Module
