' Forwards mouse-wheel messages to an ExplorerBar when the cursor is over the bar but the bar does
' not hold focus, so the bar receives wheel input without first being clicked. The constructor
' stores the bar and registers the instance as an application message filter, after which
' PreFilterMessage sees messages from the application's message loop before they are dispatched.
' Dispose removes the filter and drops the bar reference.
Namespace App.Toggles
Friend Class ExplorerBarMessageFilter
    Implements IDisposable, System.Windows.Forms.IMessageFilter


#Region "Private Constants"

    ''' <summary>
    ''' Windows message id of WM_MOUSEWHEEL (0x020A).
    ''' </summary>
    Private Const WM_MOUSEWHEEL As Integer = 522

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Reference to the <see cref="ExplorerBar"></see>, which we are monitoring
    ''' </summary>
    Private _Bar As Brarevia.NetExplorerBar.ExplorerBar = Nothing

#End Region

#Region "Public Methods"

    Public Sub New(ByVal explorerBar As Brarevia.NetExplorerBar.ExplorerBar)

        _Bar = explorerBar
        ' Add this class to filter for system messages
        System.Windows.Forms.Application.AddMessageFilter(Me)

    End Sub

    ''' <summary>
    ''' Filters out a message before it is dispatched.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage

        ' Only acts when the bar exists and is visible but not focused; a focused bar already gets
        ' the wheel message directly.
        If (m.Msg = WM_MOUSEWHEEL AndAlso _Bar IsNot Nothing AndAlso _Bar.Visible AndAlso Not _Bar.ContainsFocus) Then
            Dim f As Form = _Bar.FindForm()
            ' The bar's form must be the foreground window, so wheel input over an inactive window
            ' is left alone.
            If f IsNot Nothing AndAlso f.Visible AndAlso f.Handle = GetForegroundWindow() Then
                Dim rect As New Rectangle(Point.Empty, _Bar.Size)
                ' Converts the bar's client rectangle to screen coordinates so it can be compared
                ' with Cursor.Position.
                rect = _Bar.RectangleToScreen(rect)
                If (rect.Contains(Cursor.Position)) Then
                    ' Resends the message synchronously with its original parameters; returning
                    ' True suppresses the original dispatch, and otherwise the function returns
                    ' its default False.
                    SendMessage(_Bar.Handle, m.Msg, m.WParam, m.LParam)
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Clean up any resources being used. 
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose_()

        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used. 
    ''' </summary>
    Private Sub Dispose_()
        ' The null check means the filter is removed only once, even if Dispose is called
        ' repeatedly.
        If Not _Bar Is Nothing Then
            System.Windows.Forms.Application.RemoveMessageFilter(Me)
            _Bar = Nothing
        End If
    End Sub

#End Region

#Region "Private Methods"

    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    End Function

    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="GetForegroundWindow", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Shared Function GetForegroundWindow() As System.IntPtr

    End Function

#End Region

End Class
End Namespace
