' Copies a shape's position and extent into four integers at construction, reading its members
' late-bound so any object exposing them can be passed; the properties then read or overwrite
' those copies without touching the shape again.
Imports System.Windows.Forms

Namespace App.Shapes
Class ShapeBounds
	Dim _target As Object,_left As Integer
	Dim _top As Integer
	Dim _width As Integer
	Dim _height As Integer
	Friend Sub New(oShape As Object)
		_target = oShape
		' When the type name equals the string from a.k, X1, Y1, X2 and Y2 fill the left, top,
		' width and height fields in that order.
		If TypeName(oShape) = a.k("TABpAG4AZQBTAGgAYQBwAGUA") Then
			_left = oShape.X1
			_top = oShape.Y1
			_width = oShape.X2
			_height = oShape.Y2
		Else
			' Any other object must expose Left, Top, Width and Height, or the late-bound read
			' fails at runtime.
			_left = oShape.Left
			_top = oShape.Top
			_width = oShape.Width
			_height = oShape.Height
		End If
	End Sub
	' This property holds the shape.
	Friend Property Target() As Object
		Get
			Return _target
		End Get
		Set(ByVal value As Object)
			_target = value
		End Set
	End Property
	Friend Property Height() As Integer
		Get
			Return _height
		End Get
		Set(ByVal value As Integer)
			_height = value
		End Set
	End Property
	Friend Property Left() As Integer
		Get
			Return _left
		End Get
		Set(ByVal value As Integer)
			_left = value
		End Set
	End Property
	Friend Property Top() As Integer
		Get
			Return _top
		End Get
		Set(ByVal value As Integer)
			_top = value
		End Set
	End Property
	Friend Property Width() As Integer
		Get
			Return _width
		End Get
		Set(ByVal value As Integer)
			_width = value
		End Set
	End Property
End Class
End Namespace
