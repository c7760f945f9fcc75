' Draws and drives a flat Windows Forms scroll bar, vertical or horizontal, made of two arrow
' buttons, a track and a draggable thumb whose length follows LargeChange against the range.
' ReCalc turns the current size, range and value into the arrow, track and thumb rectangles.
' OnPaint draws from those rectangles and from the per-part state fields that the mouse handlers
' set. Arrow and track presses go through PerformScroll, which steps the value with GetNewValue,
' moves the thumb, raises Scroll and starts a timer whose ticks repeat the step until the mouse is
' released or CheckMouseLocation stops it. Dragging maps the thumb's pixel position back to a
' value in OnMouseMove, while keys and the wheel go through ProcessDialogKey to the Position
' property. The thickness across the bar is scaled from 96 DPI to the desktop DPI and held fixed
' on resize, and many inherited members are shadowed to hide them from the designer and editor.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Brarevia.NetExplorerBar
    ''' <summary>
    ''' This Scrollbar is based on flat scrollbars from explorerbars.
    ''' </summary>
    <DefaultEvent("Scroll"), DefaultProperty("Value"), ToolboxBitmap(GetType(ExplorerBar), "ScrollBar.bmp")> _
    Partial Public Class ScrollBar
        Inherits Control

#Region "Definitions "

        ''' <summary>
        ''' These events are hidden from IntelliSense by EditorBrowsableState.Never. Because they
        ''' are Shadows declarations, a handler added through a ScrollBar reference attaches to
        ''' these events, not to the Control events of the same name.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Event BindingContextChanged As BindingContextChangedEventHandler
        <EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Event BackgroundImageChanged As BackgroundImageChangedEventHandler
        <EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Event BackgroundImageLayoutChanged As BackgroundImageLayoutChangedEventHandler
        <EditorBrowsable(EditorBrowsableState.Never)> Public Shadows Event PaddingChanged As PaddingChangedEventHandler

        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub BackgroundImageChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub BackgroundImageLayoutChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub BindingContextChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub CausesValidationChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub FontChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub ForeColorChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub ImeModeChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub MargingChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub PaddingChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub RightToLeftChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Represents the methode that handles XXXChanged events.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> Public Delegate Sub TextChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Local Types"
        ''' <summary>
        ''' The near arrow moves through Normal, Hover, HoverFirst, Pressed and Disabled, and the
        ''' far arrow through Default, Active, HoverNext, PressedNext and DisabledNext.
        ''' TrackBarArrow tells only three looks apart: highlighted for HoverFirst and HoverNext,
        ''' pressed for Pressed and PressedNext, and a lighter glyph for Disabled and DisabledNext.
        ''' Every other value draws plain.
        ''' </summary>
        Private Enum ArrowState As Integer
            Normal = 0
            HoverFirst = 1
            Hover = 2
            Pressed = 3
            Disabled = 4
            [Default] = 5
            HoverNext = 6
            Active = 7
            PressedNext = 8
            DisabledNext = 9
        End Enum

        ''' <summary>
        ''' DrawThumb skips a Disabled thumb entirely, darkens the fill for Hover and Pressed, and
        ''' gives Hover a lighter border. Normal and Idle draw the same.
        ''' </summary>
        Private Enum ThumbState As Integer
            Normal = 0
            Hover = 1
            Idle = 2
            Pressed = 3
            Disabled = 4
        End Enum
#End Region

