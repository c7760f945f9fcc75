Namespace ExplorerBarHost
''' <summary>
''' Stand-in for the assembly's packed message strings. The real table is hidden from readers and
''' is not decoded here, so every number reads as an empty string.
''' </summary>
Friend NotInheritable Class PackedStrings

  Private Sub New()
  End Sub

  Friend Shared Function ReadString(ByVal index As Integer) As String
    Return String.Empty
  End Function

End Class
End Namespace
