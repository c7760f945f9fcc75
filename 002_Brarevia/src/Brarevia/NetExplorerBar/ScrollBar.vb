' A custom-drawn Windows Forms scroll bar that paints its own track, thumb and arrow buttons from
' BackColor and holds an integer value between Minimum and Maximum. A mouse press on an arrow or
' on the track sets one press flag. HandleScroll turns that flag into a new value, moves the thumb
' through GetSliderPosition and SetSliderPosition, and raises Scroll, and a timer keeps calling
' HandleScroll while the press lasts. Dragging the thumb goes the other way: OnMouseMove turns the
' thumb's pixel offset back into a value. Keyboard and wheel input go through ProcessDialogKey and
' the Position setter. The thickness across the scroll axis is held in m_HeightWidth, scaled to
' the desktop DPI and enforced on each resize.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports App.Toggles

#End Region

Namespace Brarevia.NetExplorerBar

    <ComponentModel.DefaultEvent("Scroll"), _
     ComponentModel.DefaultProperty("Value"), _
     ToolboxBitmapAttribute(GetType(ExplorerBar), "ScrollBar.bmp")> _
    Partial Public Class ScrollBar
        Inherits Control


        ''' <summary>
        ''' Win32 call that returns the desktop window handle. GetDeviceDPI builds a Graphics from
        ''' it to read the screen DPI, so the measurement works even before this control has a
        ''' window of its own.
        ''' </summary>
        <DllImport("user32", EntryPoint:="GetDesktopWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

#Region " Variables "

        ''' <summary>
        ''' Length of each arrow button along the scroll axis when vertical. The vertical track,
        ''' travel and paint insets subtract two of these, and it is also the height of the bitmap
        ''' that GetArrowImage builds.
        ''' </summary>
        Private m_ButtonSize As Integer = 17
        ''' <summary>
        ''' Horizontal counterpart of m_ButtonSize in the track and travel math, and the width of
        ''' the arrow bitmap before rotation.
        ''' </summary>
        Private m_ArrowSize As Integer = 15

        Private m_ArrowColor As Color = Color.FromArgb(93, 140, 201)

        ''' <summary>
        ''' Set while the left button is held on the down/right arrow; HandleScroll then steps by
        ''' SmallChange toward Maximum. OnMouseDown sets one of the four press flags per arrow or
        ''' track press.
        ''' </summary>
        Private m_DownBottomDown As Boolean
        Private m_Bottom As Rectangle
        Private m_DownPageDown As Boolean
        ''' <summary>
        ''' State of the down/right button. This button uses its own enum members (Enabled,
        ''' HoverEnd, Highlighted, PressedEnd, Unavailable), and the up button uses the other five.
        ''' </summary>
        Private m_MouseOverDownState As ArrowButtonState = ArrowButtonState.Enabled

        ''' <summary>
        ''' Area invalidated after HandleScroll changes the value.
        ''' </summary>
        Private m_TrackRegion As Rectangle
        ''' <summary>
        ''' Track segment painted as pressed while a page scroll is held. OnPaint sets only its
        ''' position and length on the scroll axis before each draw.
        ''' </summary>
        Private m_ClickRegion As Rectangle

        Private m_GradientEnabled As Boolean = True

        ''' <summary>
        ''' Step for page scrolling. The setters keep it no larger than Maximum - Minimum, at least
        ''' 2, and not below SmallChange.
        ''' </summary>
        Private m_LargeChange As Integer = 10
        Private m_Maximum As Integer = 100
        Private m_Minimum As Integer = 0
        Private m_Orientation As Orientation = Orientation.Vertical
        ''' <summary>
        ''' Copied into every ScrollEventArgs that carries an orientation. The Orientation setter
        ''' keeps it in step with m_Orientation.
        ''' </summary>
        Private m_ScrollOrientation As ScrollOrientation = ScrollOrientation.VerticalScroll
        Private m_SmallChange As Integer = 1
        ''' <summary>
        ''' Last pixel of the track on the scroll axis. OnPaint extends the pressed page-down
        ''' segment up to and including it.
        ''' </summary>
        Private m_TrackEnd As Integer
        ''' <summary>
        ''' Largest leading-edge coordinate the thumb may take. GetSliderPosition clamps to it, and
        ''' a drag past it pins the value to Maximum.
        ''' </summary>
        Private m_SliderMax As Integer
        ''' <summary>
        ''' True from a left press on the thumb until the left button is released. OnMouseMove maps
        ''' pointer motion to values only while it is set.
        ''' </summary>
        Private m_SliderDragging As Boolean
        ''' <summary>
        ''' Thumb length along a vertical axis, used by the travel-length math in GetSliderPosition
        ''' and OnMouseMove. m_ThumbWidth plays this part for horizontal bars.
        ''' </summary>
        Private m_ThumbLength As Integer
        ''' <summary>
        ''' Distance from the thumb's leading edge to the point where it was grabbed. Keeping this
        ''' offset holds the thumb steady under the pointer instead of letting its edge jump to the
        ''' pointer.
        ''' </summary>
        Private m_SliderDragDelta As Integer
        ''' <summary>
        ''' Thumb rectangle, hit-tested by the mouse handlers and drawn by DrawSlider. Here only its
        ''' leading coordinate changes, through SetSliderPosition.
        ''' </summary>
        Private m_Slider As Rectangle
        Private m_SliderState As ScrollPartState = ScrollPartState.Normal
        ''' <summary>
        ''' Smallest leading-edge coordinate the thumb may take. GetSliderPosition clamps to it, and
        ''' a drag before it pins the value to Minimum.
        ''' </summary>
        Private m_SliderMin As Integer
        Private m_ThumbWidth As Integer = 15
        ''' <summary>
        ''' WithEvents lets the Handles clause on Timer_Tick attach to whichever Timer is assigned.
        ''' The constructor's assignment hooks the handler up, and DisposeTimer's assignment of
        ''' Nothing unhooks it.
        ''' </summary>
        Private WithEvents m_Timer As Timer

        ''' <summary>
        ''' Set while the left button is held on the up/left arrow; HandleScroll then steps by
        ''' SmallChange toward Minimum.
        ''' </summary>
        Private m_DownTopUp As Boolean
        Private m_Up As Rectangle
        ''' <summary>
        ''' Set while the left button is held on the track before the thumb. HandleScroll pages
        ''' toward Minimum until the thumb passes the pressed point.
        ''' </summary>
        Private m_DownPageUp As Boolean
        Private m_MouseOverUpState As ArrowButtonState = ArrowButtonState.Normal

        ''' <summary>
        ''' Pointer coordinate on the scroll axis at the last track press or right press.
        ''' HandleScroll compares the thumb with it to stop paging once the thumb reaches the
        ''' pointer.
        ''' </summary>
        Private m_MouseDownPosition As Integer
        ''' <summary>
        ''' Current value, read and written through Position. The Position checks, GetNewValue and
        ''' the Minimum and Maximum setters keep it between m_Minimum and m_Maximum.
        ''' </summary>
        Private m_value As Integer
        ''' <summary>
        ''' Thickness across the scroll axis: Width when vertical, Height when horizontal. It starts
        ''' at 19 for 96 DPI and HandleDPI rescales it. OnSizeChanged and SetBoundsCore force the
        ''' control back to this thickness.
        ''' </summary>
        Private m_HeightWidth As Int16 = 19
        ''' <summary>
        ''' DPI that the current m_HeightWidth is sized for. It starts at 96, and HandleDPI replaces
        ''' it with the measured DPI after each rescale.
        ''' </summary>
        Private m_DefaultDPI As Integer = 96

#End Region

#Region " Event Regions "

        ''' <summary>
        ''' Raised through OnScroll for arrow steps, pages, thumb drags, keyboard moves and Position
        ''' changes. OldValue is -1 for EndScroll and ThumbPosition.
        ''' </summary>
        <System.ComponentModel.Description("This event will be generated when the scrollbar scrolled..")> _
        <ComponentModel.Category("NetScrollBar")> _
        Public Event Scroll As ScrollEventHandler

#End Region

