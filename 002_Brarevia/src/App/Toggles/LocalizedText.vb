Namespace App.Toggles
''' <summary>
''' Stand-in for the assembly's localized resource names. The real table is hidden from readers and
''' is not decoded here, so every number reads as an empty string.
''' </summary>
Friend NotInheritable Class LocalizedText

    Private Sub New()
    End Sub

    Friend Shared Function GetString(ByVal index As Integer) As String
        Return String.Empty
    End Function

End Class
End Namespace
