' Records one shape's geometry together with a reference to the shape itself, reading the values
' late bound from whatever object is passed in.
Namespace ResizeShapes
    Friend Class ControlBounds
#Region "Declarations"

        Private mShape As Object
        Private mnLeft As Integer
        Private mnTop As Integer
        Private mnWidth As Integer
        Private mnHeight As Integer

#End Region

#Region "Constructors and Destructors"

        ''' <summary>
        ''' When the object's TypeName matches, the endpoints X1, Y1, X2 and Y2 go into Left, Top,
        ''' Width and Height, so Width and Height then hold the second point rather than a size: a
        ''' line from (10,20) to (50,20) stores Width 50 and Height 20. Other objects supply Left,
        ''' Top, Width and Height directly. CType to Integer rounds fractional values.
        ''' </summary>
        Friend Sub New(ByVal oShape As Object)
            Me.mShape = oShape
            If TypeName(oShape) = a.k("TABpAG4AZQBTAGgAYQBwAGUA") Then
                Me.mnLeft = CType(oShape.X1, Integer)
                Me.mnTop = CType(oShape.Y1, Integer)
                Me.mnWidth = CType(oShape.X2, Integer)
                Me.mnHeight = CType(oShape.Y2, Integer)
            Else
                Me.mnLeft = CType(oShape.Left, Integer)
                Me.mnTop = CType(oShape.Top, Integer)
                Me.mnWidth = CType(oShape.Width, Integer)
                Me.mnHeight = CType(oShape.Height, Integer)
            End If
        End Sub

#End Region

#Region "Emulate PUBLIC attributes"

        ''' <summary>
        ''' Set to Nothing by ControlResizeState.Dispose; FindChildByShape compares it by reference.
        ''' </summary>
        Friend Property Shape() As Object
            Get
                Return Me.mShape
            End Get
            Set(ByVal Value As Object)
                Me.mShape = Value
            End Set
        End Property

        Friend Property Height() As Integer
            Get
                Return Me.mnHeight
            End Get
            Set(ByVal Value As Integer)
                Me.mnHeight = Value
            End Set
        End Property

        Friend Property Left() As Integer
            Get
                Return Me.mnLeft
            End Get
            Set(ByVal Value As Integer)
                Me.mnLeft = Value
            End Set
        End Property

        Friend Property Top() As Integer
            Get
                Return Me.mnTop
            End Get
            Set(ByVal Value As Integer)
                Me.mnTop = Value
            End Set
        End Property

        Friend Property Width() As Integer
            Get
                Return Me.mnWidth
            End Get
            Set(ByVal Value As Integer)
                Me.mnWidth = Value
            End Set
        End Property

#End Region
    End Class
End Namespace