#Region "Members for Events"
        ''' <summary>
        ''' Raised through OnScroll in four cases: by PerformScroll on each press or timer tick,
        ''' even when the value could not move; on each value change while dragging; with EndScroll
        ''' on mouse up after a drag; and whenever Position takes a new in-range value.
        ''' </summary>
        <Category("NetScrollBar"), Description("This event will be generated when the scrollbar scrolled..")> Public Event Scroll As ScrollEventHandler
#End Region

#Region "Constructor"
        <Description("Create a new instance of the class.")> _
        Public Sub New()
            MyBase.New()
            ' OptimizedDoubleBuffer with AllPaintingInWmPaint and UserPaint makes OnPaint draw
            ' every pixel into a back buffer. ResizeRedraw repaints on any resize, and Selectable
            ' lets the bar take focus so ProcessDialogKey receives arrow and paging keys.
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
            ' Setting Width inside this call already runs OnSizeChanged and so ReCalc.
            ScaleThicknessToDpi()
            ' Sets a usable default length; thickness comes from ScaleThicknessToDpi.
            Me.Height = 200 'Change default height as minimum for the control
            ' Lays out the parts for the 200-pixel length. With the defaults this gives a 17-pixel
            ' thumb at the top of the track, since the value starts at 0.
            ReCalc()
            m_Timer = New System.Windows.Forms.Timer
            ' StartAutoRepeat sets its own interval each time it is called, so this value is
            ' replaced before the first tick.
            m_Timer.Interval = 20
        End Sub
#End Region

#Region "Members"
        ''' <summary>
        ''' Length of an arrow button along a vertical bar. It is also the height of the bitmap
        ''' TrackBarArrow draws, which DrawArrow stretches into each arrow rectangle.
        ''' </summary>
        Private cTotalButtonHeight As Integer = 17
        ''' <summary>
        ''' Length of an arrow button along a horizontal bar, and the width of the arrow bitmap.
        ''' </summary>
        Private cTotalButtonWidth As Integer = 15
        Private cThumbColor As Color = Color.FromArgb(93, 140, 201)
        ''' <summary>
        ''' The four pressed flags record what the current left press started. PerformScroll reads
        ''' them to pick the direction, and OnMouseUp and CheckMouseLocation clear them.
        ''' </summary>
        Private cFarArrowPressed As Boolean
        Private cFarArrowRect As Rectangle
        Private cFarTrackPressed As Boolean
        Private cFarArrowState As ArrowState = ArrowState.Default
        ''' <summary>
        ''' Span between the two arrows, invalidated after each stepped scroll.
        ''' </summary>
        Private cTrackRect As Rectangle
        ''' <summary>
        ''' ReCalc fills in only the cross-axis inset. OnPaint sets the along-axis start and length
        ''' each time it paints a pressed track area.
        ''' </summary>
        Private cPressedTrackRect As Rectangle
        Private cGradientEnabled As Boolean = True
        ''' <summary>
        ''' Range settings. The property setters reject a Minimum at or above Maximum, cap
        ''' LargeChange at Maximum minus Minimum, and accept SmallChange only below LargeChange.
        ''' </summary>
        Private SmTrackBarLargeChange As Integer = 10
        Private SmTrackBarMax As Integer = 100
        Private SmTrackBarMin As Integer = 0
        Private SmTrackBarOrientation As Orientation = Orientation.Vertical
        ''' <summary>
        ''' Reported in every ScrollEventArgs that carries an orientation; the Orientation setter
        ''' keeps it matched.
        ''' </summary>
        Private SmTrackBarScrollOrientation As System.Windows.Forms.ScrollOrientation = ScrollOrientation.VerticalScroll
        Private SmTrackBarSmallChange As Integer = 1
        ''' <summary>
        ''' Last pixel of the track along the axis, inclusive; OnPaint ends the far pressed area
        ''' here.
        ''' </summary>
        Private cTrackBottom As Integer
        ''' <summary>
        ''' Largest leading-edge position of the thumb, where it sits at Maximum. cThumbTop is the
        ''' smallest, where it sits at Minimum.
        ''' </summary>
        Private cThumbBottom As Integer
        Private cDragging As Boolean
        ''' <summary>
        ''' Thumb length along a vertical bar, taken from ThumbSizeFromRangeAndClientSize via
        ''' ReCalc.
        ''' </summary>
        Private cThumbHeight As Integer
        ''' <summary>
        ''' Distance from the thumb's leading edge to the pointer at the press, so dragging keeps
        ''' the same point of the thumb under the pointer.
        ''' </summary>
        Private cThumbDragOffset As Integer
        Private cThumbRect As Rectangle
        Private cThumbState As ThumbState = ThumbState.Normal
        Private cThumbTop As Integer
        ''' <summary>
        ''' Thumb length along a horizontal bar; ReCalc replaces the initial 15.
        ''' </summary>
        Private cThumbWidth As Integer = 15
        ''' <summary>
        ''' WithEvents lets m_Timer_Tick handle Tick. The timer runs only while an arrow or track
        ''' press is auto-repeating.
        ''' </summary>
        Private WithEvents m_Timer As System.Windows.Forms.Timer
        Private cNearArrowPressed As Boolean
        Private cNearArrowRect As Rectangle
        Private cNearTrackPressed As Boolean
        Private cNearArrowState As ArrowState = ArrowState.Normal
        ''' <summary>
        ''' Along-axis pointer position of a track press; paging stops once the thumb covers it.
        ''' </summary>
        Private cMouseDownPosition As Integer
        ''' <summary>
        ''' Current value. Position, dragging and PerformScroll keep it within Minimum to Maximum.
        ''' </summary>
        Private cValue As Integer
        ''' <summary>
        ''' Thickness across the bar in pixels, at the DPI held in m_DPI; OnSizeChanged forces Width
        ''' or Height to it.
        ''' </summary>
        Private cHeightWidth As Short = 19
        ''' <summary>
        ''' DPI that cHeightWidth is currently expressed in; it starts at the 96 DPI baseline.
        ''' </summary>
        Private m_DPI As Integer = 96
#End Region

#Region "Functions"

        ''' <summary>
        ''' Builds a closed rounded rectangle from four quarter arcs, clockwise from the top-left
        ''' corner, each arc joined to the next by a straight edge. The diameter is twice the
        ''' radius, but no more than the rectangle's side and no less than 1, so a thin rectangle
        ''' still gets valid arcs. For a 17 by 17 thumb with radius 2, each corner arc spans 4 by 4
        ''' pixels.
        ''' </summary>
        Private Function RoundedRectsPath(ByVal rect As Rectangle, ByVal radiusX As Single, ByVal radiusY As Single) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim diameter As PointF = New PointF(Math.Min(radiusX * 2, rect.Width), Math.Min(radiusY * 2, rect.Height))

            diameter.X = Math.Max(1, diameter.X)
            diameter.Y = Math.Max(1, diameter.Y)

            path.AddArc(rect.X, rect.Y, diameter.X, diameter.Y, 180, 90)
            path.AddArc(rect.Right - diameter.X, rect.Y, diameter.X, diameter.Y, 270, 90)
            path.AddArc(rect.Right - diameter.X, rect.Bottom - diameter.Y, diameter.X, diameter.Y, 0, 90)
            path.AddArc(rect.X, rect.Bottom - diameter.Y, diameter.X, diameter.Y, 90, 90)
            path.CloseFigure()

            Return path
        End Function

        ''' <summary>
        ''' Renders one arrow button into a new cTotalButtonWidth by cTotalButtonHeight bitmap that
        ''' the caller must dispose. The fill is BackColor, or its midpoint with a darker shade when
        ''' the arrow is highlighted or pressed. The border and the recoloured arrow glyph are then
        ''' derived from that fill.
        ''' </summary>
        Private Function TrackBarArrow(ByVal state As ArrowState) As Image
            Dim rect As New Rectangle(0, 0, cTotalButtonWidth, cTotalButtonHeight)
            Dim clicked As Boolean
            Dim hot As Boolean
            Dim back As New Bitmap(rect.Width, rect.Height)

            hot = (state = ArrowState.HoverFirst OrElse state = ArrowState.HoverNext)
            clicked = (state = ArrowState.Pressed OrElse state = ArrowState.PressedNext)

            Using g As Graphics = Graphics.FromImage(back)
                g.SmoothingMode = SmoothingMode.AntiAlias

                Dim inner As Rectangle = New Rectangle(rect.X, rect.Y, rect.Width, rect.Height)
                inner.X += 1
                inner.Y += 1
                inner.Width -= 1
                inner.Height -= 1

                Dim background As Color = Me.BackColor

                If hot OrElse clicked Then
                    background = Me.BlendColor(background, ControlPaint.Dark(background))
                End If

                Using brushBackground As New SolidBrush(background)
                    g.FillRectangle(brushBackground, rect)
                End Using

                ' The border defaults to halfway toward a dark shade. A highlighted arrow gets a
                ' lighter border instead, and a pressed one keeps the dark one.
                Dim border As Color = Me.BlendColor(background, ControlPaint.Dark(background))

                If hot Then
                    border = Me.BlendColor(background, ControlPaint.Light(background))
                ElseIf clicked Then
                    border = Me.BlendColor(background, ControlPaint.Dark(background))
                End If

                ' One pixel narrower and shorter because DrawRectangle with a one-pixel pen covers
                ' Width plus one columns. Without this the right and bottom edges would fall
                ' outside the bitmap.
                inner = New Rectangle(rect.X, rect.Y, rect.Width, rect.Height)
                inner.Width -= 1
                inner.Height -= 1

                Using penBorder As New Pen(border)
                    g.DrawRectangle(penBorder, inner)
                End Using

                ' The glyph is a dark shade of the fill, or a light shade when disabled, so a
                ' disabled arrow reads as faded.
                Dim arrowColor As Color = ControlPaint.Dark(background)

                If state = ArrowState.DisabledNext OrElse state = ArrowState.Disabled Then
                    arrowColor = ControlPaint.Light(background)
                End If

                ' The resource glyph is recoloured on a copy, white pixels taking the fill colour
                ' and black pixels the glyph colour. The copy is then centred using integer halves
                ' of both sizes.
                Using arrowImage As Bitmap = ChangeColor(App.Toggles.ImageResources.ScrollBarArrow, Color.White, background, Color.Black, arrowColor)
                    Dim xImage As Integer = (rect.Width \ 2) - (arrowImage.Width \ 2)
                    Dim yImage As Integer = (rect.Height \ 2) - (arrowImage.Height \ 2)
                    g.DrawImage(arrowImage, xImage, yImage)
                End Using
            End Using

            Return back
        End Function

        ''' <summary>
        ''' Maps cValue onto the thumb's leading-edge pixel: the fraction of the range below cValue,
        ''' times the free travel (length minus both buttons and the thumb), plus the first button.
        ''' With Height 200 and 17-pixel buttons and thumb, travel is 149, so value 50 of 0 to 100
        ''' gives 0.5 times 149 plus 17, which is 91.5; Convert.ToInt32 rounds that to even as 92.
        ''' The result is clamped to cThumbTop..cThumbBottom, so ReCalc must set those first.
        ''' </summary>
        Private Function ThumbPosFromScrollPos() As Integer
            Dim sngScalingFactor As Single
            Dim lenTravel As Integer
            Dim offset As Integer
            Dim lenScrollRange As Integer

            If SmTrackBarOrientation = Orientation.Vertical Then
                lenTravel = Me.Height - (2 * cTotalButtonHeight) - cThumbHeight
                offset = cTotalButtonHeight
            Else
                lenTravel = Me.Width - (2 * cTotalButtonWidth) - cThumbWidth
                offset = cTotalButtonWidth
            End If

            lenScrollRange = SmTrackBarMax - SmTrackBarMin
            sngScalingFactor = 0

            ' An empty range leaves the factor at 0, so the thumb sits at the top.
            If lenScrollRange <> 0 Then
                sngScalingFactor = (CSng(cValue) - CSng(SmTrackBarMin)) / lenScrollRange
            End If

            Return Math.Max(cThumbTop, Math.Min(cThumbBottom, _
                Convert.ToInt32(sngScalingFactor * lenTravel + offset)))
        End Function

        ''' <summary>
        ''' Sizes the thumb as LargeChange's share of Maximum applied to the track length, at least
        ''' 10 pixels and at most the whole track. For Height 200 the track is 166, so LargeChange
        ''' 10 of Maximum 100 gives 16.6, rounded to 17. Only Maximum is in the ratio, so Minimum
        ''' does not change the thumb size. A Maximum or LargeChange of 0 makes the thumb fill the
        ''' track. On a bar shorter than both buttons the result is negative, and ReCalc clamps it
        ''' to 0.
        ''' </summary>
        Private Function ThumbSizeFromRangeAndClientSize() As Integer
            ' Proportion the thumb:
            Dim floatThumbHeight As Single
            Dim lenControl As Integer

            If SmTrackBarOrientation = Orientation.Vertical Then
                ' Retrieve the length of the control:
                lenControl = Me.Height - 2 * cTotalButtonHeight
            Else
                ' Retrieve the length of the control:
                lenControl = Me.Width - 2 * cTotalButtonWidth
            End If
            ' Amount of thumb height for each range unit:
            If SmTrackBarMax <> 0 AndAlso SmTrackBarLargeChange <> 0 Then
                floatThumbHeight = CSng(SmTrackBarLargeChange) * CSng(lenControl) / SmTrackBarMax
                Return CInt(Math.Min(CSng(lenControl), Math.Max(floatThumbHeight, 10.0F)))
            Else
                Return lenControl
            End If
        End Function

        ''' <summary>
        ''' Returns cValue one step down or up, by SmallChange or LargeChange, clamped to Minimum or
        ''' Maximum; it does not change cValue itself. With cValue 95 and LargeChange 10, a step up
        ''' gives 105, returned as 100.
        ''' </summary>
        Private Function GetNewValue(ByVal useSmallChange As Boolean, ByVal bSubtract As Boolean) As Integer
            If bSubtract Then
                Dim temp As Integer
                temp = cValue - (If(useSmallChange, SmTrackBarSmallChange, SmTrackBarLargeChange))

                If temp < SmTrackBarMin Then
                    Return SmTrackBarMin
                Else
                    Return temp
                End If
            Else
                Dim temp As Integer
                temp = cValue + (If(useSmallChange, SmTrackBarSmallChange, SmTrackBarLargeChange))

                If temp > SmTrackBarMax Then
                    Return SmTrackBarMax
                Else
                    Return temp
                End If
            End If

        End Function

        ''' <summary>
        ''' Returns a recoloured clone of the image, so the shared resource bitmap is left as it is,
        ''' and the caller owns and must dispose the result. Each pass redraws the clone onto itself
        ''' through a one-entry colour remap table, replacing exact matches of oldColor1 and then of
        ''' oldColor2.
        ''' </summary>
        Private Function ChangeColor(ByVal image As Bitmap, ByVal oldColor1 As Color, ByVal newColor1 As Color, ByVal oldColor2 As Color, ByVal newColor2 As Color) As Bitmap
            Dim copy As Bitmap = CType(image.Clone, Bitmap)

            Using g As Graphics = Graphics.FromImage(copy)
                Using Atts As New ImageAttributes()
                    Dim CMap As New ColorMap
                    CMap.OldColor = oldColor1
                    CMap.NewColor = newColor1
                    Atts.SetRemapTable(New ColorMap() {CMap})
                    g.DrawImage(copy, New Rectangle(0, 0, copy.Width, copy.Height), 0, 0, copy.Width, copy.Height, GraphicsUnit.Pixel, Atts)
                End Using

                ' This second remap runs on the output of the first. Any pixel the first pass
                ' turned into oldColor2 is recoloured again here.
                Using Atts2 As New ImageAttributes()
                    Dim C2Map As New ColorMap
                    C2Map.OldColor = oldColor2
                    C2Map.NewColor = newColor2
                    Atts2.SetRemapTable(New ColorMap() {C2Map})
                    g.DrawImage(copy, New Rectangle(0, 0, copy.Width, copy.Height), 0, 0, copy.Width, copy.Height, GraphicsUnit.Pixel, Atts2)
                End Using
            End Using

            Return copy
        End Function

        ''' <summary>
        ''' Gives each channel, alpha included, the midpoint of the two colours rounded down: half
        ''' the difference added to the smaller value. Red 200 and 101 give 99 halved and rounded
        ''' down to 49, plus 101, so 150. The result always stays within 0 to 255, so Color.FromArgb
        ''' receives valid channel values.
        ''' </summary>
        Private Function BlendColor(ByVal standardColor As Color, ByVal mixColor As Color) As Color
            Dim red As Integer = CInt(mixColor.R) - standardColor.R
            Dim green As Integer = CInt(mixColor.G) - standardColor.G
            Dim blue As Integer = CInt(mixColor.B) - standardColor.B
            Dim alpha As Integer = CInt(mixColor.A) - standardColor.A

            alpha = Math.Abs(alpha) \ 2 + Math.Min(mixColor.A, standardColor.A)
            red = Math.Abs(red) \ 2 + Math.Min(mixColor.R, standardColor.R)
            green = Math.Abs(green) \ 2 + Math.Min(mixColor.G, standardColor.G)
            blue = Math.Abs(blue) \ 2 + Math.Min(mixColor.B, standardColor.B)

            Return Color.FromArgb(alpha, red, green, blue)
        End Function
