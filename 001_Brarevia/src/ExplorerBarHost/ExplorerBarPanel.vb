Namespace ExplorerBarHost
Partial Friend Class ExplorerBarPanel
  Inherits System.Windows.Forms.UserControl

#Region "Private Declarations"
  Private m_oExplorerBar As Brarevia.NetExplorerBar.ExplorerBar
#End Region

#Region "Constructors"

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Public Sub New(ByVal oExplorerBar As Brarevia.NetExplorerBar.ExplorerBar)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    Me.m_oExplorerBar = oExplorerBar

  End Sub

#End Region

#Region "Private Methods"
  Private Sub BaseControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    'make certain that the explorer bar no longer has a reference the control...
    If Me.m_oExplorerBar Is Nothing = False Then
      ' Once this reference is cleared, later key and focus events no longer reach the bar.
      Me.m_oExplorerBar = Nothing
    End If
  End Sub
#End Region

#Region "overrides"
  Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

    If Me.m_oExplorerBar Is Nothing = False Then
      Dim bHandled As Boolean = False
      Dim iX As Integer = keyData
      Dim eKey As Keys

      'check to see if this is a shift+tab...
      iX = iX And Not Keys.Shift And Not Keys.ShiftKey

      eKey = CType(iX, Keys)
      Select Case eKey
        ' Claiming the arrows as input keys makes them arrive at OnKeyDown instead of moving focus
        ' to another control.
        Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
          bHandled = True
        Case Else
          bHandled = MyBase.IsInputKey(keyData)
      End Select

      Return bHandled

    End If

    ' Without a bar, no key counts as input, so the form's normal focus navigation applies.
    Return False

  End Function

  ' Tab and Return are handled here: Mono asks IsInputKey twice per key press, ProcessDialogKey once.
  Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
    Select Case keyData
      Case Keys.Tab, Keys.Tab Or Keys.Shift, Keys.Return
        If Me.m_oExplorerBar Is Nothing = False AndAlso Me.m_oExplorerBar.ProcessNavigationKey(Me, keyData) Then Return True
    End Select
    Return MyBase.ProcessDialogKey(keyData)
  End Function

  Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
    MyBase.OnGotFocus(e)

    If Me.m_oExplorerBar Is Nothing = False Then
      ' Gaining focus is reported to the bar, which picks the element to focus.
      Me.m_oExplorerBar.HandleHostFocus(Me)
    End If

  End Sub

  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    MyBase.OnKeyDown(e)
    If Me.m_oExplorerBar Is Nothing = False Then
      ' Only Up and Down among the arrows are forwarded here. Left and Right are accepted as input
      ' keys but are not passed on.
      Select Case e.KeyCode
        Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home, _
             Keys.Up, Keys.Down
          Me.m_oExplorerBar.HandleHostKeyDown(Me, e)
      End Select
    End If
  End Sub

#End Region

End Class
End Namespace
