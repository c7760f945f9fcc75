''' <summary>
''' Stand-in for the assembly's hidden-string reader. The real strings are hidden from readers and
''' are not decoded here: each call returns its argument's own text, so no comparison against a
''' hidden name ever matches.
''' </summary>
Friend NotInheritable Class a

  Private Sub New()
  End Sub

  Friend Shared Function k(ByVal s As String) As String
    Return s
  End Function

End Class
