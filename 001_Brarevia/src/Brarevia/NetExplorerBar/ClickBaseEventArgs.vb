Imports System.Windows.Forms.MouseButtons
Imports System.Drawing.Point

Namespace Brarevia.NetExplorerBar
''' <summary>
''' Immutable after construction: both values are set once in the constructor and exposed read-only.
''' </summary>
Public Class ClickBaseEventArgs

#Region "Private Declarations"
  'initialize members
  Private m_eButtons As MouseButtons = MouseButtons.None
  ''' <summary>
  ''' Point is a structure, so Location hands out a copy and callers cannot change the stored
  ''' position.
  ''' </summary>
  Private m_oLocation As Point
#End Region

#Region "Constructors"

  '''<summary>Initializes a new instance of the 
  ''' <see cref="ClickBaseEventArgs"/> class.
  ''' </summary>
  Public Sub New(ByVal eButtons As MouseButtons, _
                 ByVal oPoint As Point)
    Me.m_eButtons = eButtons
    Me.m_oLocation = oPoint
  End Sub

#End Region

#Region "Public Properties"

  '''<summary>Returns the <see cref="MouseButtons"/></summary>
  Public ReadOnly Property Buttons() As MouseButtons
    Get
      Return Me.m_eButtons
    End Get
  End Property

  '''<summary>Returns the X and Y coordinates.</summary>
  ''' <remarks>This is a <see cref="System.Drawing.Point"/> structure.</remarks>
  Public ReadOnly Property Location() As Point
    Get
      Return Me.m_oLocation
    End Get
  End Property

#End Region

End Class
End Namespace