#End Region

#Region "Event Handler-keyboard"
        ''' <summary>
        ''' Handles the bar's keys before normal key processing. Up and Down, or Left and Right on a
        ''' horizontal bar, step by SmallChange; Page Up and Page Down step by LargeChange; Home and
        ''' End jump to Minimum and Maximum. Returning True marks the key as used, and any other key
        ''' goes to the base class.
        ''' </summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            Dim decKey As Keys = Keys.Up
            Dim incKey As Keys = Keys.Down

            If SmTrackBarOrientation = Orientation.Horizontal Then
                decKey = Keys.Left
                incKey = Keys.Right
            End If

            If keyData = decKey Then
                ' Position drops a value outside Minimum to Maximum instead of clamping it. A
                ' small step that would pass either end therefore leaves the value unchanged, for
                ' example 3 minus a SmallChange of 5 with Minimum 0.
                Position -= SmTrackBarSmallChange
                Return True
            ElseIf keyData = incKey Then
                Position = Position + SmTrackBarSmallChange
                Return True
            ElseIf keyData = Keys.Prior Then
                ' GetNewValue clamps, so Page Up reaches Minimum even from less than one
                ' LargeChange above it.
                Position = GetNewValue(False, True)
                Return True
            ElseIf keyData = Keys.Next Then
                ' Clamped here by hand for the same reason, so Page Down from 95 with LargeChange
                ' 10 lands on 100.
                If cValue + SmTrackBarLargeChange > SmTrackBarMax Then
                    Position = SmTrackBarMax
                Else
                    Position = Position + SmTrackBarLargeChange
                End If
                Return True
            ElseIf keyData = Keys.Home Then
                Position = SmTrackBarMin
                Return True
            ElseIf keyData = Keys.End Then
                Position = SmTrackBarMax
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function
#End Region

