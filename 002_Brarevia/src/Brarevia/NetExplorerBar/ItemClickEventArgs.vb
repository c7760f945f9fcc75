Namespace Brarevia.NetExplorerBar

''' <summary>
''' Provides information about a specific event.
''' </summary>
''' <remarks>
''' This class is used for the click event of the <see cref="ExplorerBar"></see> class
''' if a user clicks an item with the mouse or the return key. See <see cref="ExplorerBar.ItemClick"></see>.
''' </remarks>
Public Class ItemClickEventArgs
    Inherits ClickBaseEventArgs
    Implements System.IDisposable

#Region "Private Members"

    ''' <summary>
    ''' Reference to the item of the generated event.
    ''' </summary>
    Private _oItem As ExplorerBarItem = Nothing
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ItemClickEventArgs"></see> class.
    ''' </summary>
    ''' <param name="oItem">The <see cref="ExplorerBarItem"></see> of the generated event.</param>
    ''' <param name="oButtons">One of the <see cref="MouseButtons"></see> values that indicates
    ''' which mouse button was pressed.</param>
    ''' <param name="oLocation">The location of the mouse during the generating mouse event.</param>
    Public Sub New(ByVal oitem As ExplorerBarItem, ByVal oButtons As MouseButtons, ByVal oLocation As Point)
        ' The base class takes the buttons and location. The item is kept as passed, even when
        ' Nothing.
        MyBase.New(oButtons, oLocation)
        _oItem = oitem
    End Sub

    ''' <summary>
    ''' Releases the reference to the item.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Only the reference is cleared here; the item is left untouched. After Dispose, Item
        ' yields Nothing.
        If Not _oItem Is Nothing Then
            _oItem = Nothing
        End If

        System.GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets an <see cref="ExplorerBarItem"></see> reference to the item causing the event.
    ''' </summary>
    Public ReadOnly Property Item() As ExplorerBarItem
        Get
            ' This returns Nothing after Dispose.
            Return _oItem
        End Get
    End Property

#End Region

End Class
End Namespace
