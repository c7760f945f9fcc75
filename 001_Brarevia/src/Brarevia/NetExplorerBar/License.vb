Namespace Brarevia.NetExplorerBar
''' <summary>
''' The licence check that the bar and its scroll bar run when they are entered. No licence key
''' exists for this copy, so the check always finds it unlicensed and shows the licence notice,
''' once per run.
''' </summary>
Friend NotInheritable Class License

  Private Shared m_bReviewed As Boolean = False

  Private Sub New()
  End Sub

  Friend Shared Sub ReviewLicense()
    If m_bReviewed Then Exit Sub
    m_bReviewed = True
    Using notice As New App.Toggles.AboutForm
      notice.ShowDialog()
    End Using
  End Sub

End Class
End Namespace
