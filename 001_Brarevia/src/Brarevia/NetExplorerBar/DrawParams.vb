Imports System.Drawing.Bitmap
Imports System.Drawing.Font
Imports System.Drawing.Graphics

Namespace Brarevia.NetExplorerBar
''' <summary>
''' Dispose only drops references. It never disposes the Graphics, Font or Bitmap, so whoever
''' created them still owns them and must dispose them.
''' </summary>
Public Class DrawParams : Implements IDisposable

#Region "Private Declarations"
  Private m_bmpAnimation As Bitmap
  Private m_fDefaultFont As Font
  Private m_bDrawGroupBackground As Boolean
  Private m_oGraphics As Graphics
  Private m_bRightToLeft As Boolean
  Private m_bScrollShowing As Boolean
  Private m_bShowFocusCues As Boolean
  Private m_bShowKeyboardCues As Boolean
  Private m_iTop As Integer
  Private m_iWidthWithoutScroll As Integer
  Private m_iWidthWithScroll As Integer
#End Region

#Region "Constructors"

  ''' <summary>
  ''' Initializes a new instance of the <see cref="DrawParams"/> class.
  ''' </summary>
  ''' <param name="oGraphics">The graphics.</param>
  ''' <param name="fDefaultFont">The default font.</param>
  ''' <param name="iWidthWithoutScroll">The width without the scrollbar.</param>
  ''' <param name="iWidthWithScroll">The width with the scrollbar showing.</param>
  ''' <param name="bScrollShowing">if set to <c>true</c> [b scroll showing].</param>
  ''' <param name="bDrawGroupsBackground">if set to <c>true</c> [b draw groups background].</param>
  ''' <param name="bRightToLeft">if set to <c>true</c> [b right to left].</param>
  ''' <param name="iTop">The top.</param>
  ''' <param name="bmpAnimation">The BMP animation.</param>
  ''' <param name="bShowFocusCues">if set to <c>true</c> [b show focus cues].</param>
  ''' <param name="bShowKeyboardCues">if set to <c>true</c> [b show keyboard cues].</param>
  Friend Sub New(ByVal oGraphics As Graphics, _
                 ByVal fDefaultFont As Font, _
                 ByVal iWidthWithoutScroll As Integer, _
                 ByVal iWidthWithScroll As Integer, _
                 ByVal bScrollShowing As Boolean, _
                 ByVal bDrawGroupsBackground As Boolean, _
                 ByVal bRightToLeft As Boolean, _
                 ByVal iTop As Integer, _
                 ByVal bmpAnimation As Bitmap, _
                 ByVal bShowFocusCues As Boolean, _
                 ByVal bShowKeyboardCues As Boolean)
    ' The parameter order differs from this assignment order. bScrollShowing comes before
    ' bDrawGroupsBackground, and iTop comes after the flags, so match arguments by name when
    ' calling.
    Me.m_bmpAnimation = bmpAnimation
    Me.m_fDefaultFont = fDefaultFont
    Me.m_bDrawGroupBackground = bDrawGroupsBackground
    Me.m_oGraphics = oGraphics
    Me.m_bRightToLeft = bRightToLeft
    Me.m_bScrollShowing = bScrollShowing
    Me.m_bShowFocusCues = bShowFocusCues
    Me.m_bShowKeyboardCues = bShowKeyboardCues
    Me.m_iTop = iTop
    Me.m_iWidthWithScroll = iWidthWithScroll
    Me.m_iWidthWithoutScroll = iWidthWithoutScroll
  End Sub

#End Region

#Region "Public Properties"
  Public ReadOnly Property AnimationBitmap() As Bitmap
    Get
      Return Me.m_bmpAnimation
    End Get
  End Property
  Public ReadOnly Property DefaultFont() As Font
    Get
      Return Me.m_fDefaultFont
    End Get
  End Property
  Public ReadOnly Property DrawGroupsBackground() As Boolean
    Get
      Return Me.m_bDrawGroupBackground
    End Get
  End Property
  Public Property Graphics() As Graphics
    Get
      Return Me.m_oGraphics
    End Get
    Friend Set(ByVal value As Graphics)
      If Me.m_oGraphics Is Nothing = False Then
        Me.m_oGraphics = Nothing
      End If
      ' The previous Graphics is only replaced, not disposed. Its owner remains responsible for
      ' it.
      Me.m_oGraphics = value
    End Set
  End Property

  Public ReadOnly Property RightToLeft() As Boolean
    Get
      Return Me.m_bRightToLeft
    End Get
  End Property

  Public ReadOnly Property ScrollShowing() As Boolean
    Get
      Return Me.m_bScrollShowing
    End Get
  End Property
  Public ReadOnly Property ShowFocusCues() As Boolean
    Get
      Return Me.m_bShowFocusCues
    End Get
  End Property

  Public ReadOnly Property ShowKeyboardCues() As Boolean
    Get
      Return Me.m_bShowKeyboardCues
    End Get
  End Property
  ''' <summary>
  ''' Graphics and Top are the only values the assembly can change after construction. Everything
  ''' else is fixed when the instance is created.
  ''' </summary>
  Public Property Top() As Integer
    Get
      Return Me.m_iTop
    End Get
    Friend Set(ByVal value As Integer)
      Me.m_iTop = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the iWidthWithoutScroll passed to the constructor, unchanged.
  ''' </summary>
  Friend ReadOnly Property WidthWithoutScroll() As Integer
    Get
      Return Me.m_iWidthWithoutScroll
    End Get
  End Property
  Friend ReadOnly Property WidthWithScroll() As Integer
    Get
      Return Me.m_iWidthWithScroll
    End Get
  End Property
#End Region

#Region "Private Methods"
  ''' <summary>
  ''' After this runs, Graphics, DefaultFont and AnimationBitmap return Nothing, while the Boolean
  ''' and Integer properties keep their values.
  ''' </summary>
  Private Sub ReleaseReferences()
    If Me.m_oGraphics Is Nothing = False Then _
      Me.m_oGraphics = Nothing
    If Me.m_fDefaultFont Is Nothing = False Then _
      Me.m_fDefaultFont = Nothing
    If Me.m_bmpAnimation Is Nothing = False Then Me.m_bmpAnimation = Nothing
  End Sub

#End Region

#Region "IDisposable Implementation"
  ''' <summary>
  ''' Calling this more than once is harmless, because a second call finds every reference already
  ''' Nothing.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.ReleaseReferences()
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
End Namespace