#Region "Helper Member"

        ''' <summary>
        ''' Moves only the along-axis coordinate of cThumbRect; it neither changes cValue nor
        ''' repaints.
        ''' </summary>
        Private Sub SetThumbPos(ByVal pos As Integer)

            If SmTrackBarOrientation = Orientation.Vertical Then
                cThumbRect.Y = pos
            Else
                cThumbRect.X = pos
            End If
        End Sub

        ''' <summary>
        ''' Lays out both arrows, the track and the thumb along the bar's axis from the current
        ''' size, range and value. The value is left as it is; only the thumb's pixels follow it.
        ''' A bar too short for both arrows, such as one of zero size before its handle exists,
        ''' gets an empty track and thumb.
        ''' </summary>
        Private Sub ReCalc()
            Dim vertical As Boolean = (SmTrackBarOrientation = Orientation.Vertical)
            Dim length As Integer = If(vertical, Me.Height, Me.Width)
            Dim thickness As Integer = If(vertical, Me.Width, Me.Height)
            Dim button As Integer = If(vertical, cTotalButtonHeight, cTotalButtonWidth)
            ' Clamped because the thumb size turns negative on a bar shorter than both arrow
            ' buttons.
            Dim thumb As Integer = Math.Max(0, ThumbSizeFromRangeAndClientSize())

            If vertical Then
                cThumbHeight = thumb
            Else
                cThumbWidth = thumb
            End If
            ' For example, Height 200 with 17 px buttons and a 17 px thumb gives a track from 17
            ' to 182, and the thumb's leading edge moves between 17 and 166.
            cThumbTop = button
            ' Max keeps the thumb's range from inverting when the thumb plus both buttons exceed
            ' the length, so cThumbBottom is never below cThumbTop for the clamp in
            ' ThumbPosFromScrollPos.
            cThumbBottom = Math.Max(cThumbTop, length - button - thumb)
            ' Inclusive last track pixel, one before the far arrow: 200 minus 17 minus 1 is 182.
            cTrackBottom = Math.Max(cThumbTop, length - button) - 1

            Dim track As Integer = Math.Max(0, length - 2 * button)
            Dim far As Integer = Math.Max(0, length - button)
            ' Thumb and pressed area are inset one pixel on each side across the bar, so a
            ' 19-pixel bar gives them 17.
            Dim cross As Integer = Math.Max(0, thickness - 2)
            ' Must follow the updates to the thumb size, cThumbTop and cThumbBottom above, since
            ' ThumbPosFromScrollPos reads all three.
            Dim thumbPos As Integer = ThumbPosFromScrollPos()

            If vertical Then
                cNearArrowRect = New Rectangle(0, 0, thickness, button)
                cFarArrowRect = New Rectangle(0, far, thickness, button)
                cTrackRect = New Rectangle(0, button, thickness, track)
                cThumbRect = New Rectangle(1, thumbPos, cross, thumb)
                ' Only the cross-axis part is set here; OnPaint fills in the along-axis part from
                ' the thumb's position.
                cPressedTrackRect.X = 1
                cPressedTrackRect.Width = cross
            Else
                cNearArrowRect = New Rectangle(0, 0, button, thickness)
                cFarArrowRect = New Rectangle(far, 0, button, thickness)
                cTrackRect = New Rectangle(button, 0, track, thickness)
                cThumbRect = New Rectangle(thumbPos, 1, thumb, cross)
                cPressedTrackRect.Y = 1
                cPressedTrackRect.Height = cross
            End If

            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Draws one arrow from a fresh TrackBarArrow bitmap, skipping the work when the rectangle
        ''' is empty or outside the clip. The bitmap is used upright for the far arrow of a vertical
        ''' bar. The near arrow of a vertical bar is turned 180 degrees, and the two horizontal
        ''' arrows 90 and 270 degrees, so each pair faces opposite ways. DrawImage stretches the
        ''' bitmap to the rectangle, which also absorbs its swapped width and height after a quarter
        ''' turn.
        ''' </summary>
        Private Sub DrawArrow(ByVal g As Graphics, ByVal rect As Rectangle, ByVal state As ArrowState, ByVal nearArrow As Boolean)
            If rect.IsEmpty Then
                Return
            ElseIf rect.Height = 0 Then
                Return
            ElseIf rect.Width = 0 Then
                Return
            ElseIf g.IsVisibleClipEmpty Then
                Return
            ElseIf g.VisibleClipBounds.IntersectsWith(rect) = False Then
                Return
            End If

            Using img As Image = TrackBarArrow(state)
                If SmTrackBarOrientation = Orientation.Vertical Then
                    If nearArrow Then
                        img.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    End If
                    g.DrawImage(img, rect)
                Else
                    If nearArrow Then
                        img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    Else
                        img.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    End If
                    g.DrawImage(img, rect)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Paints the whole client area with a gradient across the bar, from a very light shade of
        ''' BackColor to BackColor itself. With gradients off it uses a flat midpoint of two light
        ''' shades instead, then draws a dark one-pixel border. The empty and clip checks skip
        ''' painting that could not show.
        ''' </summary>
        Private Sub DrawBackground(ByVal g As Graphics, ByVal bounds As Rectangle)
            If bounds.IsEmpty Then
                Return
            ElseIf bounds.Height = 0 Then
                Return
            ElseIf bounds.Width = 0 Then
                Return
            ElseIf g.IsVisibleClipEmpty Then
                Return
            ElseIf g.VisibleClipBounds.IntersectsWith(bounds) = False Then
                Return
            End If

            g.SmoothingMode = SmoothingMode.AntiAlias

            Dim rect As Rectangle = bounds

            If cGradientEnabled Then
                If Me.SmTrackBarOrientation = Orientation.Vertical Then
                    Using brush As New LinearGradientBrush(rect, ControlPaint.LightLight(Me.BackColor), Me.BackColor, LinearGradientMode.Horizontal)
                        g.FillRectangle(brush, rect)
                    End Using
                Else
                    Using brush As New LinearGradientBrush(rect, ControlPaint.LightLight(Me.BackColor), Me.BackColor, LinearGradientMode.Vertical)
                        g.FillRectangle(brush, rect)
                    End Using
                End If
            Else
                Using brushBackground As New SolidBrush(Me.BlendColor(ControlPaint.LightLight(Me.BackColor), ControlPaint.Light(Me.BackColor)))
                    g.FillRectangle(brushBackground, rect)
                End Using
            End If

            ' paint borders
            Using penBorder As Pen = New Pen(ControlPaint.Dark(Me.BackColor))
                ' bounds is a ByVal copy of the caller's structure, so shrinking it here only
                ' keeps the border's right and bottom edges inside the control.
                bounds.Width -= 1
                bounds.Height -= 1

                g.DrawRectangle(penBorder, bounds)
            End Using
        End Sub

        ''' <summary>
        ''' Fills the rectangle with plain BackColor only in the Pressed state; any other state
        ''' paints nothing. A zero or negative size is skipped. The far area has such a size when
        ''' the thumb sits at the end: with the thumb at 166 and 17 long, it would start at 184 with
        ''' height 182 minus 184 plus 1, which is -1.
        ''' </summary>
        Private Sub DrawPressedTrack(ByVal g As Graphics, ByVal rect As Rectangle, ByVal state As ThumbState)
            If (rect.Width <= 0) OrElse (rect.Height <= 0) Then
                Return
            ElseIf g.IsVisibleClipEmpty Then
                Return
            ElseIf g.VisibleClipBounds.IntersectsWith(rect) = False Then
                Return
            End If

            If state = ThumbState.Pressed Then
                g.SmoothingMode = SmoothingMode.AntiAlias
                Using backSolid As New SolidBrush(Me.BackColor)
                    g.FillRectangle(backSolid, rect)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Draws the thumb fill, darkened halfway toward a dark shade for Hover and Pressed, as a
        ''' gradient across the bar or as a solid colour. It then adds a rounded border and, while
        ''' enabled, a recoloured grip image centred on the thumb. A Disabled thumb is not drawn at
        ''' all, leaving the track visible.
        ''' </summary>
        Private Sub DrawThumb(ByVal g As Graphics, ByVal rect As Rectangle, ByVal state As ThumbState)
            If rect.IsEmpty Then
                Return
            ElseIf rect.Height = 0 Then
                Return
            ElseIf rect.Width = 0 Then
                Return
            ElseIf g.IsVisibleClipEmpty Then
                Return
            ElseIf g.VisibleClipBounds.IntersectsWith(rect) = False Then
                Return
            ElseIf state = ThumbState.Disabled Then
                Return
            End If

            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim baseColor As Color = Me.BackColor

            If state = ThumbState.Hover OrElse state = ThumbState.Pressed Then
                baseColor = BlendColor(baseColor, ControlPaint.Dark(baseColor))
            End If

            Dim predominantGradientMode As LinearGradientMode

            If cGradientEnabled Then
                If Me.Orientation = Orientation.Horizontal Then
                    predominantGradientMode = LinearGradientMode.Vertical
                Else
                    predominantGradientMode = LinearGradientMode.Horizontal
                End If

                Using brush As New LinearGradientBrush(rect, baseColor, BlendColor(baseColor, ControlPaint.Dark(baseColor)), predominantGradientMode)
                    g.FillRectangle(brush, rect)
                End Using
            Else
                Using backSolid As New SolidBrush(baseColor)
                    g.FillRectangle(backSolid, rect)
                End Using
            End If

            ' The border rules match TrackBarArrow: dark by default and when pressed, light on
            ' hover.
            Dim BorderColor As Color = BlendColor(baseColor, ControlPaint.Dark(baseColor))

            If state = ThumbState.Hover Then
                BorderColor = BlendColor(baseColor, ControlPaint.Light(baseColor))
            ElseIf state = ThumbState.Pressed Then
                BorderColor = BlendColor(baseColor, ControlPaint.Dark(baseColor))
            End If

            Using pen As Pen = New Pen(BorderColor)
                Using path As GraphicsPath = RoundedRectsPath(rect, 2, 2)
                    g.DrawPath(pen, path)
                End Using
            End Using

            If Me.Enabled Then
                ' The grip resource is recoloured on a copy, white to a very light shade and black
                ' to a dark shade of the fill. It is turned a quarter for a horizontal bar before
                ' centring.
                Using img As Image = ChangeColor(App.Toggles.ImageResources.ScrollBarGrip, Color.White, ControlPaint.LightLight(baseColor), Color.Black, ControlPaint.Dark(baseColor))
                    Dim r As Rectangle = rect

                    If SmTrackBarOrientation = Orientation.Horizontal Then
                        img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    End If

                    r.X += (r.Width \ 2) - (img.Width \ 2)
                    ' Centred with integer halves of both sizes, then moved one pixel lower. The
                    ' rectangle takes the image's own size, so the grip is not stretched.
                    r.Y += (r.Height \ 2) - (img.Height \ 2) + 1
                    r.Width = img.Width
                    r.Height = img.Height

                    g.DrawImage(img, r)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' The first call starts the timer with a 600 ms delay. Calls made while it runs, which
        ''' come from ticks through PerformScroll, drop the interval to 10 ms. Holding an arrow thus
        ''' scrolls once at the press, again after 600 ms, then at the 10 ms interval.
        ''' </summary>
        Private Sub StartAutoRepeat()
            If m_Timer.Enabled = False Then
                m_Timer.Interval = 600
                m_Timer.Start()
            Else
                m_Timer.Interval = 10
            End If
        End Sub
#End Region

#Region "Event Handler-Timer"
        ''' <summary>
        ''' Each tick scrolls again and passes True, so StartAutoRepeat keeps the fast repeat rate until
        ''' mouse up or CheckMouseLocation stops the timer.
        ''' </summary>
        Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
            PerformScroll(True)
        End Sub
#End Region

#Region "Event Handler-Control"
        ''' <summary>
        ''' Sets each part's state for the new Enabled value. Refresh repaints at once rather than
        ''' waiting for the next paint message.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
            MyBase.OnEnabledChanged(e)
            If Me.Enabled Then
                cThumbState = ThumbState.Normal
                cNearArrowState = ArrowState.Normal
                cFarArrowState = ArrowState.Default
            Else
                cThumbState = ThumbState.Disabled
                cNearArrowState = ArrowState.Disabled
                cFarArrowState = ArrowState.DisabledNext
            End If
            Me.Refresh()
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
            MyBase.OnEnter(e)
            License.ReviewLicense()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            ' Repeats the DPI scaling once the handle exists. Because m_DPI already holds the DPI
            ' used before, an unchanged DPI leaves cHeightWidth as it is and only reapplies it to
            ' Width or Height.
            ScaleThicknessToDpi()
        End Sub

        ''' <summary>
        ''' Hit-tests a left press in order: thumb, near arrow, far arrow, and anything else as a
        ''' track press. Arrow and track presses scroll once straight away with startTimer True,
        ''' which begins auto-repeat if the value moved.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then

                Dim ptmouse As Point = e.Location
                If cThumbRect.Contains(ptmouse) Then
                    cDragging = True
                    ' Records where on the thumb the pointer grabbed it, along the bar's axis.
                    cThumbDragOffset = If(SmTrackBarOrientation = Orientation.Vertical, _
                        ptmouse.Y - cThumbRect.Y, _
                        ptmouse.X - cThumbRect.X)
                    cThumbState = ThumbState.Pressed
                    Me.Invalidate(cThumbRect)
                ElseIf cNearArrowRect.Contains(ptmouse) Then
                    cNearArrowPressed = True
                    cNearArrowState = ArrowState.Pressed
                    Me.Invalidate(cNearArrowRect)
                    Me.PerformScroll(True)
                ElseIf cFarArrowRect.Contains(ptmouse) Then
                    cFarArrowPressed = True
                    cFarArrowState = ArrowState.PressedNext
                    Me.Invalidate(cFarArrowRect)
                    Me.PerformScroll(True)
                Else
                    cMouseDownPosition = If(SmTrackBarOrientation = Orientation.Vertical, _
                        ptmouse.Y, _
                        ptmouse.X)

                    ' A click in the track pages toward the side of the thumb it falls on.
                    ' cMouseDownPosition is the target that paging stops at.
                    If cMouseDownPosition < If(SmTrackBarOrientation = Orientation.Vertical, cThumbRect.Y, cThumbRect.X) Then
                        cNearTrackPressed = True
                    Else
                        cFarTrackPressed = True
                    End If
                    Me.PerformScroll(True)
                End If

            ElseIf e.Button = MouseButtons.Right Then
                ' A right press only records the position. With no pressed flag set, PerformScroll
                ' never acts on it.
                cMouseDownPosition = If(SmTrackBarOrientation = Orientation.Vertical, e.Y, e.X)
            End If
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            MyBase.OnMouseEnter(e)
            ' Marks the pointer as over the bar. Hover, Active and Idle draw like the resting
            ' looks; only HoverFirst, HoverNext and the thumb's Hover highlight a part.
            cFarArrowState = ArrowState.Active
            cNearArrowState = ArrowState.Hover
            cThumbState = ThumbState.Idle
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            MyBase.OnMouseLeave(e)
            ' CheckMouseLocation reads the cursor itself, resets the looks, clears the arrow and
            ' track press flags and stops auto-repeat; cDragging is left as it is.
            CheckMouseLocation()
        End Sub

        ''' <summary>
        ''' Handles three cases: a left-button drag of the thumb; a pointer outside the client area
        ''' without the left button; and plain hovering with no button, which highlights the part
        ''' under the pointer.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button = MouseButtons.Left Then
                If cDragging Then
                    Dim oldValue As Integer = cValue
                    Dim mousePos As Integer

                    cNearArrowState = ArrowState.Hover
                    cFarArrowState = ArrowState.Active
                    mousePos = If(SmTrackBarOrientation = Orientation.Vertical, _
                        e.Location.Y, _
                        e.Location.X)

                    ' The thumb's new leading edge is the pointer minus the grab offset. At or
                    ' past either end the thumb is pinned there and the value is set exactly to
                    ' Minimum or Maximum, so rounding cannot stop it short.
                    If mousePos <= cThumbTop + cThumbDragOffset Then
                        SetThumbPos(cThumbTop)
                        cValue = SmTrackBarMin
                    ElseIf mousePos >= cThumbBottom + cThumbDragOffset Then
                        SetThumbPos(cThumbBottom)
                        cValue = SmTrackBarMax
                    Else
                        SetThumbPos(mousePos - cThumbDragOffset)
                        Dim lenTravel As Integer
                        Dim thumbPos As Integer
                        Dim startPos As Integer

                        If Me.SmTrackBarOrientation = Orientation.Vertical Then
                            lenTravel = Me.Height - (2 * cTotalButtonHeight) - cThumbHeight
                            thumbPos = cThumbRect.Y
                            startPos = cTotalButtonHeight
                        Else
                            lenTravel = Me.Width - (2 * cTotalButtonWidth) - cThumbWidth
                            thumbPos = cThumbRect.X
                            startPos = cTotalButtonWidth
                        End If

                        Dim floatTravelRatio As Single = 0.0
                        ' Turns the thumb's offset into the range. With Height 200, 17-pixel
                        ' buttons and thumb, travel 149 and a grab offset of 5, the pointer at 96
                        ' puts the thumb at 91. That is 74 of 149, about 0.497 of 0 to 100, and
                        ' CInt rounds 49.66 to 50. A zero travel leaves the ratio at 0.
                        If lenTravel <> 0 Then floatTravelRatio = CSng(thumbPos - startPos) / CSng(lenTravel)
                        cValue = CInt(floatTravelRatio * (SmTrackBarMax - SmTrackBarMin) + SmTrackBarMin)
                    End If

                    ' A changed value raises ThumbTrack with the previous value, then repaints the
                    ' bar at once.
                    If oldValue <> cValue Then
                        ' fire scroll event if the new thumb position is different
                        OnScroll(New ScrollEventArgs(ScrollEventType.ThumbTrack, oldValue, cValue, SmTrackBarScrollOrientation))
                        Me.Refresh()
                    End If
                End If

            ElseIf Not Me.ClientRectangle.Contains(e.Location) Then
                CheckMouseLocation()

            ElseIf e.Button = MouseButtons.None Then
                If cNearArrowRect.Contains(e.Location) Then
                    cNearArrowState = ArrowState.HoverFirst
                    Me.Invalidate(cNearArrowRect)
                ElseIf cFarArrowRect.Contains(e.Location) Then
                    cFarArrowState = ArrowState.HoverNext
                    Me.Invalidate(cFarArrowRect)
                ElseIf cThumbRect.Contains(e.Location) Then
                    cThumbState = ThumbState.Hover
                    Me.Invalidate(cThumbRect)
                ElseIf Me.ClientRectangle.Contains(e.Location) Then
                    cNearArrowState = ArrowState.Hover
                    cFarArrowState = ArrowState.Active
                    cThumbState = ThumbState.Idle
                    Me.Invalidate()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Ends whatever the left press began. A drag reports EndScroll with -1 as the old value
        ''' and the final value. An arrow or track press stops auto-repeat, and a released arrow
        ''' gets its resting look back.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left Then
                If cDragging Then
                    cDragging = False
                    cThumbState = ThumbState.Normal
                    OnScroll(New ScrollEventArgs(ScrollEventType.EndScroll, -1, cValue, SmTrackBarScrollOrientation))
                ElseIf cNearArrowPressed Then
                    cNearArrowPressed = False
                    cNearArrowState = ArrowState.Normal
                    m_Timer.Stop()
                ElseIf cFarArrowPressed Then
                    cFarArrowPressed = False
                    cFarArrowState = ArrowState.Default
                    m_Timer.Stop()
                ElseIf cNearTrackPressed Then
                    cNearTrackPressed = False
                    m_Timer.Stop()
                ElseIf cFarTrackPressed Then
                    cFarTrackPressed = False
                    m_Timer.Stop()
                End If
                ' Invalidates the whole bar so a released arrow, thumb or track area repaints.
                Me.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' One wheel notch acts as one Up or Down key press, Left or Right on a horizontal bar.
        ''' Turning the wheel away from the user decreases the value.
        ''' </summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim horizontal As Boolean = (SmTrackBarOrientation = Orientation.Horizontal)
            ' A delta of any size counts as a single step, and zero does nothing.
            If e.Delta > 0 Then
                ProcessDialogKey(If(horizontal, Keys.Left, Keys.Up))
            ElseIf e.Delta < 0 Then
                ProcessDialogKey(If(horizontal, Keys.Right, Keys.Down))
            End If
        End Sub

        ''' <summary>
        ''' Paints back to front: the background, then the thumb, then both arrows, and last the
        ''' pressed part of the track while a track press is held. rectNeedDrawing is the inside of
        ''' the track, inset one pixel and excluding both arrows. DrawPressedTrack paints nothing
        ''' for the Normal state.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.SmoothingMode = SmoothingMode.None
            Dim rectNeedDrawing As Rectangle = Me.ClientRectangle

            If SmTrackBarOrientation = Orientation.Vertical Then
                rectNeedDrawing.X += 1
                rectNeedDrawing.Y += cTotalButtonHeight + 1
                rectNeedDrawing.Width -= 2
                rectNeedDrawing.Height -= cTotalButtonHeight * 2 + 2
            Else
                rectNeedDrawing.X += cTotalButtonWidth + 1
                rectNeedDrawing.Y += 1
                rectNeedDrawing.Width -= cTotalButtonWidth * 2 + 2
                rectNeedDrawing.Height -= 2
            End If

            DrawBackground(e.Graphics, Me.ClientRectangle)
            DrawPressedTrack(e.Graphics, rectNeedDrawing, ThumbState.Normal)
            DrawThumb(e.Graphics, cThumbRect, cThumbState)
            Me.DrawArrow(e.Graphics, cNearArrowRect, cNearArrowState, True)
            Me.DrawArrow(e.Graphics, cFarArrowRect, cFarArrowState, False)

            ' The near area runs from the track start to the thumb's leading edge, and the far
            ' area from one past the thumb's trailing edge to cTrackBottom. With the thumb at Y 91
            ' and 17 long its Bottom is 108, so the far area starts at 109 and is 182 minus 109
            ' plus 1, or 74 pixels. cThumbTop serves as the start on either axis.
            If cNearTrackPressed Then
                If SmTrackBarOrientation = Orientation.Vertical Then
                    cPressedTrackRect.Y = cThumbTop
                    cPressedTrackRect.Height = cThumbRect.Y - cThumbTop
                Else
                    cPressedTrackRect.X = cThumbTop
                    cPressedTrackRect.Width = cThumbRect.X - cThumbTop
                End If
                DrawPressedTrack(e.Graphics, cPressedTrackRect, ThumbState.Pressed)
            ElseIf cFarTrackPressed Then
                If SmTrackBarOrientation = Orientation.Vertical Then
                    cPressedTrackRect.Y = cThumbRect.Bottom + 1
                    cPressedTrackRect.Height = cTrackBottom - cPressedTrackRect.Y + 1
                Else
                    cPressedTrackRect.X = cThumbRect.Right + 1
                    cPressedTrackRect.Width = cTrackBottom - cPressedTrackRect.X + 1
                End If
                DrawPressedTrack(e.Graphics, cPressedTrackRect, ThumbState.Pressed)
            End If
        End Sub

        ''' <summary>
        ''' Overridable so a derived class can handle every scroll notice before, or instead of,
        ''' raising Scroll.
        ''' </summary>
        Protected Overridable Sub OnScroll(ByVal e As ScrollEventArgs)
            RaiseEvent Scroll(Me, e)
        End Sub

        ''' <summary>
        ''' Holds the thickness at cHeightWidth. Setting Width or Height here re-enters
        ''' OnSizeChanged. The nested call finds the thickness matching and goes no deeper, and both
        ''' calls end in ReCalc for the new length.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            If SmTrackBarOrientation = Orientation.Vertical Then
                If Width <> cHeightWidth Then Width = cHeightWidth

            ElseIf SmTrackBarOrientation = Orientation.Horizontal Then
                If Height <> cHeightWidth Then Height = cHeightWidth
            End If

            MyBase.OnSizeChanged(e)
            ReCalc()
        End Sub
#End Region

#Region "Helper Methode-Mouse"
        ''' <summary>
        ''' Takes one scroll step for the arrow or track press in progress: far arrow or far track
        ''' moves up the range, and near moves down. Track paging continues only while the thumb has
        ''' not reached cMouseDownPosition. When no case applies, CheckMouseLocation clears the
        ''' press and stops the timer; this is how a held track press ends once the thumb covers the
        ''' pointer.
        ''' </summary>
        Private Sub PerformScroll(ByVal startTimer As Boolean)
            Dim oldValue As Integer = cValue
            Dim scrollType As ScrollEventType = ScrollEventType.First

            Dim thumbLength As Integer
            Dim thumbPos As Integer

            If SmTrackBarOrientation = Orientation.Vertical Then
                thumbPos = cThumbRect.Y
                thumbLength = cThumbRect.Height
            Else
                thumbPos = cThumbRect.X
                thumbLength = cThumbRect.Width
            End If

            ' Example: a click at 150, below a thumb at 17 to 34, pages by 10 from 0 and puts the
            ' thumb at 32 to 49. This repeats until the thumb's trailing edge reaches 150.
            If cFarArrowPressed OrElse (cFarTrackPressed AndAlso thumbPos + thumbLength < cMouseDownPosition) Then
                scrollType = If(cFarArrowPressed, ScrollEventType.SmallIncrement, ScrollEventType.LargeIncrement)
                cValue = GetNewValue(cFarArrowPressed, False)
                ' Reaching Maximum pins the thumb to the end, instead of the computed spot, and
                ' reports Last.
                If cValue = SmTrackBarMax Then
                    SetThumbPos(cThumbBottom)
                    scrollType = ScrollEventType.Last
                Else
                    SetThumbPos(Math.Min(cThumbBottom, ThumbPosFromScrollPos()))
                End If

            ElseIf cNearArrowPressed OrElse (cNearTrackPressed AndAlso thumbPos > cMouseDownPosition) Then
                scrollType = If(cNearArrowPressed, ScrollEventType.SmallDecrement, ScrollEventType.LargeDecrement)
                cValue = GetNewValue(cNearArrowPressed, True)

                ' Reaching Minimum pins the thumb to the start and reports First.
                If cValue = SmTrackBarMin Then
                    SetThumbPos(cThumbTop)
                    scrollType = ScrollEventType.First
                Else
                    SetThumbPos(Math.Max(cThumbTop, ThumbPosFromScrollPos()))
                End If

            Else
                CheckMouseLocation()
                Exit Sub
            End If

            ' If the thumb position has changed since the last test, report the change:
            If oldValue <> cValue Then
                OnScroll(New ScrollEventArgs(scrollType, oldValue, cValue, SmTrackBarScrollOrientation))
                Me.Invalidate(cTrackRect)
                If startTimer Then Me.StartAutoRepeat()
            Else
                If cNearArrowPressed Then
                    scrollType = ScrollEventType.SmallDecrement
                ElseIf cFarArrowPressed Then
                    scrollType = ScrollEventType.SmallIncrement
                End If
                OnScroll(New ScrollEventArgs(scrollType, cValue))
            End If
        End Sub

        ''' <summary>
        ''' Resets the looks from the cursor's current position, read directly so it works from any
        ''' caller. It then ends any arrow or track press: all four press flags are cleared, the
        ''' timer stops and the bar repaints at once. cDragging is not touched.
        ''' </summary>
        Private Sub CheckMouseLocation()
            Dim ptMouse As Point = Me.PointToClient(Cursor.Position)

            If Me.ClientRectangle.Contains(ptMouse) Then
                cFarArrowState = ArrowState.Active
                cNearArrowState = ArrowState.Hover
            Else
                cFarArrowState = ArrowState.Default
                cNearArrowState = ArrowState.Normal
            End If

            cThumbState = If(Me.cThumbRect.Contains(ptMouse), ThumbState.Hover, ThumbState.Normal)

            ' A chain of copies: each flag takes the previous one's value, so all four end False.
            cNearTrackPressed = False
            cNearArrowPressed = cNearTrackPressed
            cFarTrackPressed = cNearArrowPressed
            cFarArrowPressed = cFarTrackPressed
            m_Timer.Stop()
            Me.Refresh()
        End Sub
#End Region

#Region "Helper Methode-Control"

        ''' <summary>
        ''' Every colour is derived from BackColor, so a change repaints all of it.
        ''' </summary>
        Private Sub ScrollBar_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Disposing the control also disposes the repeat timer.
        ''' </summary>
        Private Sub ScrollBar_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
            DisposeTimer()
        End Sub

        ''' <summary>
        ''' In the designer only, keeps the length at least both arrows plus 10 pixels (44 with
        ''' 17-pixel buttons) and fixes the thickness to cHeightWidth. At run time the bounds pass
        ''' through unchanged, and OnSizeChanged holds the thickness.
        ''' </summary>
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            If Me.DesignMode = True Then

                If SmTrackBarOrientation = Orientation.Vertical Then
                    If iHeight < 2 * cTotalButtonHeight + 10 Then
                        iHeight = 2 * cTotalButtonHeight + 10
                    End If

                    iWidth = cHeightWidth
                Else
                    If iWidth < 2 * cTotalButtonWidth + 10 Then
                        iWidth = 2 * cTotalButtonWidth + 10
                    End If

                    iHeight = cHeightWidth
                End If
            End If

            MyBase.SetBoundsCore(x, y, iWidth, iHeight, specified)
            If Me.DesignMode = True Then
                ReCalc()
            End If
        End Sub
