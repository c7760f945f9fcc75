Namespace Brarevia.NetExplorerBar
''' <summary>
''' Dispose only drops references. It never disposes the Graphics or Font, so whoever created them
''' still owns them and must dispose them.
''' </summary>
Public Class MeasureItemParams : Implements IDisposable

#Region "Private Declarations"
  ''' <summary>
  ''' These references are borrowed from whoever built the parameters. Dispose sets both to Nothing,
  ''' so the Graphics and DefaultFont properties read Nothing once it has run.
  ''' </summary>
  Private m_oGraphics As Graphics
  Private m_fDefaultFont As Font
  ''' <summary>
  ''' There are two widths, one with the scroll bar shown and one without. The item being measured
  ''' can use whichever fits the bar's present layout.
  ''' </summary>
  Private m_iWidthWithoutScroll As Integer
  Private m_iWidthWithScroll As Integer
  Private m_bDrawGroupsBackground As Boolean
#End Region

#Region "Constructors"

  ''' <summary>
  ''' The constructor is Friend, so only this assembly creates these parameters. Each value is set
  ''' here once, and the read-only properties expose it unchanged.
  ''' </summary>
  Friend Sub New(ByVal oGraphics As Graphics, _
                 ByVal fDefaultFont As Font, _
                 ByVal iWidthWithoutScroll As Integer, _
                 ByVal iWidthWithScroll As Integer, _
                 ByVal bDrawGroupsBackground As Boolean)
    Me.m_oGraphics = oGraphics
    Me.m_fDefaultFont = fDefaultFont
    Me.m_iWidthWithoutScroll = iWidthWithoutScroll
    Me.m_iWidthWithScroll = iWidthWithScroll
    Me.m_bDrawGroupsBackground = bDrawGroupsBackground
  End Sub

#End Region

#Region "Public Properties"
  Public ReadOnly Property Graphics() As Graphics
    Get
      Return Me.m_oGraphics
    End Get
  End Property
  Public ReadOnly Property DefaultFont() As Font
    Get
      Return Me.m_fDefaultFont
    End Get
  End Property
  Public ReadOnly Property WidthWithoutScroll() As Integer
    Get
      Return Me.m_iWidthWithoutScroll
    End Get
  End Property
  Public ReadOnly Property WidthWithScroll() As Integer
    Get
      Return Me.m_iWidthWithScroll
    End Get
  End Property
  Public ReadOnly Property DrawGroupsBackground() As Boolean
    Get
      Return Me.m_bDrawGroupsBackground
    End Get
  End Property
#End Region

#Region "IDisposable Implementation"
  ''' <summary>
  ''' Dispose clears only the two object references. The widths and the flag keep their values and
  ''' stay readable after disposal.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.m_oGraphics = Nothing
    Me.m_fDefaultFont = Nothing
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
End Namespace