#Region " Class initializations "

        ''' <summary>
        ''' The styles are set before any size work, so each later resize repaints through OnPaint
        ''' alone, double buffered.
        ''' </summary>
        <System.ComponentModel.Description("Create a new instance of the class.")> _
        Public Sub New()

            'set control styles
            SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            ' ResizeRedraw repaints the whole control on resize, because the track and thumb
            ' geometry depend on the size.
            SetStyle(ControlStyles.ResizeRedraw, True)
            ' Selectable lets the control take focus, which keyboard scrolling through
            ' ProcessDialogKey needs.
            SetStyle(ControlStyles.Selectable, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.UserPaint, True)

            ' HandleDPI runs first so its scaled thickness is in place before Height is set and
            ' FixVertical runs.
            HandleDPI()

            Me.Height = 200

            FixVertical()

            m_Timer = New Timer
            ' This interval is replaced in StartAutoRepeat before the timer is first started.
            m_Timer.Interval = 20

        End Sub

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Every color the control paints is derived from BackColor, so any change to it needs a
        ''' full repaint.
        ''' </summary>
        Private Sub ScrollBar_BackColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BackColorChanged
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Releases the auto-repeat timer together with the control.
        ''' </summary>
        Private Sub ScrollBar_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
            DisposeTimer()
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Builds a closed rounded-rectangle path from four quarter arcs. With a 15 x 17 rect and
        ''' radii of 2, each arc sits in a 4 x 4 box at a corner. A radius larger than half a side
        ''' is cut down to the side's length. The caller disposes the path.
        ''' </summary>
        Private Function RoundedRectangle(ByVal Rect As Rectangle, ByVal radiusX As Single, ByVal radiusY As Single) As GraphicsPath

            Dim Diameter As PointF
            Dim GrPath As GraphicsPath = New GraphicsPath

            ' radiusX and radiusY act as corner radii. Each diameter is capped at the rectangle's size and
            ' kept at least 1, so the arcs never get a zero size.
            Diameter = New PointF(Math.Min(radiusX * 2, Rect.Width), Math.Min(radiusY * 2, Rect.Height))
            Diameter.X = Math.Max(1.0!, Diameter.X)
            Diameter.Y = Math.Max(1.0!, Diameter.Y)

            ' The arcs run clockwise from the top-left corner at 180 degrees. CloseFigure joins
            ' the last arc back to the first, with straight edges between the arcs.
            GrPath.AddArc(Rect.X, Rect.Y, Diameter.X, Diameter.Y, 180.0!, 90.0!)
            GrPath.AddArc((Rect.Right - Diameter.X), Rect.Y, Diameter.X, Diameter.Y, 270.0!, 90.0!)
            GrPath.AddArc((Rect.Right - Diameter.X), (Rect.Bottom - Diameter.Y), Diameter.X, Diameter.Y, 0.0!, 90.0!)
            GrPath.AddArc(Rect.X, (Rect.Bottom - Diameter.Y), Diameter.X, Diameter.Y, 90.0!, 90.0!)
            GrPath.CloseFigure()

            Return GrPath

        End Function 'RoundedRectangle


        ''' <summary>
        ''' Renders one arrow button as a new m_ArrowSize x m_ButtonSize bitmap, unrotated.
        ''' DrawArrow rotates it, scales it to the button rectangle and disposes it. Matching states
        ''' of the up and down buttons produce the same look.
        ''' </summary>
        Private Function GetArrowImage(ByVal State As ArrowButtonState) As Image

            Dim active As Boolean
            Dim hover As Boolean
            Dim pressed As Boolean

            ' The bitmap is sized like a vertical button; horizontal buttons receive it rotated
            ' and then stretched to their rectangle.
            Dim bounds As Rectangle = New Rectangle(0, 0, Me.m_ArrowSize, Me.m_ButtonSize)
            Dim bmp As Bitmap = New Bitmap(bounds.Width, bounds.Height)

            'set active, hover and pressed values
            active = (State = ArrowButtonState.Highlighted OrElse State = ArrowButtonState.Active)
            ' Hover and pressed share the darker fill; only the border tells them apart.
            hover = (State = ArrowButtonState.Hover OrElse State = ArrowButtonState.HoverEnd)
            pressed = (State = ArrowButtonState.Pressed OrElse State = ArrowButtonState.PressedEnd)

            Using g As Graphics = Graphics.FromImage(bmp)

                g.SmoothingMode = SmoothingMode.AntiAlias

                Dim rect As Rectangle = New Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height)
                rect.X += 1
                rect.Y += 1
                rect.Width -= 1
                rect.Height -= 1

                'fill
                Dim fill As Color = BackColor

                ' MixColor of a color and its darker shade gives the color halfway between them.
                ' Hovered and pressed buttons are therefore half a step darker than BackColor.
                If hover OrElse pressed Then
                    fill = Me.MixColor(fill, ControlPaint.Dark(fill))
                End If

                Using brush As SolidBrush = New SolidBrush(fill)
                    g.FillRectangle(brush, bounds)
                End Using

                'border color
                Dim borderColor As Color = Me.MixColor(fill, ControlPaint.Dark(fill))
                ' Hover gets a border halfway toward a lighter shade. Pressed and every other
                ' state keep the halfway-darker border set above.
                If hover Then
                    borderColor = Me.MixColor(fill, ControlPaint.Light(fill))
                ElseIf pressed Then
                    borderColor = Me.MixColor(fill, ControlPaint.Dark(fill))
                End If

                'last small outer rect
                rect = New Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height)
                ' DrawRectangle covers Width + 1 by Height + 1 pixels, so shrinking by one keeps
                ' the right and bottom edges inside the bitmap.
                rect.Width -= 1
                rect.Height -= 1

                Using pen As Pen = New Pen(borderColor)
                    g.DrawRectangle(pen, rect)
                End Using

                'determine color
                Dim arrowColor As Color = ControlPaint.Dark(fill)

                ' Both disabled states draw the arrow in a light shade instead of a dark one.
                If State = ArrowButtonState.Unavailable OrElse State = ArrowButtonState.Disabled Then
                    arrowColor = ControlPaint.Light(fill)
                End If

                'draw arrow.
                Using arrowBmp As Bitmap = Me.ChangeColor(ImageResources.ScrollBarArrow, Color.White, fill, Color.Black, arrowColor)

                    'determine padding
                    Dim x As Integer = (bounds.Width \ 2) - (arrowBmp.Width \ 2)
                    ' Integer halves center the arrow. For an arrow image of 7 x 4 pixels in a 15
                    ' x 17 button, x = 7 - 3 = 4 and y = 8 - 2 = 6.
                    Dim y As Integer = (bounds.Height \ 2) - (arrowBmp.Height \ 2)

                    g.DrawImage(arrowBmp, x, y)

                End Using

            End Using

            ' The caller takes ownership of the returned bitmap and must dispose it.
            Return bmp

        End Function 'GetArrowImage

        ''' <summary>
        ''' Maps m_value to the thumb's leading-edge pixel. With a travel length of 166 and
        ''' m_ButtonSize 17, value 50 on a 0..100 range gives 0.5 * 166 + 17 = 100. The drag math in
        ''' OnMouseMove inverts this mapping.
        ''' </summary>
        Private Function GetSliderPosition() As Integer

            Dim offset As Integer
            Dim travelLength As Integer
            Dim percent As Single

            If (Me.m_Orientation = Orientation.Vertical) Then
                travelLength = Me.Height - (2 * Me.m_ButtonSize) - Me.m_ThumbLength
                offset = Me.m_ButtonSize
            Else
                ' In horizontal orientation, m_ArrowSize and m_ThumbWidth take the places that
                ' m_ButtonSize and m_ThumbLength hold in vertical orientation.
                travelLength = Me.Width - (2 * Me.m_ArrowSize) - Me.m_ThumbWidth
                offset = Me.m_ArrowSize
            End If

            'get range
            Dim valueRange As Integer = Me.m_Maximum - Me.m_Minimum
            ' When the range is zero, percent stays 0 and the thumb sits at the start offset.
            percent = 0

            If (valueRange <> 0) Then
                percent = (CType(Me.m_value, Single) - CType(Me.m_Minimum, Single)) / valueRange
            End If

            ' Convert.ToInt32 rounds to the nearest integer, with ties to even. The result is then
            ' clamped into m_SliderMin..m_SliderMax.
            Return Math.Max(Me.m_SliderMin, (Math.Min(Me.m_SliderMax, Convert.ToInt32(((percent * travelLength) + offset)))))


        End Function 'GetSliderPosition

        ''' <summary>
        ''' Thumb length, proportional to LargeChange over m_Maximum. With a 166-pixel track,
        ''' LargeChange 10 and Maximum 100, it is 16.6, rounded to 17. It is at least 10 pixels
        ''' unless the track itself is shorter, and never longer than the track. A zero Maximum or
        ''' zero LargeChange yields the whole track.
        ''' </summary>
        Private Function GetPageSize() As Integer

            'get range
            Dim trackLength As Integer

            If (Me.m_Orientation = Orientation.Vertical) Then
                trackLength = Me.Height - (2 * Me.m_ButtonSize)
            Else
                trackLength = Me.Width - (2 * Me.m_ArrowSize)
            End If

            If (Me.m_Maximum <> 0) AndAlso (Not Me.m_LargeChange = 0) Then
                Dim thumbLength As Single = CType(Me.m_LargeChange, Single) * trackLength / Me.m_Maximum

                Return CInt(Math.Min(trackLength, Math.Max(thumbLength, 10)))
            Else
                Return trackLength
            End If

        End Function 'GetPageSize

        ''' <summary>
        ''' Value one step from m_value; up means toward Minimum. smallStep picks SmallChange,
        ''' otherwise LargeChange, and the result is clamped to the range. From 95 with LargeChange
        ''' 10 and Maximum 100, a large step that is not up gives 105, clamped to 100.
        ''' </summary>
        Private Function GetNewValue(ByVal smallStep As Boolean, ByVal up As Boolean) As Integer

            Dim clickedValue As Integer

            If (up) Then
                Dim currentStep As Integer = Me.m_LargeChange
                If (smallStep) Then
                    currentStep = Me.m_SmallChange
                End If

                clickedValue = Me.m_value - currentStep
                If (clickedValue < Me.m_Minimum) Then
                    clickedValue = Me.m_Minimum
                End If
            Else
                clickedValue = Me.m_value + If(smallStep, Me.m_SmallChange, Me.m_LargeChange)
                If (clickedValue > Me.m_Maximum) Then
                    clickedValue = Me.m_Maximum
                End If
            End If

            Return clickedValue

        End Function 'GetNewValue

        ''' <summary>
        ''' Returns a new bitmap copied from source, with exact colorA pixels turned into colorB and
        ''' then exact colorC pixels into colorD. The caller disposes it. Only exact ARGB matches
        ''' change, so blended edge pixels keep their color.
        ''' </summary>
        Private Function ChangeColor(ByVal source As Bitmap, ByVal colorA As Color, ByVal colorB As Color, ByVal colorC As Color, ByVal colorD As Color) As Bitmap

            'make a copy of the bitmap
            Dim copy As Bitmap = New Bitmap(source)

            ' Each pass draws the copy over itself through a single-entry remap table.
            Using g As Graphics = Graphics.FromImage(copy)

                'change color
                Using attr As ImageAttributes = New ImageAttributes

                    'create maps
                    Dim mapA As ColorMap = New ColorMap
                    mapA.OldColor = colorA
                    mapA.NewColor = colorB

                    'set remap table
                    attr.SetRemapTable(New ColorMap() {mapA})

                    'draw image
                    g.DrawImage(copy, New Rectangle(0, 0, copy.Width, copy.Height), 0, 0, copy.Width, copy.Height, GraphicsUnit.Pixel, attr)

                End Using

                'change color
                Using attr As ImageAttributes = New ImageAttributes

                    'create maps
                    Dim mapC As ColorMap = New ColorMap
                    ' This second pass sees the result of the first. If colorB equals colorC,
                    ' pixels produced by the first pass become colorD too.
                    mapC.OldColor = colorC
                    mapC.NewColor = colorD

                    'set remap table
                    attr.SetRemapTable(New ColorMap() {mapC})

                    'draw image
                    g.DrawImage(copy, New Rectangle(0, 0, copy.Width, copy.Height), 0, 0, copy.Width, copy.Height, GraphicsUnit.Pixel, attr)

                End Using

            End Using

            'return
            Return copy

        End Function 'ChangeColor

        ''' <summary>
        ''' Per-channel midpoint of two colors, rounded down: half the absolute difference plus the
        ''' smaller value. Red 200 and 101 give 99 \ 2 + 101 = 150. The result stays within 0..255.
        ''' </summary>
        Private Function MixColor(ByVal first As Color, ByVal second As Color) As Color

            Dim alpha As Integer = (CInt(second.A) - CInt(first.A))
            Dim red As Integer = (CInt(second.R) - CInt(first.R))
            Dim green As Integer = (CInt(second.G) - CInt(first.G))
            Dim blue As Integer = (CInt(second.B) - CInt(first.B))

            alpha = (System.Math.Abs(alpha) \ 2) + System.Math.Min(second.A, first.A)
            red = (System.Math.Abs(red) \ 2) + System.Math.Min(second.R, first.R)
            green = (System.Math.Abs(green) \ 2) + System.Math.Min(second.G, first.G)
            blue = (System.Math.Abs(blue) \ 2) + System.Math.Min(second.B, first.B)

            Return Color.FromArgb(alpha, red, green, blue)

        End Function 'MixColor