#End Region

#Region "OtherMethode-Control"
        Private Sub DisposeTimer()

            ' Setting the field to Nothing afterwards makes a second call do nothing.
            If Not (m_Timer Is Nothing) Then
                m_Timer.Dispose()
                m_Timer = Nothing
            End If
        End Sub
#End Region

#Region "Property"

#Region "Property from UI"
        ''' <summary>
        ''' Repaints only on a real change; DrawBackground and DrawThumb read the flag.
        ''' </summary>
        <DefaultValue(True), Description("Enable/Disable gradient effects."), Category("NetScrollBar")> _
        Public Property GradientEnabled() As Boolean
            Get
                Return cGradientEnabled
            End Get
            Set(ByVal value As Boolean)

                If cGradientEnabled <> value Then
                    cGradientEnabled = value
                    Me.Invalidate()
                End If

            End Set
        End Property

        ''' <summary>
        ''' Ignores a value below SmallChange or below 2, and caps one above Maximum minus Minimum,
        ''' so 150 with the range 0 to 100 becomes 100. ReCalc follows because the thumb length
        ''' depends on it.
        ''' </summary>
        <DefaultValue(10), Description("Gets or sets the large change value."), Category("NetScrollBar")> _
        Public Property LargeChange() As Integer
            Get
                Return SmTrackBarLargeChange
            End Get
            Set(ByVal Value As Integer)

                If Value = SmTrackBarLargeChange Then Exit Property

                If Value < SmTrackBarSmallChange Then
                    Exit Property
                ElseIf Value < 2 Then 'Minimum 2
                    Exit Property
                ElseIf Value > SmTrackBarMax - SmTrackBarMin Then
                    SmTrackBarLargeChange = SmTrackBarMax - SmTrackBarMin
                Else

                    SmTrackBarLargeChange = Value

                End If

                ReCalc()
            End Set
        End Property

        ''' <summary>
        ''' Ignores a value below 1 or not above Minimum. A LargeChange wider than the new range is
        ''' cut to it, and ReCalc runs before the thumb moves so the position is clamped to the new
        ''' limits. A value above the new Maximum goes through Position and raises Scroll, so 80
        ''' becomes 50 when Maximum is set to 50. Otherwise the thumb moves without an event.
        ''' </summary>
        <Category("NetScrollBar"), DefaultValue(100), Description("Gets or sets the maximum value.")> _
        Public Property Maximum() As Integer
            Get
                Return SmTrackBarMax
            End Get
            Set(ByVal Value As Integer)

                If Value <> SmTrackBarMax Then
                    If Value < 1 Then
                        Exit Property
                    ElseIf Value <= SmTrackBarMin Then
                        Exit Property
                    Else
                        SmTrackBarMax = Value

                        If SmTrackBarLargeChange > SmTrackBarMax - SmTrackBarMin Then
                            SmTrackBarLargeChange = SmTrackBarMax - SmTrackBarMin
                        End If

                        ReCalc()

                        If cValue > Value Then
                            Position = SmTrackBarMax
                        Else
                            SetThumbPos(ThumbPosFromScrollPos)
                            Refresh()
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ignores a negative value or one not below Maximum. A value under the new Minimum is
        ''' raised to it directly, before ReCalc and without a Scroll event. LargeChange is then cut
        ''' to the new range and the thumb is placed again.
        ''' </summary>
        <Category("NetScrollBar"), Description("Gets or sets the minimum value."), DefaultValue(0)> _
        Public Property Minimum() As Integer
            Get
                Return SmTrackBarMin
            End Get
            Set(ByVal Value As Integer)

                If SmTrackBarMin <> Value Then
                    If Value < 0 Then
                        Exit Property

                    ElseIf Value >= SmTrackBarMax Then
                        Exit Property
                    Else
                        SmTrackBarMin = Value

                        If cValue < Value Then
                            cValue = Value
                        End If

                        If SmTrackBarLargeChange > SmTrackBarMax - SmTrackBarMin Then
                            SmTrackBarLargeChange = SmTrackBarMax - SmTrackBarMin
                        End If

                        ReCalc()

                        If cValue < Value Then
                            Position = Value
                        Else
                            SetThumbPos(ThumbPosFromScrollPos)
                            Refresh()
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Also switches the ScrollOrientation sent with scroll events. In the designer the width
        ''' and height are swapped so the bar turns on its side; at run time only the layout is
        ''' recalculated.
        ''' </summary>
        <Category("NetScrollBar"), Description("Gets or sets the orientation."), DefaultValue(GetType(Orientation), "Vertical")> _
        Public Property Orientation() As Orientation
            Get
                Return SmTrackBarOrientation
            End Get

            Set(ByVal Value As Orientation)

                If Value <> SmTrackBarOrientation Then
                    SmTrackBarOrientation = Value

                    If Value = Orientation.Vertical Then
                        SmTrackBarScrollOrientation = ScrollOrientation.VerticalScroll
                    Else
                        SmTrackBarScrollOrientation = ScrollOrientation.HorizontalScroll
                    End If

                    If Me.DesignMode = True Then Me.Size = New Size(Me.Height, Me.Width)

                    ReCalc()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Accepts only values of 1 or more and below LargeChange, so with LargeChange 10 the value
        ''' 10 is ignored. Rejected values are dropped without an error.
        ''' </summary>
        <Description("Gets or sets the small change value."), DefaultValue(1), Category("NetScrollBar")> _
        Public Property SmallChange() As Integer
            Get
                Return SmTrackBarSmallChange
            End Get
            Set(ByVal Value As Integer)

                If Value <> SmTrackBarSmallChange Then
                    If Value < 1 Then
                        Exit Property
                    ElseIf Value >= SmTrackBarLargeChange Then
                        Exit Property
                    Else
                        SmTrackBarSmallChange = Value
                        ReCalc()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ignores a value outside Minimum to Maximum rather than clamping it. An accepted value
        ''' moves the thumb, raises Scroll as ThumbPosition with -1 for the old value, and repaints
        ''' at once. Keys, the wheel and the Maximum setter all change the value through here.
        ''' </summary>
        <Category("NetScrollBar"), DefaultValue(0), Description("Gets or sets the current value.")> _
        Public Property Position() As Integer
            Get
                Return cValue
            End Get
            Set(ByVal Value As Integer)

                If cValue <> Value Then
                    If Value < SmTrackBarMin Then
                        Exit Property
                    ElseIf Value > SmTrackBarMax Then
                        Exit Property
                    Else
                        cValue = Value
                        SetThumbPos(ThumbPosFromScrollPos)
                        OnScroll(New ScrollEventArgs(ScrollEventType.ThumbPosition, -1, cValue, SmTrackBarScrollOrientation))
                        Refresh()
                    End If
                End If
            End Set
        End Property
#End Region

#Region "Property from Lowlevel"
        ''' <summary>
        ''' Stores the thickness in pixels as given, with no DPI scaling, then resizes the control
        ''' across its axis. The resize runs OnSizeChanged, which holds the new thickness and
        ''' recalculates the layout.
        ''' </summary>
        <DefaultValue(19), Description("Gets or sets the width (of a vertical scrollbar) or height (of a horizontal scrollbar)."), Category("NetScrollBar")> _
        Public Property HeightWidth() As Short
            Get
                Return cHeightWidth
            End Get
            Set(ByVal Value As Short)

                If cHeightWidth = Value Then Exit Property
                cHeightWidth = Value

                If Orientation = Orientation.Vertical Then
                    If Width = cHeightWidth Then Exit Property
                    Width = CInt(cHeightWidth)
                ElseIf Orientation = Orientation.Horizontal AndAlso Height <> cHeightWidth Then
                    Height = CInt(cHeightWidth)
                End If
            End Set
        End Property

