Namespace Brarevia.NetExplorerBar

    ''' <summary>
    ''' Represents the method that handles the GroupClick event.
    ''' </summary>
    Public Delegate Sub GroupClickEventHandler(ByVal sender As Object, ByVal e As GroupClickEventArgs)

End Namespace