#End Region

#Region " Overridden methods "

        ''' <summary>
        ''' Keyboard scrolling. Up and Down step by SmallChange, Page Up and Page Down by
        ''' LargeChange, and Home and End jump to the ends. Each handled key returns True so the
        ''' base class does not process it further. OnMouseWheel reuses the arrow keys.
        ''' </summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

            Dim keyUp As Keys = Keys.Up
            Dim keyDown As Keys = Keys.Down

            ' Horizontal bars use Left/Right in place of Up/Down. Arrow steps go through the
            ' Position setter, which ignores out-of-range values rather than clamping them. At
            ' value 99 with SmallChange 5 and Maximum 100, Down gives 104 and the value stays 99.
            If Me.m_Orientation = Orientation.Horizontal Then
                keyUp = Keys.Left
                keyDown = Keys.Right
            End If

            'process keys
            If (keyData = keyUp) Then
                'decrement
                Me.Position = Me.Position - Me.m_SmallChange
                Return True
            ElseIf (keyData = keyDown) Then
                'increment
                Me.Position = Me.Position + Me.m_SmallChange
                Return True
            ElseIf (keyData = Keys.Prior) Then
                'page decrement
                Me.Position = Me.GetNewValue(False, True)
                Return True
            ElseIf (keyData = Keys.Next) Then
                'page increment
                Dim newValue As Integer = Me.m_value + Me.m_LargeChange

                ' Page Down clamps on its own: from 95 with LargeChange 10, it sets Maximum, 100.
                ' Page Up gets the same clamping from GetNewValue.
                If (newValue > Me.m_Maximum) Then
                    Me.Position = Me.m_Maximum
                Else
                    Me.Position = Me.Position + Me.m_LargeChange
                End If

                Return True

            ElseIf (keyData = Keys.Home) Then

                'set to min
                Me.Position = Me.m_Minimum
                Return True

            ElseIf (keyData = Keys.End) Then

                'set to max
                Me.Position = Me.m_Maximum
                Return True

            End If

            ' Other keys, such as Tab, go to the base class for normal dialog handling.
            Return MyBase.ProcessDialogKey(keyData)

        End Function 'ProcessDialogKey

        ''' <summary>
        ''' Moves only the thumb's leading coordinate on the scroll axis. Its size and its
        ''' cross-axis position are left as they are, and nothing is repainted here.
        ''' </summary>
        Private Sub SetSliderPosition(ByVal pixels As Int32)

            If (Me.m_Orientation = Orientation.Vertical) Then
                Me.m_Slider.Y = pixels
            Else
                Me.m_Slider.X = pixels
            End If

        End Sub

        ''' <summary>
        ''' Draws one arrow button into r, skipping empty rectangles and areas outside the clip. The
        ''' bitmap is built fresh for each paint and disposed after drawing.
        ''' </summary>
        Private Sub DrawArrow(ByVal g As Graphics, ByVal r As Rectangle, ByVal state As ArrowButtonState, ByVal up As Boolean)

            'check rect
            If (r.IsEmpty) Then
                Exit Sub
            End If
            If (r.Height = 0) Then
                Exit Sub
            End If
            If (r.Width = 0) Then
                Exit Sub
            End If

            'check graphics
            If (g.IsVisibleClipEmpty) Then
                Exit Sub
            End If

            'only draw visible bounds
            If (Not g.VisibleClipBounds.IntersectsWith(r)) Then
                Exit Sub
            End If

            'draw image
            Using img As Image = Me.GetArrowImage(state)
                ' The unrotated bitmap serves the down button. Up turns it 180 degrees; horizontal
                ' bars turn it 90 degrees for left or 270 for right. DrawImage then scales it to
                ' r.
                If (Me.m_Orientation = Orientation.Vertical) Then
                    If (up) Then
                        img.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    End If

                    g.DrawImage(img, r)
                Else
                    'rotate
                    If (up) Then
                        img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    Else
                        img.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    End If

                    g.DrawImage(img, r)
                End If
            End Using

        End Sub 'DrawArrow

        ''' <summary>
        ''' Paints the whole client area, then a darker one-pixel border. The fill is a gradient
        ''' across the bar's thickness, from a very light shade to BackColor, or a flat light color
        ''' when gradients are off.
        ''' </summary>
        Private Sub DrawScrollBarBackground(ByVal g As Graphics, ByVal r As Rectangle)

            'check rect
            If (r.IsEmpty) Then
                Exit Sub
            End If
            If (r.Height = 0) Then
                Exit Sub
            End If
            If (r.Width = 0) Then
                Exit Sub
            End If

            'check graphics
            If (g.IsVisibleClipEmpty) Then
                Exit Sub
            End If

            'only draw visible bounds
            If (Not g.VisibleClipBounds.IntersectsWith(r)) Then
                Exit Sub
            End If

            g.SmoothingMode = SmoothingMode.AntiAlias

            Dim newRegion As Rectangle = r

            If (Me.m_GradientEnabled) Then

                ' Vertical bars shade left to right and horizontal bars top to bottom, so the
                ' gradient always runs across the thickness.
                If (Me.m_Orientation = Orientation.Vertical) Then
                    'draw background
                    Using brush As LinearGradientBrush = New LinearGradientBrush(newRegion, ControlPaint.LightLight(Me.BackColor), Me.BackColor, LinearGradientMode.Horizontal)
                        g.FillRectangle(brush, newRegion)
                    End Using
                Else
                    'draw background
                    Using brush As LinearGradientBrush = New LinearGradientBrush(newRegion, ControlPaint.LightLight(Me.BackColor), Me.BackColor, LinearGradientMode.Vertical)
                        g.FillRectangle(brush, newRegion)
                    End Using
                End If

            Else

                'draw background
                Using brush As SolidBrush = New SolidBrush(MixColor(ControlPaint.LightLight(Me.BackColor), ControlPaint.Light(Me.BackColor)))
                    ' Flat fill halfway between the LightLight and Light shades of BackColor.
                    g.FillRectangle(brush, newRegion)
                End Using

            End If

            'draw border
            Using pen As Pen = New Pen(ControlPaint.Dark(Me.BackColor))
                ' r is a local copy, so shrinking it for DrawRectangle's extra pixel does not
                ' affect the caller.
                r.Width -= 1
                r.Height -= 1
                g.DrawRectangle(pen, r)
            End Using

        End Sub 'DrawScrollBarBackground

        ''' <summary>
        ''' Paints the thumb in r: a fill, a rounded border of radius 2 and, when the control is
        ''' enabled, a centered grip image. Hover and Pressed darken the fill by half a step; Normal
        ''' and Track look the same.
        ''' </summary>
        Private Sub DrawSlider(ByVal g As Graphics, ByVal r As Rectangle, ByVal state As ScrollPartState)

            'check rect
            If (r.IsEmpty) Then
                Exit Sub
            End If
            If (r.Height = 0) Then
                Exit Sub
            End If
            If (r.Width = 0) Then
                Exit Sub
            End If

            'check graphics
            If (g.IsVisibleClipEmpty) Then
                Exit Sub
            End If

            'only draw visible bounds
            If (Not g.VisibleClipBounds.IntersectsWith(r)) Then
                Exit Sub
            End If

            ' A disabled control shows no thumb at all.
            If (state = ScrollPartState.Disabled) Then
                Exit Sub
            End If

            g.SmoothingMode = SmoothingMode.AntiAlias

            'set base color
            Dim baseColor As Color = BackColor

            'determine fill color
            If (state = ScrollPartState.Hover) OrElse (state = ScrollPartState.Pressed) Then
                baseColor = Me.MixColor(baseColor, ControlPaint.Dark(baseColor))
            End If

            If Me.m_GradientEnabled Then

                'draw back ground
                Dim gradientMode As LinearGradientMode

                ' The gradient runs across the thumb's thickness, from baseColor to a shade half a
                ' step darker.
                If ((Orientation = Windows.Forms.Orientation.Horizontal)) Then
                    gradientMode = LinearGradientMode.Vertical
                Else
                    gradientMode = LinearGradientMode.Horizontal
                End If

                Using brush As LinearGradientBrush = New LinearGradientBrush(r, baseColor, Me.MixColor(baseColor, ControlPaint.Dark(baseColor)), gradientMode)
                    g.FillRectangle(brush, r)
                End Using
            Else
                Using brush As SolidBrush = New SolidBrush(baseColor)
                    g.FillRectangle(brush, r)
                End Using
            End If

            'draw border
            Dim borderColor As Color = Me.MixColor(baseColor, ControlPaint.Dark(baseColor))

            ' Same border rule as GetArrowImage: hover shifts toward lighter, and every other
            ' state toward darker.
            If (state = ScrollPartState.Hover) Then
                borderColor = Me.MixColor(baseColor, ControlPaint.Light(baseColor))
            ElseIf (state = ScrollPartState.Pressed) Then
                borderColor = Me.MixColor(baseColor, ControlPaint.Dark(baseColor))
            End If

            Using pen As Pen = New Pen(borderColor)
                Using gr As GraphicsPath = Me.RoundedRectangle(r, 2.0!, 2.0!)
                    g.DrawPath(pen, gr)
                End Using
            End Using

            'draw grip

            If (Me.Enabled) Then

                ' The grip resource is recolored: white becomes the lightest shade of the fill and
                ' black a darker shade. It is rotated 90 degrees for horizontal bars.
                Using img As Image = Me.ChangeColor(ImageResources.ScrollBarGrip, Color.White, ControlPaint.LightLight(baseColor), Color.Black, ControlPaint.Dark(baseColor))

                    'determine area
                    Dim gripRegion As Rectangle = r
                    If (Me.m_Orientation = Orientation.Horizontal) Then
                        img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    End If

                    'determine area
                    gripRegion.X += (gripRegion.Width \ 2) - (img.Width \ 2)
                    ' The grip is centered in the thumb by integer halves, then pushed down one
                    ' pixel.
                    gripRegion.Y += ((gripRegion.Height \ 2) - (img.Height \ 2)) + 1
                    gripRegion.Width = img.Width
                    gripRegion.Height = img.Height
                    g.DrawImage(img, gripRegion)
                End Using
            End If

        End Sub 'DrawSlider

        ''' <summary>
        ''' Fills r with BackColor only for the Pressed state; other states paint nothing. OnPaint
        ''' uses the pressed fill to mark the track segment being paged.
        ''' </summary>
        Private Sub DrawThumbBar(ByVal g As Graphics, ByVal r As Rectangle, ByVal state As ScrollPartState)


            'check graphics, rect, etc..

            If (r.Width <= 0) Then
                Return
            End If

            If (r.Height <= 0) Then
                Return
            End If

            If (g.IsVisibleClipEmpty) Then
                Return
            End If

            'only draw within visible bounds
            If (Not g.VisibleClipBounds.IntersectsWith(r)) Then
                Return
            End If

            'paint bar
            If (state = ScrollPartState.Pressed) Then
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

                'fill area
                Using brush As SolidBrush = New SolidBrush(BackColor)
                    g.FillRectangle(brush, r)
                End Using
            End If

        End Sub 'DrawThumbBar

        ''' <summary>
        ''' Two-speed auto-repeat. The first call starts the timer with a 600 ms delay, and a call
        ''' while it runs switches it to 10 ms. The first tick's HandleScroll calls back here, so a
        ''' held press waits 600 ms and then repeats every 10 ms for as long as the value keeps
        ''' changing.
        ''' </summary>
        Private Sub StartAutoRepeat()

            'start timer
            If (Not Me.m_Timer.Enabled) Then
                Me.m_Timer.Interval = 600
                Me.m_Timer.Start()
            Else
                Me.m_Timer.Interval = 10
            End If

        End Sub 'StartAutoRepeat

#End Region

#Region " Overridden event handlers "


        ''' <summary>
        ''' Each tick repeats the held press through HandleScroll. The timer is stopped by OnMouseUp
        ''' and by HandleMouseLeave, which HandleScroll also calls once a page scroll reaches the
        ''' pointer.
        ''' </summary>
        Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
            Me.HandleScroll(True)
        End Sub

