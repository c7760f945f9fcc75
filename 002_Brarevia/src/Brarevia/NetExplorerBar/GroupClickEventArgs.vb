Namespace Brarevia.NetExplorerBar
''' <summary>
''' Provides information about a specific event.
''' </summary>
''' <remarks>
''' This class is used for the click event of the <see cref="ExplorerBar"></see> class
''' when the user clicks with the mouse or the return key on a group. See the <see cref="ExplorerBar.GroupClick"></see>
''' event.
''' </remarks>
Public Class GroupClickEventArgs
    Inherits ClickBaseEventArgs
    Implements IDisposable

#Region "Privat Members"

    ''' <summary>
    ''' Reference to the clicked group
    ''' </summary>
    Private _oGroup As ExplorerBarGroup = Nothing
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="GroupClickEventArgs"></see> class.
    ''' </summary>
    ''' <param name="oGroup">The clicked <see cref="ExplorerBarGroup"></see>.</param>
    ''' <param name="oButtons"><see cref="MouseButtons"></see> constant that indicates which mouse button was pressed.</param>
    ''' <param name="location">The location of the mouse during the generating mouse event.</param>
    Public Sub New(ByVal oGroup As ExplorerBarGroup, ByVal oButtons As MouseButtons, ByVal location As Point)
        ' Buttons and location go to the base class. The group is stored exactly as passed,
        ' including Nothing.
        MyBase.New(oButtons, location)
        _oGroup = oGroup
    End Sub

    ''' <summary>
    ''' Releases the reference to the clicked group.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

        ' Dispose only drops the reference and does not dispose the group itself. After this,
        ' Group returns Nothing.
        If Not _oGroup Is Nothing Then
            _oGroup = Nothing
        End If

        System.GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets the clicked <see cref="ExplorerBarGroup"></see>.
    ''' </summary>
    Public ReadOnly Property Group() As ExplorerBarGroup
        Get
            ' This is Nothing once Dispose has run.
            Return _oGroup
        End Get
    End Property

#End Region

End Class
End Namespace