#End Region

#Region "Hide Property"

#Region "Hide AutoScroll Property"
        ''' <summary>
        ''' Always reads as Nothing, which for a Point is (0, 0); writes are ignored.
        ''' </summary>
        <DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shadows Property AutoScrollOffset() As Point
            Get
                Return Nothing
            End Get
            Set(ByVal value As Point)

            End Set
        End Property
#End Region

#Region "Hide Causes Validation Property"
        ''' <summary>
        ''' Shadows, unlike Overrides, hides the base method only for calls made through a ScrollBar
        ''' reference; Control's own calls still run Control's version. The same holds for each
        ''' empty On...Changed method below.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnCausesValidationChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Always reads False and ignores writes.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shadows Property CausesValidation() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

#End Region

#Region "Hide BindingContext Property"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnBindingContextChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Does nothing; it is only hidden from the editor.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetBindings()

        End Sub

        ''' <summary>
        ''' Reads the base BindingContext; writes are ignored.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property BindingContext() As System.Windows.Forms.BindingContext
            Get
                Return MyBase.BindingContext
            End Get

            Set(ByVal value As System.Windows.Forms.BindingContext)

            End Set
        End Property

#End Region

#Region "Hide DataBindings Property"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property DataBindings() As System.Windows.Forms.ControlBindingsCollection

            Get
                ' Each read builds a new ControlBindingsCollection for this control, separate from
                ' the base one, and writes are ignored.
                Return New ControlBindingsCollection(Me)

            End Get
            Set(ByVal Value As ControlBindingsCollection)

            End Set
        End Property
#End Region

#Region "Hide BackGroundImage Property "
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnBackgroundImageChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Always reads Nothing, and any write clears the base image, so no background image is set
        ''' through this property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property BackgroundImage() As System.Drawing.Image
            Get
                Return Nothing

            End Get
            Set(ByVal value As System.Drawing.Image)
                MyBase.BackgroundImage = Nothing

            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnBackgroundImageLayoutChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Always reads None and forces the base layout to None on any write.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property BackgroundImageLayout() As System.Windows.Forms.ImageLayout
            Get
                Return ImageLayout.None
            End Get
            Set(ByVal value As System.Windows.Forms.ImageLayout)
                MyBase.BackgroundImageLayout = ImageLayout.None
            End Set
        End Property