#End Region

#Region " Overridable methods "

        ''' <summary>
        ''' Enabled and disabled each map to fixed states. Disabling gives the thumb its Disabled
        ''' state, which makes DrawSlider hide it.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
            MyBase.OnEnabledChanged(e)

            'set states
            If Me.Enabled Then
                Me.m_SliderState = ScrollPartState.Normal
                Me.m_MouseOverUpState = ArrowButtonState.Normal
                Me.m_MouseOverDownState = ArrowButtonState.Enabled
            Else
                Me.m_SliderState = ScrollPartState.Disabled
                Me.m_MouseOverUpState = ArrowButtonState.Disabled
                Me.m_MouseOverDownState = ArrowButtonState.Unavailable
            End If

            ' Refresh repaints at once rather than waiting for the next paint message.
            Me.Refresh()
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)

            License.LicenseControl()

        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
            MyBase.OnHandleCreated(e)

            HandleDPI()

        End Sub

        ''' <summary>
        ''' Left presses are hit-tested in order: thumb, up arrow, down arrow, and the rest of the
        ''' control counts as track. Each case sets one flag. Every case except the thumb calls
        ''' HandleScroll at once, so the first step happens on the press, before any timer tick.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

            MyBase.OnMouseDown(e)

            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim point As Point = e.Location
                If Me.m_Slider.Contains(point) Then
                    Me.m_SliderDragging = True
                    ' For example, a thumb at Y 60 grabbed at Y 65 gives a delta of 5. OnMouseMove
                    ' subtracts it so the thumb's top stays 5 pixels above the pointer.
                    Me.m_SliderDragDelta = If(Me.m_Orientation = Windows.Forms.Orientation.Vertical, point.Y - Me.m_Slider.Y, point.X - Me.m_Slider.X)
                    Me.m_SliderState = ScrollPartState.Pressed
                    Me.Invalidate(Me.m_Slider)
                ElseIf Me.m_Up.Contains(point) Then
                    Me.m_DownTopUp = True
                    Me.m_MouseOverUpState = ArrowButtonState.Pressed
                    Me.Invalidate(Me.m_Up)
                    Me.HandleScroll(True)
                ElseIf Me.m_Bottom.Contains(point) Then
                    Me.m_DownBottomDown = True
                    Me.m_MouseOverDownState = ArrowButtonState.PressedEnd
                    Me.Invalidate(Me.m_Bottom)
                    Me.HandleScroll(True)
                Else
                    ' A press before the thumb's leading edge pages toward Minimum. A press past
                    ' the thumb pages toward Maximum.
                    Me.m_MouseDownPosition = If(Me.m_Orientation = Windows.Forms.Orientation.Vertical, point.Y, point.X)
                    If (Me.m_MouseDownPosition < If(Me.m_Orientation = Windows.Forms.Orientation.Vertical, Me.m_Slider.Y, Me.m_Slider.X)) Then
                        Me.m_DownPageUp = True
                    Else
                        Me.m_DownPageDown = True
                    End If
                    Me.HandleScroll(True)
                End If
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                ' A right press only records the position; it sets no flag and scrolls nothing.
                Me.m_MouseDownPosition = If(Me.m_Orientation = Windows.Forms.Orientation.Vertical, e.Y, e.X)
            End If

        End Sub

        ''' <summary>
        ''' Pointer inside the control but on no part. Active, Highlighted and Track are the
        ''' in-control resting states that OnMouseMove and HandleMouseLeave also use.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            MyBase.OnMouseEnter(e)
            Me.m_MouseOverDownState = ArrowButtonState.Highlighted
            Me.m_MouseOverUpState = ArrowButtonState.Active
            Me.m_SliderState = ScrollPartState.Track
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            MyBase.OnMouseLeave(e)
            Me.HandleMouseLeave()
        End Sub

        ''' <summary>
        ''' During a left drag of the thumb, converts the pointer into a value and raises
        ''' ThumbTrack. With no left drag, it updates hover states, or resets through
        ''' HandleMouseLeave when the pointer is outside.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)

            If (e.Button = Windows.Forms.MouseButtons.Left) Then
                If (Me.m_SliderDragging = True) Then
                    'dragging state
                    Dim old As Integer = Me.m_value
                    ' While dragging, the arrows return to their in-control resting states.
                    Me.m_MouseOverUpState = ArrowButtonState.Active
                    Me.m_MouseOverDownState = ArrowButtonState.Highlighted

                    'get current mouse pos;
                    Dim sliderPos As Integer = If(Me.m_Orientation = Windows.Forms.Orientation.Vertical, e.Location.Y, e.Location.X)

                    'check pos
                    If (sliderPos <= (Me.m_SliderMin + Me.m_SliderDragDelta)) Then
                        'min
                        Me.SetSliderPosition(Me.m_SliderMin)
                        ' Reached when the pointer, less the grab offset, is at or before
                        ' m_SliderMin. With m_SliderMin 18 and a delta of 5, any pointer position
                        ' up to 23 pins the thumb and value to Minimum. The next branch mirrors
                        ' this for m_SliderMax.
                        Me.m_value = Me.m_Minimum
                    ElseIf (sliderPos >= Me.m_SliderMax + Me.m_SliderDragDelta) Then
                        'max
                        Me.SetSliderPosition(Me.m_SliderMax)
                        Me.m_value = Me.m_Maximum
                    Else
                        ' Between the limits the thumb follows the pointer, and its new pixel
                        ' position is turned back into a value.
                        Me.SetSliderPosition(sliderPos - Me.m_SliderDragDelta)

                        'further calculations
                        Dim travelLength As Integer
                        Dim offset As Integer
                        Dim thumbPos As Integer

                        'get values
                        If (Me.m_Orientation = Windows.Forms.Orientation.Vertical) Then
                            travelLength = Me.Height - (2 * Me.m_ButtonSize) - Me.m_ThumbLength
                            thumbPos = Me.m_Slider.Y
                            offset = Me.m_ButtonSize
                        Else
                            travelLength = Me.Width - (2 * Me.m_ArrowSize) - Me.m_ThumbWidth
                            thumbPos = Me.m_Slider.X
                            offset = Me.m_ArrowSize
                        End If

                        Dim percent As Single = 0

                        If (travelLength <> 0) Then
                            ' This is the inverse of GetSliderPosition. With the same example
                            ' (length 166, m_ButtonSize 17), a slider at Y = 100 gives (100 - 17)
                            ' / 166 = 0.5, which is value 50 on a 0..100 range. A zero length
                            ' leaves percent at 0 and avoids a division by zero.
                            percent = CType(thumbPos - offset, Single) / CType(travelLength, Single)
                        End If

                        ' CInt rounds to the nearest integer, with ties to even. A percent of 0.25
                        ' on a 0..10 range gives 2.5, which becomes 2.
                        Me.m_value = CInt((percent * (Me.m_Maximum - Me.m_Minimum)) + Me.m_Minimum)

                    End If

                    ' Only an actual value change raises ThumbTrack and repaints, so moves within
                    ' one value step stay silent.
                    If (old <> Me.m_value) Then
                        Me.OnScroll(New ScrollEventArgs(ScrollEventType.ThumbTrack, old, Me.m_value, Me.m_ScrollOrientation))
                        Me.Refresh()
                    End If
                End If
            Else
                ' With a left button up, motion outside the client rectangle resets hover and
                ' press state as if the pointer had left.
                If (Not Me.ClientRectangle.Contains(e.Location)) Then
                    Me.HandleMouseLeave()
                Else
                    ' Hover tracking runs only when no button is held.
                    If (e.Button = Windows.Forms.MouseButtons.None) Then
                        'hover
                        If (Me.m_Up.Contains(e.Location)) Then
                            Me.m_MouseOverUpState = ArrowButtonState.Hover
                            Me.Invalidate(Me.m_Up)
                        ElseIf (Me.m_Bottom.Contains(e.Location)) Then
                            Me.m_MouseOverDownState = ArrowButtonState.HoverEnd
                            Me.Invalidate(Me.m_Bottom)
                        ElseIf (Me.m_Slider.Contains(e.Location)) Then
                            Me.m_SliderState = ScrollPartState.Hover
                            Me.Invalidate(Me.m_Slider)
                        ElseIf (Me.ClientRectangle.Contains(e.Location)) Then
                            ' Pointer over the bare track: all parts take their resting states and
                            ' the whole control repaints.
                            Me.m_MouseOverUpState = ArrowButtonState.Active
                            Me.m_MouseOverDownState = ArrowButtonState.Highlighted
                            Me.m_SliderState = ScrollPartState.Track
                            Me.Invalidate()
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' A left release ends a thumb drag with EndScroll, or clears the press flag that is set
        ''' and stops auto-repeat. The final Invalidate repaints the control without the pressed
        ''' look.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)

            If (e.Button = Windows.Forms.MouseButtons.Left) Then

                If Me.m_SliderDragging Then
                    Me.m_SliderDragging = False
                    Me.m_SliderState = ScrollPartState.Normal
                    ' EndScroll carries -1 as the old value, along with the value the drag settled
                    ' on.
                    Me.OnScroll(New ScrollEventArgs(ScrollEventType.EndScroll, -1, Me.m_value, Me.m_ScrollOrientation))
                Else
                    ' OnMouseDown sets one of these flags for each arrow or track press. The
                    ' release clears it and stops the auto-repeat timer.
                    If (Me.m_DownTopUp) Then
                        Me.m_DownTopUp = False
                        Me.m_MouseOverUpState = ArrowButtonState.Normal
                        Me.m_Timer.Stop()
                    ElseIf (Me.m_DownBottomDown) Then
                        Me.m_DownBottomDown = False
                        Me.m_MouseOverDownState = ArrowButtonState.Enabled
                        Me.m_Timer.Stop()
                    ElseIf (Me.m_DownPageUp) Then
                        Me.m_DownPageUp = False
                        Me.m_Timer.Stop()
                    ElseIf (Me.m_DownPageDown) Then
                        Me.m_DownPageDown = False
                        Me.m_Timer.Stop()
                    End If
                End If

                'refesh to left mouse button control
                Me.Invalidate()

            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)

            MyBase.OnMouseWheel(e)

            ' ProcessDialogKey is called once per event, whatever the size of Delta, with the key
            ' pair of the orientation.
            Dim horizontal As Boolean = (Me.m_Orientation = Orientation.Horizontal)
            If (e.Delta > 0) Then
                Dim result As Boolean = ProcessDialogKey(If(horizontal, Keys.Left, Keys.Up))
            ElseIf (e.Delta < 0) Then
                ProcessDialogKey(If(horizontal, Keys.Right, Keys.Down))
            End If

        End Sub

        ''' <summary>
        ''' Paints back to front: the background over the whole control, the track, the thumb, both
        ''' arrows, and last the pressed track segment while a page scroll is held.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            ' Smoothing starts off, but DrawScrollBarBackground turns it on, so the parts drawn
            ' after it are antialiased.
            e.Graphics.SmoothingMode = SmoothingMode.None

            'paint components
            Dim centerRegion As Rectangle = Me.ClientRectangle

            'slider area
            If (Me.m_Orientation = Windows.Forms.Orientation.Vertical) Then
                ' The track is the client area inset by one pixel on each side and by one arrow
                ' button at each end. A vertical 19 x 200 bar with m_ButtonSize 17 gives X 1, Y
                ' 18, 17 wide and 164 high.
                centerRegion.X += 1
                centerRegion.Y += Me.m_ButtonSize + 1
                centerRegion.Width -= 2
                centerRegion.Height -= (Me.m_ButtonSize * 2) + 2
            Else
                centerRegion.X += Me.m_ArrowSize + 1
                centerRegion.Y += 1
                centerRegion.Width -= (Me.m_ArrowSize * 2) + 2
                centerRegion.Height -= 2
            End If

            'paint background
            DrawScrollBarBackground(e.Graphics, Me.ClientRectangle)

            'paint control
            DrawThumbBar(e.Graphics, centerRegion, ScrollPartState.Normal)

            'paint slider
            DrawSlider(e.Graphics, Me.m_Slider, Me.m_SliderState)

            'first up/left button
            DrawArrow(e.Graphics, Me.m_Up, Me.m_MouseOverUpState, True)

            'second down/right button
            DrawArrow(e.Graphics, Me.m_Bottom, Me.m_MouseOverDownState, False)

            'paint pressed track area

            If (Me.m_DownPageUp) Then
                ' Page up marks the track from m_SliderMin to the thumb's leading edge. With
                ' m_SliderMin 18 and the thumb at Y 100, the segment is Y 18 with height 82.
                If (Me.m_Orientation = Windows.Forms.Orientation.Vertical) Then
                    Me.m_ClickRegion.Y = Me.m_SliderMin
                    Me.m_ClickRegion.Height = (Me.m_Slider.Y - Me.m_SliderMin)
                Else
                    Me.m_ClickRegion.X = Me.m_SliderMin
                    Me.m_ClickRegion.Width = (Me.m_Slider.X - Me.m_SliderMin)
                End If
                Me.DrawThumbBar(e.Graphics, Me.m_ClickRegion, ScrollPartState.Pressed)
            ElseIf (Me.m_DownPageDown) Then

                ' Page down marks the track from just past the thumb to m_TrackEnd inclusive. A
                ' thumb bottom of 116 and m_TrackEnd 182 give Y 117 with height 66.
                If (Me.m_Orientation = Windows.Forms.Orientation.Vertical) Then
                    Me.m_ClickRegion.Y = Me.m_Slider.Bottom + 1
                    Me.m_ClickRegion.Height = (Me.m_TrackEnd - Me.m_ClickRegion.Y) + 1
                Else
                    Me.m_ClickRegion.X = Me.m_Slider.Right + 1
                    Me.m_ClickRegion.Width = (Me.m_TrackEnd - Me.m_ClickRegion.X) + 1
                End If

                Me.DrawThumbBar(e.Graphics, Me.m_ClickRegion, ScrollPartState.Pressed)
            End If

        End Sub

        ''' <summary>
        ''' Overridable hook through which every Scroll event is raised; derived classes can
        ''' override it to see each scroll.
        ''' </summary>
        Protected Overridable Sub OnScroll(ByVal e As ScrollEventArgs)
            RaiseEvent Scroll(Me, e)
        End Sub

        ''' <summary>
        ''' Pins the thickness across the scroll axis to m_HeightWidth before the base class raises
        ''' SizeChanged. FixVertical is then called with the final size.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)

            If (Me.m_Orientation = Orientation.Vertical) Then
                ' Setting Width here resizes the control again and re-enters this method, which
                ' then finds the width matching and carries on.
                If (Me.Width <> Me.m_HeightWidth) Then
                    Me.Width = Me.m_HeightWidth
                End If
            ElseIf (Me.m_Orientation = Orientation.Horizontal) Then
                If (Me.Height <> Me.m_HeightWidth) Then
                    Me.Height = Me.m_HeightWidth
                End If
            End If

            MyBase.OnSizeChanged(e)
            Me.FixVertical()
        End Sub

        ''' <summary>
        ''' Performs one step of the held press. The flags choose a small step (arrow) or a page
        ''' (track), and a page moves only while the thumb has not yet reached the pressed point.
        ''' The value comes from GetNewValue, the thumb position from GetSliderPosition or the end
        ''' limits, and then Scroll is raised. Both OnMouseDown and Timer_Tick pass True for start.
        ''' </summary>
        Private Sub HandleScroll(ByVal start As Boolean)

            Dim originalValue As Integer
            Dim scrollType As ScrollEventType

            Dim relativeThumbTop As Integer
            Dim thumbSize As Integer

            originalValue = Me.m_value
            scrollType = ScrollEventType.First

            If (Me.m_Orientation = Orientation.Vertical) Then
                relativeThumbTop = Me.m_Slider.Y
                thumbSize = Me.m_Slider.Height
            Else
                relativeThumbTop = Me.m_Slider.X
                thumbSize = Me.m_Slider.Width
            End If

            ' For example, a thumb at Y 40 that is 17 long, with the press at Y 120: 57 < 120, so
            ' a page down happens. Once the thumb's trailing edge reaches the press point, paging
            ' stops.
            If (Me.m_DownBottomDown) OrElse (Me.m_DownPageDown AndAlso (relativeThumbTop + thumbSize) < Me.m_MouseDownPosition) Then
                scrollType = If(Me.m_DownBottomDown, ScrollEventType.SmallIncrement, ScrollEventType.LargeIncrement)
                'increment
                Me.m_value = Me.GetNewValue(Me.m_DownBottomDown, False)
                ' Reaching Maximum snaps the thumb to m_SliderMax and reports the step as Last.
                If (Me.m_value = Me.m_Maximum) Then
                    Me.SetSliderPosition(Me.m_SliderMax)
                    scrollType = ScrollEventType.Last
                Else
                    Me.SetSliderPosition(Math.Min(Me.m_SliderMax, Me.GetSliderPosition()))
                End If
            ElseIf (Me.m_DownTopUp) OrElse (Me.m_DownPageUp AndAlso relativeThumbTop > Me.m_MouseDownPosition) Then

                'decrement
                scrollType = If(Me.m_DownTopUp, ScrollEventType.SmallDecrement, ScrollEventType.LargeDecrement)
                Me.m_value = Me.GetNewValue(Me.m_DownTopUp, True)

                ' Reaching Minimum snaps the thumb to m_SliderMin and reports the step as First.
                If (Me.m_value = Me.m_Minimum) Then
                    'Minimum value
                    Me.SetSliderPosition(Me.m_SliderMin)
                    scrollType = ScrollEventType.First
                Else
                    'Move to correct position
                    Me.SetSliderPosition(Math.Max(Me.m_SliderMin, Me.GetSliderPosition()))
                End If
            ElseIf (Not Me.m_DownTopUp OrElse relativeThumbTop <> Me.m_SliderMin) _
                        AndAlso (Not Me.m_DownBottomDown OrElse relativeThumbTop <> Me.m_SliderMax) Then
                ' Reached when neither branch applies. Both arrow flags are then false, so this
                ' condition holds, all press state is reset and the timer stops. This is how a
                ' page scroll ends once the thumb reaches the pointer.
                Me.HandleMouseLeave()
                Return
            End If

            If (originalValue <> Me.m_value) Then
                Me.OnScroll(New ScrollEventArgs(scrollType, originalValue, Me.m_value, Me.m_ScrollOrientation))

                'make sure control is invalidated
                Me.Invalidate(Me.m_TrackRegion)

                ' Timer_Tick also passes True. So every tick that changes the value calls
                ' StartAutoRepeat, which keeps the fast repeat interval.
                If (start) Then
                    Me.StartAutoRepeat()
                End If
            Else
                'set drag type
                If (Me.m_DownTopUp) Then
                    scrollType = ScrollEventType.SmallDecrement
                ElseIf (Me.m_DownBottomDown) Then
                    scrollType = ScrollEventType.SmallIncrement
                End If

                ' Reached when nothing changed, such as an arrow held at its end. Scroll still
                ' fires with the arrow's step type, through the constructor that takes no old
                ' value or orientation, and the timer keeps its current interval.
                Me.OnScroll(New ScrollEventArgs(scrollType, Me.m_value))
            End If

        End Sub

        ''' <summary>
        ''' A second call finds the field Nothing and does nothing.
        ''' </summary>
        Private Sub DisposeTimer()
            If Not Me.m_Timer Is Nothing Then
                Me.m_Timer.Dispose()
                Me.m_Timer = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Resets hover and press state from where the cursor actually is, since the leave event
        ''' carries no position. Inside the client area the arrows take their in-control states,
        ''' outside it their idle states, and the thumb shows hover only when the cursor is over it.
        ''' All press flags are cleared and auto-repeat stops.
        ''' </summary>
        Private Sub HandleMouseLeave()

            ' Cursor.Position is in screen coordinates; it is converted to client coordinates for
            ' the hit tests.
            Dim pos As Point = Me.PointToClient(Cursor.Position)

            If (Me.ClientRectangle.Contains(pos)) Then
                Me.m_MouseOverDownState = ArrowButtonState.Highlighted
                Me.m_MouseOverUpState = ArrowButtonState.Active
            Else
                Me.m_MouseOverDownState = ArrowButtonState.Enabled
                Me.m_MouseOverUpState = ArrowButtonState.Normal
            End If

            Me.m_SliderState = If(Me.m_Slider.Contains(pos), ScrollPartState.Hover, ScrollPartState.Normal)
            Me.m_DownPageUp = False
            Me.m_DownTopUp = False
            Me.m_DownPageDown = False
            Me.m_DownBottomDown = False
            Me.m_Timer.Stop()

            Me.Refresh()

        End Sub 'HandleMouseLeave

#End Region

#Region " Overridden properties "

        ''' <summary>
        ''' At design time only, the control keeps room along the axis for both arrow buttons plus
        ''' 10 pixels, and takes the m_HeightWidth thickness across it. A vertical bar with
        ''' m_ButtonSize 17 can be no shorter than 44. At run time, sizes pass through unchanged.
        ''' </summary>
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            Dim NewWidth As Integer = iWidth
            Dim NewHeight As Integer = iHeight

            If (Me.DesignMode) Then
                If (Me.m_Orientation = Windows.Forms.Orientation.Vertical) Then
                    If (NewHeight < ((2 * Me.m_ButtonSize) + 10)) Then
                        NewHeight = (2 * Me.m_ButtonSize) + 10
                    End If
                    NewWidth = Me.m_HeightWidth
                Else
                    If (NewWidth < ((2 * Me.m_ArrowSize) + 10)) Then
                        NewWidth = (2 * Me.m_ArrowSize) + 10
                    End If
                    NewHeight = Me.m_HeightWidth
                End If
            End If

            MyBase.SetBoundsCore(x, y, NewWidth, NewHeight, specified)

            ' FixVertical runs here only in the designer; at run time, the call from OnSizeChanged
            ' follows any actual size change.
            If (Me.DesignMode) Then
                Me.FixVertical()
            End If

        End Sub

        ''' <summary>
        ''' Enable/Disable gradient effects.
        ''' </summary>
        <System.ComponentModel.DefaultValue(True), _
         ComponentModel.Category("NetScrollBar"), _
         System.ComponentModel.Description("Enable/Disable gradient effects.")> _
        Public Property GradientEnabled() As Boolean
            Get
                Return Me.m_GradientEnabled
            End Get
            Set(ByVal value As Boolean)
                If (Me.m_GradientEnabled = value) Then
                    Exit Property
                End If

                'set and invalidate
                Me.m_GradientEnabled = value
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the large change value.
        ''' </summary>
        <ComponentModel.Description("Gets or sets the large change value."), ComponentModel.Category("NetScrollBar"), ComponentModel.DefaultValue(10)> _
        Public Property LargeChange() As Integer
            Get
                Return Me.m_LargeChange
            End Get
            Set(ByVal value As Integer)
                ' A value equal to the current one does nothing, and a value below SmallChange or
                ' below 2 is ignored. A value wider than the range is cut to Maximum - Minimum, so
                ' setting 150 on a 0..100 range stores 100.
                If (value <> Me.m_LargeChange) Then

                    If (value < Me.m_SmallChange) Then
                        Exit Property
                    End If

                    If (value < 2) Then
                        Exit Property
                    End If

                    If (value > Me.m_Maximum - Me.m_Minimum) Then
                        Me.m_LargeChange = Me.m_Maximum - Me.m_Minimum
                    Else
                        Me.m_LargeChange = value
                    End If

                    Me.FixVertical()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the maximum value.
        ''' </summary>
        <ComponentModel.Description("Gets or sets the maximum value."), ComponentModel.DefaultValue(100), ComponentModel.Category("NetScrollBar")> _
        Public Property Maximum() As Integer
            Get
                Return Me.m_Maximum
            End Get
            Set(ByVal value As Integer)
                ' A Maximum below 1 or not above Minimum is ignored. LargeChange is cut to fit the
                ' new range.
                If (value <> Me.m_Maximum) Then
                    If (value < 1) Then
                        Exit Property
                    End If

                    If (value <= Me.m_Minimum) Then
                        Exit Property
                    End If

                    'set new maximum
                    Me.m_Maximum = value

                    'get correct largeChange
                    If (Me.m_LargeChange > (Me.m_Maximum - Me.m_Minimum)) Then
                        Me.m_LargeChange = Me.m_Maximum - Me.m_Minimum
                    End If

                    Me.FixVertical()

                    'check new value
                    If (Me.m_value > value) Then
                        ' If the value is now above the range, it moves to Maximum through
                        ' Position, which raises a ThumbPosition Scroll event. Otherwise only the
                        ' thumb moves, with no event.
                        Me.Position = Me.m_Maximum
                    Else
                        Me.SetSliderPosition(Me.GetSliderPosition())
                        Me.Refresh()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the minimum value. 
        ''' </summary>
        <ComponentModel.Description("Gets or sets the minimum value."), ComponentModel.Category("NetScrollBar"), ComponentModel.DefaultValue(0)> _
        Public Property Minimum() As Integer
            Get
                Return Me.m_Minimum
            End Get
            Set(ByVal value As Integer)

                ' A negative Minimum, or one not below Maximum, is ignored.
                If (Me.m_Minimum <> value) Then
                    If (value < 0) Then
                        Exit Property
                    End If

                    If (value >= Me.m_Maximum) Then
                        Exit Property
                    End If

                    Me.m_Minimum = value

                    'check current value
                    If (Me.m_value < value) Then
                        ' m_value is raised directly here, without a Scroll event, before the
                        ' thumb is repositioned below.
                        Me.m_value = value
                    End If

                    'check largechange
                    If (Me.m_LargeChange > (Me.m_Maximum - Me.m_Minimum)) Then
                        Me.m_LargeChange = Me.m_Maximum - Me.m_Minimum
                    End If

                    Me.FixVertical()

                    If (Me.m_value < value) Then
                        'set new value
                        Me.Position = value
                    Else
                        Me.SetSliderPosition(Me.GetSliderPosition())
                        Me.Refresh()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the orientation. 
        ''' </summary>
        <ComponentModel.Description("Gets or sets the orientation."), _
         ComponentModel.Category("NetScrollBar"), _
         ComponentModel.DefaultValue(GetType(System.Windows.Forms.Orientation), "Vertical")> _
        Overloads Public Property Orientation() As Orientation
            Get
                Return Me.m_Orientation
            End Get
            Set(ByVal value As Orientation)

                If (value = Me.m_Orientation) Then
                    Exit Property
                End If

                'set orientation
                Me.m_Orientation = value

                'set slider orientation
                If (value = Orientation.Vertical) Then
                    Me.m_ScrollOrientation = ScrollOrientation.VerticalScroll
                Else
                    Me.m_ScrollOrientation = ScrollOrientation.HorizontalScroll
                End If

                'swap size in designer
                If (Me.DesignMode) Then
                    ' In the designer, width and height swap so the bar keeps its proportions when
                    ' turned.
                    Me.Size = New Size(Me.Height, Me.Width)
                End If

                FixVertical()

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the small change value.
        ''' </summary>
        <ComponentModel.DefaultValue(1), _
         ComponentModel.Category("NetScrollBar"), _
         System.ComponentModel.Description("Gets or sets the small change value.")> _
        Public Property SmallChange() As Integer
            Get
                Return Me.m_SmallChange
            End Get
            Set(ByVal value As Integer)
                ' SmallChange must be at least 1 and below LargeChange; other values are ignored.
                If (value <> Me.m_SmallChange) Then

                    If (value < 1) Then
                        Exit Property
                    End If

                    If (value >= Me.m_LargeChange) Then
                        Exit Property
                    End If

                    'set value
                    Me.m_SmallChange = value
                    Me.FixVertical()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the current value. 
        ''' </summary>
        <ComponentModel.Description("Gets or sets the current value."), ComponentModel.Category("NetScrollBar"), ComponentModel.DefaultValue(0)> _
        Public Property Position() As Integer
            Get
                Return Me.m_value
            End Get
            Set(ByVal value As Integer)

                ' Out-of-range values are ignored, not clamped. A real change moves the thumb,
                ' raises ThumbPosition with an old value of -1 and repaints at once. Assigning the
                ' current value does nothing.
                If (Me.m_value <> value) Then

                    If (value < Me.m_Minimum) Then
                        Exit Property
                    End If

                    If (value > Me.m_Maximum) Then
                        Exit Property
                    End If

                    'set value
                    Me.m_value = value
                    'set slider pos
                    Me.SetSliderPosition(Me.GetSliderPosition())

                    'scroll event
                    Me.OnScroll(New ScrollEventArgs(ScrollEventType.ThumbPosition, -1, Me.m_value, Me.m_ScrollOrientation))

                    'refresh control
                    Me.Refresh()

                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the width (of a vertical scrollbar) or height (of a horizontal scrollbar).
        ''' </summary>
        <System.ComponentModel.Description("Gets or sets the width (of a vertical scrollbar) or height (of a horizontal scrollbar)."), ComponentModel.Category("NetScrollBar"), ComponentModel.DefaultValue(19)> _
        Public Property HeightWidth() As Int16
            Get
                Return Me.m_HeightWidth
            End Get
            Set(ByVal value As Int16)
                ' Applies the new thickness at once to Width or Height, by orientation. The value
                ' is stored as given and is not DPI-scaled here.
                If Me.m_HeightWidth <> value Then
                    Me.m_HeightWidth = value
                    If Me.Orientation = Windows.Forms.Orientation.Vertical Then
                        If Me.Width <> Me.m_HeightWidth Then
                            Me.Width = Me.m_HeightWidth
                        End If
                    ElseIf Me.Orientation = Windows.Forms.Orientation.Horizontal Then
                        If Me.Height <> Me.m_HeightWidth Then
                            Me.Height = Me.m_HeightWidth
                        End If
                    End If
                End If
            End Set
        End Property

