Namespace Brarevia.NetExplorerBar

    ''' <summary>
    ''' Represents the method that handles the ItemClick event.
    ''' </summary>
    Public Delegate Sub ItemClickEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

End Namespace