#End Region

#Region "Hide Text Property"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnTextChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Passes straight through to the base Text; it is only hidden from the Properties window
        ''' and the editor.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property Text() As String
            Get
                Return MyBase.Text

            End Get
            Set(ByVal value As String)
                MyBase.Text = value

            End Set
        End Property
#End Region

#Region "Hide Font Property"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnFontChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Passes through to the base Font; it is only hidden.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font

            End Get
            Set(ByVal value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property
#End Region

#Region "Hide  ForeColor Property"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnForeColorChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Reads the base ForeColor; writes are ignored.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property ForeColor() As System.Drawing.Color
            Get
                Return MyBase.ForeColor

            End Get
            Set(ByVal value As System.Drawing.Color)

            End Set
        End Property
#End Region

#Region "Hide ImeMode Property"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnImeModeChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Passes through to the base ImeMode; it is only hidden.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property ImeMode() As System.Windows.Forms.ImeMode
            Get
                Return MyBase.ImeMode

            End Get
            Set(ByVal value As System.Windows.Forms.ImeMode)
                MyBase.ImeMode = value
            End Set
        End Property
#End Region

#Region "Hide Margin"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnMarginChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Reads the base Margin; writes are ignored.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property Margin() As System.Windows.Forms.Padding
            Get
                Return MyBase.Margin

            End Get
            Set(ByVal value As System.Windows.Forms.Padding)

            End Set
        End Property
#End Region

#Region "Hide maximum size"
        ''' <summary>
        ''' Reads the base value; writes are ignored and nothing is serialized.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property MaximumSize() As System.Drawing.Size
            Get
                Return MyBase.MaximumSize

            End Get
            Set(ByVal value As System.Drawing.Size)

            End Set
        End Property
#End Region

#Region "Hide minimum size"
        ''' <summary>
        ''' Reads the base value; writes are ignored and nothing is serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property MinimumSize() As System.Drawing.Size
            Get
                Return MyBase.MinimumSize

            End Get
            Set(ByVal value As System.Drawing.Size)

            End Set
        End Property
#End Region

#Region "Hide Padding"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnPaddingChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Reads the base Padding; writes are ignored.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property Padding() As System.Windows.Forms.Padding
            Get
                Return MyBase.Padding
            End Get
            Set(ByVal value As System.Windows.Forms.Padding)

            End Set
        End Property

#End Region

#Region "Hide RightToLeft"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Shadows Sub OnRightToLeftChanged(ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Reads the base RightToLeft; writes are ignored.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Shadows Property RightToLeft() As System.Windows.Forms.RightToLeft
            Get
                Return MyBase.RightToLeft

            End Get
            Set(ByVal value As System.Windows.Forms.RightToLeft)

            End Set
        End Property
#End Region
#End Region

#End Region

#Region "DPI"
        ''' <summary>
        ''' Reads the desktop window's DPI, taking the smaller of the horizontal and vertical values
        ''' so an uneven screen does not enlarge the bar.
        ''' </summary>
        Private Function DesktopDPI() As Integer
            Using g As Graphics = Graphics.FromHwnd(GetDesktopWindow)
                If g IsNot Nothing Then

                    Return CInt(Math.Min(g.DpiX, g.DpiY))
                Else
                    Return 0
                End If
            End Using
        End Function

        ''' <summary>
        ''' Rescales cHeightWidth from the DPI it was last expressed in to the desktop DPI, then
        ''' applies it as Width or Height, which runs OnSizeChanged and ReCalc. The product is
        ''' divided with integer division, so the result is rounded down: 19 at 144 DPI gives 2736
        ''' divided by 96, which is 28.5, kept as 28.
        ''' </summary>
        Private Sub ScaleThicknessToDpi()
            Dim dpi As Integer = DesktopDPI()
            ' A DPI of 0 from DesktopDPI falls back to m_DPI, giving a ratio of 1.
            If dpi = 0 Then dpi = m_DPI
            If dpi <> 0 Then
                Dim newSize As Single = (cHeightWidth * dpi) \ m_DPI

                If newSize > Fix(newSize) Then
                    newSize += 1
                End If

                cHeightWidth = CShort(newSize)
                ' The thickness is now in this DPI, so a later call scales it only by a change.
                m_DPI = dpi
            End If

            If Orientation = Orientation.Vertical Then
                Width = cHeightWidth
            Else
                Height = cHeightWidth
            End If
        End Sub

#End Region

#Region "Import API"
        ''' <summary>
        ''' User32's GetDesktopWindow returns the desktop window's handle, which DesktopDPI wraps in
        ''' a Graphics to read the DPI.
        ''' </summary>
        <DllImport("user32", EntryPoint:="GetDesktopWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

#End Region

    End Class
End Namespace