#Region " Code to handle screen DPI on fixed size components "

        ''' <summary>
        ''' Reads the desktop's DPI, taking the smaller of the horizontal and vertical values. A
        ''' result of 0 means no Graphics was obtained.
        ''' </summary>
        Private Function GetDeviceDPI() As Integer

            Dim g As Graphics = System.Drawing.Graphics.FromHwnd(GetDesktopWindow())
            'DPI of the desktop.
            Dim dpi As Integer
            ' Using accepts Nothing and then disposes nothing, so the branch below can handle a
            ' missing Graphics.
            Using (g)
                If Not g Is Nothing Then
                    'We need MIN(DPIX, DPIY). If they are same (for 95% cases) we will pick that. Otherwise we will use MIN.
                    dpi = CInt(Math.Min(g.DpiX, g.DpiY))
                Else
                    ' A zero result makes HandleDPI fall back to m_DefaultDPI.
                    dpi = 0
                End If
            End Using

            Return dpi

        End Function


        ''' <summary>
        ''' This function will handle the issue with DPI in Windows 7.
        ''' To handle this issue we need to modify the HeightWidth value
        ''' </summary>
        Private Sub HandleDPI()

            ' Both the constructor and OnHandleCreated call this method. Once scaled, the thickness
            ' is in the monitor's DPI, which becomes the baseline, so a later call scales it only by
            ' a change.
            Dim dpi As Integer = GetDeviceDPI()

            If dpi = 0 Then
                dpi = m_DefaultDPI
            End If

            If dpi <> 0 Then

                ' Take m_HeightWidth 19 sized for 96 DPI and measured again at 120 DPI: 19 * 120 /
                ' 96 = 23.75. That has a fraction, so it becomes 24.75, and the Int16 conversion
                ' rounds it to 25. At 96 DPI the ratio is 1 and 19 stays 19.
                Dim newSize As Single = (Me.m_HeightWidth * dpi) / m_DefaultDPI

                If newSize > Fix(newSize) Then
                    newSize += 1
                End If

                Me.m_HeightWidth = CType(newSize, Int16)
                m_DefaultDPI = dpi

            End If

            ' Setting Width or Height raises OnSizeChanged, which enforces the same m_HeightWidth.
            If Me.Orientation = Windows.Forms.Orientation.Vertical Then
                Me.Width = CType(m_HeightWidth, Int32)
            Else
                Me.Height = CType(m_HeightWidth, Int32)
            End If

        End Sub

