Imports Brarevia.NetExplorerBar

''' <summary>
''' Shows controls on real forms under Xvfb. The bar's licence check shows its notice modally the
''' first time a bar is entered; a timer closes it and counts how often it was shown. Exceptions
''' raised while painting are kept in PaintErrors.
''' </summary>
Friend Module TestHost
    Friend NoticesShown As Integer
    Friend NoticeText As String
    Friend ReadOnly PaintErrors As New List(Of Exception)
    Private WithEvents NoticeCloser As Timer

    Friend Function ShowForm(ByVal ParamArray controls() As Control) As Form
        If NoticeCloser Is Nothing Then
            NoticeCloser = New Timer With {.Interval = 50}
            NoticeCloser.Start()
            ' Without a handler, Mono ends the application on an exception in a paint.
            AddHandler Application.ThreadException, Sub(s, e) PaintErrors.Add(e.Exception)
        End If
        Dim f As New Form With {.ClientSize = New Size(300, 400), .StartPosition = FormStartPosition.Manual}
        f.Controls.AddRange(controls)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Private Sub NoticeCloser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles NoticeCloser.Tick
        For Each f As Form In Application.OpenForms
            Dim notice As App.Toggles.AboutForm = TryCast(f, App.Toggles.AboutForm)
            If notice IsNot Nothing AndAlso notice.Modal Then
                NoticesShown += 1
                NoticeText = notice.VersionLabel.Text
                notice.OkButton.PerformClick()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>The middle of a group's title or of an item, as the bar hit-tests them.</summary>
    Friend Function PointOf(ByVal bar As ExplorerBar, ByVal target As Object) As Point
        Dim hits As New List(Of Integer)
        For y As Integer = 0 To bar.Height - 1
            Dim pt As New Point(40, y)
            If TypeOf target Is ExplorerBarGroup AndAlso CType(target, ExplorerBarGroup).IsPointInTitle(pt) Then hits.Add(y)
            If TypeOf target Is ExplorerBarItem AndAlso CType(target, ExplorerBarItem).ContainsPoint(pt) Then hits.Add(y)
        Next
        If hits.Count = 0 Then Throw New InvalidOperationException("not on the bar")
        Return New Point(40, (hits.First() + hits.Last()) \ 2)
    End Function
End Module

''' <summary>A bar that a test clicks as the mouse would.</summary>
Friend Class ClickableBar
    Inherits ExplorerBar

    Friend Sub ClickAt(ByVal pt As Point)
        OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, pt.X, pt.Y, 0))
        OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0))
        OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0))
    End Sub

    Friend Function Mnemonic(ByVal c As Char) As Boolean
        Return ProcessMnemonic(c)
    End Function

    Friend Sub Wheel(ByVal delta As Integer)
        OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, 40, 40, delta))
    End Sub

    Friend Sub ClickOn(ByVal target As Object)
        ClickAt(PointOf(Me, target))
    End Sub
End Class

''' <summary>A scroll bar that a test presses and drags as the mouse would.</summary>
Friend Class PressableScrollBar
    Inherits ScrollBar

    Friend Sub Press(ByVal x As Integer, ByVal y As Integer)
        OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Friend Sub Drag(ByVal x As Integer, ByVal fromY As Integer, ByVal toY As Integer)
        OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, fromY, 0))
        OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x, toY, 0))
        OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, toY, 0))
    End Sub

    Friend Sub Wheel(ByVal delta As Integer)
        OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, 5, 5, delta))
    End Sub
End Class