#End Region

#End Region

#Region " Non visible properties "

        ''' <summary>
        ''' Inherited members that do not apply are shadowed from here on and hidden from the
        ''' property grid, IntelliSense and designer serialization. Several of the setters ignore
        ''' their value, and the On... methods have empty bodies.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads Property AutoScrollOffset() As System.Drawing.Point
            Get
                ' Always returns a new point at (0, 0).
                Return New Point
            End Get
            Set(ByVal value As System.Drawing.Point)
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnCausesValidationChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads Property CausesValidation() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Shadows Event BindingContextChanged As BindingContextChangedEventHandler

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnBindingContextChanged(ByVal e As System.EventArgs)

        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Shadows Sub ResetBindings()

        End Sub

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads Property BindingContext() As BindingContext
            Get
                Return MyBase.BindingContext
            End Get
            Set(ByVal value As System.Windows.Forms.BindingContext)
            End Set
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property DataBindings() As ControlBindingsCollection
            Get
                ' Each read returns a new, empty collection bound to this control.
                Return New ControlBindingsCollection(Me)
            End Get
            Set(ByVal value As System.Windows.Forms.ControlBindingsCollection)

            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Shadows Event BackgroundImageChanged As BackgroundImageChangedEventHandler

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnBackgroundImageChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public Overloads Property BackgroundImage() As System.Drawing.Image
            Get
                Return Nothing
            End Get
            Set(ByVal value As System.Drawing.Image)
                ' Any assigned image is dropped; the base image is always cleared.
                MyBase.BackgroundImage = Nothing
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Shadows Event BackgroundImageLayoutChanged As BackgroundImageLayoutChangedEventHandler

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnBackgroundImageLayoutChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public Shadows Property BackgroundImageLayout() As System.Windows.Forms.ImageLayout
            Get
                Return ImageLayout.None
            End Get
            Set(ByVal value As System.Windows.Forms.ImageLayout)
                MyBase.BackgroundImageLayout = ImageLayout.None
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnTextChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Overloads Public Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnFontChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Overloads Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnForeColorChanged(ByVal e As System.EventArgs)

        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Property ForeColor() As System.Drawing.Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As System.Drawing.Color)
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnImeModeChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Property ImeMode() As System.Windows.Forms.ImeMode
            Get
                Return MyBase.ImeMode
            End Get
            Set(ByVal value As System.Windows.Forms.ImeMode)
                MyBase.ImeMode = value
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnMarginChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Property Margin() As System.Windows.Forms.Padding
            Get
                Return MyBase.Margin
            End Get
            Set(ByVal value As System.Windows.Forms.Padding)
            End Set
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
            Browsable(False), _
            DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property MaximumSize() As System.Drawing.Size
            Get
                Return MyBase.MaximumSize
            End Get
            Set(ByVal value As System.Drawing.Size)
            End Set
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
            Browsable(False), _
            DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property MinimumSize() As System.Drawing.Size
            Get
                Return MyBase.MinimumSize
            End Get
            Set(ByVal value As System.Drawing.Size)
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Shadows Event PaddingChanged As PaddingChangedEventHandler

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnPaddingChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Property Padding() As System.Windows.Forms.Padding
            Get
                Return MyBase.Padding
            End Get
            Set(ByVal value As System.Windows.Forms.Padding)
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Shadows Sub OnRightToLeftChanged(ByVal e As System.EventArgs)
        End Sub

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Property RightToLeft() As System.Windows.Forms.RightToLeft
            Get
                Return MyBase.RightToLeft
            End Get
            Set(ByVal value As System.Windows.Forms.RightToLeft)
            End Set
        End Property

        ''' <summary>
        ''' Delegate types hidden from IntelliSense; the shadowed events above use some of them.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub BackgroundImageChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub BackgroundImageLayoutChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub BindingContextChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub CausesValidationChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub FontChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub ForeColorChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub ImeModeChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub MargingChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub PaddingChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub RightToLeftChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Delegate Sub TextChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Enumerators "

        ''' <summary>
        ''' States of the two arrow buttons. The up/left button uses Normal, Hover, Active, Pressed
        ''' and Disabled; the down/right button uses Enabled, HoverEnd, Highlighted, PressedEnd and
        ''' Unavailable. GetArrowImage treats each pair alike (Hover/HoverEnd, Pressed/PressedEnd,
        ''' Active/Highlighted, Disabled/Unavailable), and Normal and Enabled both take the default
        ''' look.
        ''' </summary>
        Private Enum ArrowButtonState As Integer
            Normal = 0
            Hover = 1
            Active = 2
            Pressed = 3
            Disabled = 4
            Enabled = 5
            HoverEnd = 6
            Highlighted = 7
            PressedEnd = 8
            Unavailable = 9
        End Enum

        ''' <summary>
        ''' Thumb states. Track marks a pointer inside the control but off the thumb, and DrawSlider
        ''' paints it like Normal. Disabled suppresses the thumb.
        ''' </summary>
        Private Enum ScrollPartState As Integer
            Normal = 0
            Hover = 1
            Track = 2
            Pressed = 3
            Disabled = 4
        End Enum

#End Region

    End Class

End Namespace
