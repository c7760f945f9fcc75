' Represents one collapsible group of an explorer-style side bar: a title strip with an
' expand/collapse button, an optional title image and text, and a body listing ExplorerBarItem
' objects over a colored or image background. The owning ExplorerBar drives it in two passes.
' MeasureHeight, with CalculateGroupSizes, computes title and total heights for both the
' scroll-bar-shown and the scroll-bar-hidden widths. Draw then paints the title and has each item
' Arrange itself from those positions. During an expand or collapse, SetAnimationFlags and
' SetPositionAndAlpha shift every open height by m_AnimationOffset, and Draw renders the body into
' DrawParams.AnimationBitmap before blending it onto the bar with m_Alpha. Setters report back to
' the bar through RequestLayout when sizes can change, InvalidateBar for a plain redraw, and
' OnBackgroundImageChanged for background settings.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.ComponentModel

Namespace Brarevia.NetExplorerBar

''' <summary>
''' Binary serialization keeps style, text, key, items and images but not the bar reference, so a
''' deserialized group stays detached until SetParent is called.
''' </summary>
<Serializable(), DesignTimeVisible(False), ToolboxItem(False)> _
Public Class ExplorerBarGroup
    Inherits System.ComponentModel.Component
    Implements System.ICloneable

#Region "Defines"
    ''' <summary>
    ''' Side length in pixels of both the title image and the expand button; CalculateGroupSizes
    ''' also reserves this width for the button and, when DrawGroupsBackground is set, starts the
    ''' title height from it before the 24-pixel minimum applies.
    ''' </summary>
    Private Const ImageSize As Integer = 16
    ''' <summary>
    ''' Horizontal gap around the title image and text, and the distance of the expand button from
    ''' the edge of the title strip.
    ''' </summary>
    Private Const PaddingX As Integer = 4
    ''' <summary>
    ''' Vertical padding added above and below the measured title text, so a measured title is the
    ''' text height plus 8.
    ''' </summary>
    Private Const PaddingY As Integer = 4
#End Region

#Region "Members"
    ''' <summary>
    ''' Binary deserialization doesn't run field initializers, so every NonSerialized field starts
    ''' as zero, False or Nothing on a deserialized group. That includes m_Alpha and the measured
    ''' heights. SetParent, MeasureHeight, Draw and SetPositionAndAlpha fill these fields again.
    ''' </summary>
    <NonSerialized()> Friend m_NeedsDefaultText As Boolean = False
    ''' <summary>
    ''' This is the opacity, 0 to 255, that Draw applies to the animation bitmap. SetPositionAndAlpha sets it.
    ''' </summary>
    <NonSerialized()> Private m_Alpha As Integer = 255
    ''' <summary>
    ''' Signed pixel shift added to the open heights while an animation flag is set;
    ''' SetPositionAndAlpha stores it.
    ''' </summary>
    <NonSerialized()> Private m_AnimationOffset As Integer = 0
    ''' <summary>
    ''' The two animation flags are written by SetAnimationFlags; while either is True, the height
    ''' methods, PaintBackImage and Draw use animated sizes instead of m_Expanded.
    ''' </summary>
    <NonSerialized()> Private m_IsCollapsing As Boolean = False
    <NonSerialized()> Private m_IsExpanding As Boolean = False
    ''' <summary>
    ''' Owning bar, or Nothing while detached; methods that need bar metrics such as margins, scroll
    ''' bar or client size return early, or return 0 or False, when it is Nothing.
    ''' </summary>
    <NonSerialized()> Private m_ExplorerBar As ExplorerBar = Nothing
    ''' <summary>
    ''' DrawGroupTitle draws a focus rectangle only when this is set and the bar also reports
    ''' keyboard focus as active.
    ''' </summary>
    <NonSerialized()> Private m_Focused As Boolean = False

    'Group Size Members
    <NonSerialized()> Private m_HeightWithoutScroll As Integer = 12
    ''' <summary>
    ''' This field and m_HeightWithoutScroll hold the full height of the open group, title plus
    ''' items. MeasureHeight builds this one from each item's HeightWithScroll and the
    ''' other one from HeightWithoutScroll.
    ''' </summary>
    <NonSerialized()> Private m_HeightWithScroll As Integer = 12
    ''' <summary>
    ''' Character that follows the first marker in m_Text, found by InitMnemonic and matched by
    ''' ContainsMnemonic; NullChar when the text has no usable marker.
    ''' </summary>
    <NonSerialized()> Private m_Mnemonic As Char = ControlChars.NullChar
    ''' <summary>
    ''' Pointer state, set through the MouseDown and MouseOver properties; it picks the title text
    ''' color and the raised or sunken border of the expand button.
    ''' </summary>
    <NonSerialized()> Private m_MouseDown As Boolean = False
    <NonSerialized()> Private m_MouseOver As Boolean = False
    ''' <summary>
    ''' Background image as actually painted by PaintBackImage, set through
    ''' ProcessedBackgroundImage; m_BackgroundImage itself is never painted by this class.
    ''' </summary>
    <NonSerialized()> Private m_BackgroundImageProcessed As Image = Nothing

    ''' <summary>
    ''' Caller-defined object; ReleaseManagedResources only drops the reference and never disposes
    ''' it.
    ''' </summary>
    <NonSerialized()> Private m_Tag As Object = Nothing

    ''' <summary>
    ''' These two hold the title height only. The WithoutScroll one is measured at WidthWithoutScroll;
    ''' the WithScroll one is used whenever the scroll bar is showing.
    ''' </summary>
    <NonSerialized()> Private m_TitleHeightWithoutScroll As Integer = 24
    <NonSerialized()> Private m_TitleHeightWithScroll As Integer = 24
    ''' <summary>
    ''' Title heights as measured from the text before the title-image minimum is applied;
    ''' HitTestTitle places its hit band using the gap between these and the title heights.
    ''' </summary>
    <NonSerialized()> Private m_TitleTextHeightWithoutScroll As Integer = 24
    <NonSerialized()> Private m_TitleTextHeightWithScroll As Integer = 24
    ''' <summary>
    ''' Y position of the title as last drawn, stored by Draw; SetItemsVisible(False) sets it to
    ''' Integer.MinValue so that HitTestTitle no longer matches any real point.
    ''' </summary>
    <NonSerialized()> Private m_Top As Integer = 0

    ''' <summary>
    ''' User preference only; the AnimateGroup getter also requires CanAnimateGroup to return True.
    ''' </summary>
    Private m_AnimateGroup As Boolean = True

    'State Members
    Private m_BackColor As Color = DefaultBackColor
    ''' <summary>
    ''' Source image supplied by the caller. The group owns it and disposes it when it is replaced
    ''' or the group is disposed, but painting uses m_BackgroundImageProcessed.
    ''' </summary>
    Private m_BackgroundImage As Image = Nothing
    Private m_BackgroundImageTile As Boolean = True
    Private m_BackgroundImageTransparent As Boolean = False
    Private m_BorderColor As Color = DefaultBorderColor
    ''' <summary>
    ''' Whether the body is open when no animation runs; when this is False, the height methods
    ''' return the title height alone.
    ''' </summary>
    Private m_Expanded As Boolean = True
    ''' <summary>
    ''' Nothing means the title is drawn and measured with a bold copy of the DefaultFont passed in
    ''' the draw or measure parameters; otherwise this holds a clone owned by the group.
    ''' </summary>
    Private m_Font As Font = Nothing
    ''' <summary>
    ''' Body gradient settings used by PaintBackImage; the end color applies only when
    ''' m_GradientEnabled is set, otherwise the body is a solid m_BackColor.
    ''' </summary>
    Private m_GradientColor As Color = DefaultGradientColor
    Private m_GradientEnabled As Boolean = False
    Private m_GradientMode As LinearGradientMode = Drawing2D.LinearGradientMode.Horizontal

    'Objects Members
    Private m_Items As ExplorerBarItems = Nothing
    ''' <summary>
    ''' Free-form key; nothing in this class checks it for uniqueness.
    ''' </summary>
    Private m_Key As String = ""
    Private m_Text As String = ""
    Private m_TitleBackColor As Color = DefaultTitleBackColor
    Private m_TitleForeColor As Color = DefaultTitleForeColor
    Private m_TitleForeColorLight As Color = DefaultTitleForeColorLight
    ''' <summary>
    ''' Title strip gradient: m_TitleBackColor is the start color and this is the end color when
    ''' m_TitleGradientEnabled is set; the gradient mode also decides the color of the expand
    ''' button.
    ''' </summary>
    Private m_TitleGradientColor As Color = DefaultTitleGradientColor
    Private m_TitleGradientEnabled As Boolean = True
    Private m_TitleGradientMode As LinearGradientMode = LinearGradientMode.Horizontal
    ''' <summary>
    ''' Clone of the image passed to TitleImage, owned and disposed by this group.
    ''' </summary>
    Private m_TitleImage As Image = Nothing
    Private m_ToolTipText As String = ""

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates a new instance of the ExplorerBarGroup class.
    ''' </summary>
    Public Sub New()
        ' Only this constructor sets m_NeedsDefaultText, and Clone starts from it, so cloned
        ' groups have the flag set as well.
        m_Items = New ExplorerBarItems
        m_NeedsDefaultText = True
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ExplorerBarGroup class.
    ''' </summary>
    ''' <param name="sText">A String that represents The Text value.</param>
    Public Sub New(ByVal sText As String)
        m_Items = New ExplorerBarItems
        ' Text goes through its property so that m_Mnemonic is computed; no bar is attached yet,
        ' so the layout request inside the setter does nothing.
        Me.Text = sText
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ExplorerBarGroup class.
    ''' </summary>
    ''' <param name="sText">A String that represents The Text value.</param>
    ''' <param name="sKey">A String that represents The Key value.</param>
    Public Sub New(ByVal sText As String, ByVal sKey As String)
        m_Items = New ExplorerBarItems
        Me.Text = sText
        Me.Key = sKey
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ExplorerBarGroup class.
    ''' </summary>
    ''' <param name="sText">A String that represents The Text value.</param>
    ''' <param name="sKey">A String that represents The Key value.</param>
    ''' <param name="oTitleImage">An Image that represents The TitleImage value.</param>
    Public Sub New(ByVal sText As String, ByVal sKey As String, ByVal oTitleImage As Image)
        m_Items = New ExplorerBarItems
        Me.Text = sText
        Me.Key = sKey
        ' The TitleImage setter stores a clone, so the caller keeps ownership of oTitleImage.
        Me.TitleImage = oTitleImage
    End Sub
#End Region

#Region "Internals"
#Region "Public Events"
#Disable Warning BC42019
    ''' <summary>
    ''' Raised through OnClick with this group as sender.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal e As GroupClickEventArgs)
#Enable Warning BC42019
#End Region

#Region "IsAnimating"
    Friend Function IsAnimating() As Boolean
        If m_IsExpanding OrElse m_IsCollapsing Then Return True
        Return False
    End Function
#End Region

#Region "CanAnimateGroup"
    ''' <summary>
    ''' Returns true if this group can be animated; false if not.  Groups that contain at least one <see cref="ExplorerBarItemTypeEnum.Control"/> item cannot be animated.
    ''' </summary>
    ''' <returns>true if this group can be animated; false if not</returns>
    Public Function CanAnimateGroup() As Boolean
        ' An empty group yields True; a single Control item makes the whole group non-animatable.
        For Each Item As ExplorerBarItem In Me.m_Items
            If Item.ItemType = ExplorerBarItemTypeEnum.Control Then Return False
        Next
        Return True
    End Function
#End Region

#Region "Clone"
    ''' <summary>
    ''' Deep copies this group.
    ''' </summary>
    ''' <returns>A deep copy of this group.</returns>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The copy is built through its public setters while it has no bar, so Expanded is stored
        ' directly instead of starting an animation, and the setters' layout and redraw requests
        ' do nothing.
        Dim NewGroup As New ExplorerBarGroup
        Dim Item As ExplorerBarItem
        Dim NewItem As ExplorerBarItem

        NewGroup.AnimateGroup = Me.m_AnimateGroup
        NewGroup.BackColor = Me.m_BackColor
        NewGroup.BorderColor = Me.m_BorderColor
        ' Images and the font are cloned, the font and title image by their setters, so each group
        ' disposes its own copies. Tag is shared by reference.
        If Me.m_BackgroundImage IsNot Nothing Then NewGroup.BackgroundImage = CType(Me.m_BackgroundImage.Clone, Image)
        NewGroup.BackgroundImageTile = Me.m_BackgroundImageTile
        NewGroup.BackgroundImageTransparent = Me.m_BackgroundImageTransparent
        NewGroup.Expanded = Me.m_Expanded
        If Me.m_Font IsNot Nothing Then NewGroup.Font = Me.m_Font
        NewGroup.Key = Me.m_Key
        NewGroup.GradientColor = Me.m_GradientColor
        NewGroup.GradientEnabled = Me.m_GradientEnabled
        NewGroup.GradientMode = Me.m_GradientMode
        NewGroup.Tag = m_Tag
        NewGroup.Key = Me.m_Key
        NewGroup.Text = Me.m_Text
        If Me.m_TitleImage IsNot Nothing Then NewGroup.TitleImage = Me.m_TitleImage
        NewGroup.TitleBackColor = Me.m_TitleBackColor
        NewGroup.TitleForeColor = Me.m_TitleForeColor
        NewGroup.TitleForeColorLight = Me.m_TitleForeColorLight
        NewGroup.TitleGradientColor = Me.m_TitleGradientColor
        NewGroup.TitleGradientEnabled = Me.m_TitleGradientEnabled
        NewGroup.TitleGradientMode = Me.m_TitleGradientMode
        NewGroup.ToolTipText = Me.m_ToolTipText

        ' Attaching after all settings are copied makes the bar recalculate layout once with
        ' everything in place; the clone joins the source's bar, or stays detached if the source
        ' is detached.
        NewGroup.SetParent(Me.m_ExplorerBar)

        ' Items are cloned one by one and added through the Items collection; non-serialized state
        ' such as focus, mouse and animation flags is not copied.
        For Each Item In Me.m_Items
            NewItem = CType(Item.Clone, ExplorerBarItem)
            NewGroup.Items.Add(NewItem)
        Next

        Return NewGroup
    End Function
#End Region

#Region "ContainsMnemonic"
    ''' <summary>
    ''' Returns True if the group contains passed mnemonic char code (alt for example); false if not Groups.
    ''' </summary>
    ''' <param name="CharCode">Char</param>
    ''' <returns>Boolean</returns>
    Public Function ContainsMnemonic(ByVal CharCode As Char) As Boolean
        Return m_Mnemonic = CharCode
    End Function
#End Region

#Region "DrawGroupTitle"
    ''' <summary>
    ''' Paints the title strip at DrawParams.Top: background and expand button through
    ''' DrawRectangleGradientFill, then the focus rectangle, the optional title image and the text.
    ''' It returns the strip height, which Draw passes to PaintBackImage as the body's starting
    ''' offset. The strip spans the bar width less GroupsHorizontalMargin on each side, using the
    ''' scroll-shown width and height when DrawParams.ScrollShowing is set.
    ''' </summary>
    Private Function DrawGroupTitle(ByVal DrawParams As DrawParams) As Integer
        If Me.m_ExplorerBar Is Nothing Then Return 0

        Dim NewFont As Font
        Dim NeedCloseFont As Boolean
        Dim StringFormat As StringFormat
        Dim Leftpadding As Integer

        Leftpadding = Me.m_ExplorerBar.GroupsHorizontalMargin

        ' Calculate the display rectangle, accounting for the margins of the group container.
        Dim r As Rectangle
        If DrawParams.ScrollShowing Then
            r = New Rectangle(Leftpadding, DrawParams.Top, DrawParams.WidthWithScroll - (Leftpadding * 2), m_TitleHeightWithScroll)
        Else
            r = New Rectangle(Leftpadding, DrawParams.Top, DrawParams.WidthWithoutScroll - (Leftpadding * 2), m_TitleHeightWithoutScroll)
        End If

        Dim NeedHeight As Integer = 0
        ' An empty strip, such as the zero title height MeasureHeight gives an untitled group,
        ' skips the background and the button entirely.
        If r.Height <= 0 OrElse r.Width <= 0 Then
            NeedHeight = 0
        Else
            ' DrawRectangleGradientFill returns rect.Height unchanged, so for a non-empty strip
            ' NeedHeight equals r.Height and the vertical-centering shifts below add nothing.
            NeedHeight = DrawRectangleGradientFill(DrawParams.Graphics, r, DrawParams.RightToLeft, Me.m_Expanded, Me.m_MouseOver, Me.m_MouseDown, DrawParams.DrawGroupsBackground)
        End If

        ' Draw the focus indicator in the titlebar for this group.
        If Me.m_ExplorerBar.IsKeyboardFocusActive() AndAlso Me.m_Focused = True Then
            Dim rFocus As New Rectangle(r.Location, r.Size)
            'make sure focus rectangle takes into account titles that are vertically centered
            If rFocus.Height > NeedHeight Then
                rFocus.Y += rFocus.Height - NeedHeight
                rFocus.Height = NeedHeight
            End If
            ' Shrinks the rectangle by one pixel on each side so the dotted focus line sits inside
            ' the title border.
            rFocus.Inflate(-1, -1)
            ControlPaint.DrawFocusRectangle(DrawParams.Graphics, rFocus)
        End If

        If m_TitleImage IsNot Nothing Then
            ' Centers the 16-pixel image vertically; for a 24-pixel title, yImage is 24 \ 2 - 8 =
            ' 4.
            Dim yImage As Integer = (((r.Height) \ 2) - (ImageSize \ 2))
            Dim ImgRect As Rectangle
            If DrawParams.RightToLeft Then
                ' The image sits at the right edge. Example: r.Left 8 and r.Width 184 give r.Right
                ' 192 and ImgRect.Left 172, which is past 8 + 24, so the image is drawn and 24
                ' pixels come off the text width.
                ImgRect = New Rectangle(r.Right - PaddingX - ImageSize, r.Top + yImage, ImageSize, ImageSize)
                If ImgRect.Left > r.Left + ImageSize + 8 Then
                    DrawParams.Graphics.DrawImage(m_TitleImage, ImgRect)
                    r.Width -= ImageSize + 8
                Else
                    'reduce available space
                    'don't draw image
                    r.Width -= PaddingX
                End If
            Else
                ' Example: r.Left 8 and r.Width 184 give ImgRect 12..28; 28 < 184 - 24 = 160, so
                ' the image is drawn, the text area starts at 32 and its width drops by 28 to 156.
                ImgRect = New Rectangle(r.Left + PaddingX, r.Top + yImage, ImageSize, ImageSize)
                If ImgRect.Right < (r.Width - ImageSize - 8) Then
                    DrawParams.Graphics.DrawImage(m_TitleImage, ImgRect)
                    r.X = ImgRect.Right + PaddingX
                    r.Width -= ImgRect.Right
                Else
                    'reduce available space
                    'don't draw image
                    r.X += PaddingX
                    r.Width -= PaddingX
                End If
            End If
        Else
            ' Without an image, only the text padding is reserved: on the left for left-to-right,
            ' and by shortening the width for right-to-left.
            If DrawParams.RightToLeft Then
                r.Width -= PaddingX
            Else
                r.X += PaddingX
                r.Width -= PaddingX
            End If
        End If

        'gets the font used 
        NewFont = Me.m_Font
        NeedCloseFont = False
        If NewFont Is Nothing Then
            ' Fallback title font, a bold copy of the default font; it is created for this call
            ' only and disposed at the end.
            NewFont = New Font(DrawParams.DefaultFont.FontFamily.Name, DrawParams.DefaultFont.Size, DrawParams.DefaultFont.Style Or FontStyle.Bold)
            NeedCloseFont = True
        End If

        StringFormat = Me.GetStringFormat(DrawParams.RightToLeft)

        If m_Text IsNot Nothing AndAlso m_Text.Length > 0 Then
            Dim Brush As SolidBrush
            If Me.m_MouseOver Then
                Brush = New SolidBrush(Me.m_TitleForeColorLight)
            Else
                Brush = New SolidBrush(Me.m_TitleForeColor)
            End If
            Try
                Dim rText As Rectangle
                If DrawParams.RightToLeft Then
                    ' ImageSize + 8 pixels are held back for the expand button, which
                    ' DrawRectangleGradientFill places at the left edge for right-to-left and at
                    ' the right edge otherwise.
                    rText = New Rectangle(r.Left + (ImageSize + 8), r.Top, r.Width - ImageSize - 8, r.Height)
                Else
                    rText = New Rectangle(r.Left, r.Top, r.Width - ImageSize - 8, r.Height)
                End If
                'make sure group text takes into account titles that are vertically centered
                rText.Y += (r.Height - NeedHeight)
                rText.Height = NeedHeight
                'Draw the title
                If rText.Width > 0 AndAlso rText.Height > 0 Then
                    DrawParams.Graphics.DrawString(Me.m_Text, NewFont, Brush, rText, StringFormat)
                End If
            Finally
                If Brush IsNot Nothing Then Brush.Dispose()
            End Try
        End If
        ' Both the StringFormat and any fallback font are created per call and disposed here;
        ' m_Font is left alone because the group owns it.
        StringFormat.Dispose()
        If NeedCloseFont = True Then NewFont.Dispose()

        ' The image and text adjustments never change r.Height, so this is the full title height.
        Return r.Height
    End Function
#End Region

#Region "DrawRectangleGradientFill"
    ''' <summary>
    ''' When drawBackground is set, fills the title strip with the title gradient and outlines it in
    ''' m_BorderColor. It then always draws the 16x16 expand button with its chevrons and, under the
    ''' mouse, a 3D border, and returns rect.Height unchanged.
    ''' </summary>
    Private Function DrawRectangleGradientFill(ByVal g As Graphics, ByVal rect As Rectangle, ByVal rightToLeft As Boolean, ByVal expandedState As Boolean, ByVal mouseOver As Boolean, ByVal mouseDown As Boolean, ByVal drawBackground As Boolean) As Integer

        ' Draw the gradient background for the group
        If drawBackground Then
            Dim StartColor As Color = m_TitleBackColor
            Dim EndColor As System.Drawing.Color

            ' With the title gradient off, the start and end colors match, which gives a solid
            ' fill.
            If Me.m_TitleGradientEnabled Then EndColor = m_TitleGradientColor Else EndColor = m_TitleBackColor
            Using LinearGBrush As New LinearGradientBrush(rect, StartColor, EndColor, m_TitleGradientMode)
                g.FillRectangle(LinearGBrush, rect)
            End Using

            ' Rectangle.Right and Bottom lie one past the last pixel, hence the -1 on the right
            ' and bottom lines.
            Using p As New Pen(m_BorderColor)
                ' Draw the top line
                g.DrawLine(p, rect.Left, rect.Top, rect.Right - 1, rect.Top)
                ' Draw the left line
                g.DrawLine(p, rect.Left, rect.Top, rect.Left, rect.Bottom)
                ' Draw the bottom line
                g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                ' Draw the right line
                g.DrawLine(p, rect.Right - 1, rect.Bottom, rect.Right - 1, rect.Top)
            End Using
        End If

        Dim buttonRect As New Rectangle(rect.Location, rect.Size)
        ' Centers the button vertically: a strip of height 24 at Y 10 puts the button at Y 10 +
        ' (24 - 16) \ 2 = 14.
        buttonRect.Y = buttonRect.Top + ((buttonRect.Height - ImageSize) \ 2)
        buttonRect.Height = ImageSize

        ' Create the button rectangle
        If rightToLeft Then
            ' The button sits 4 pixels in from the left edge for right-to-left and from the right
            ' edge otherwise; a strip ending at x 192 places it at 172..188.
            buttonRect.X = buttonRect.X + PaddingX
            buttonRect.Width = ImageSize
        Else
            buttonRect.X = buttonRect.Right - ImageSize - PaddingX
            buttonRect.Width = ImageSize
        End If

        ' Draw the button
        Dim buttonColor As Color

        ' The chevrons take the title back color when a non-vertical title gradient is on, and the
        ' title fore color otherwise.
        If m_TitleGradientEnabled AndAlso m_TitleGradientMode <> Drawing2D.LinearGradientMode.Vertical Then
            buttonColor = m_TitleBackColor
        Else
            buttonColor = m_TitleForeColor
        End If

        Using ButtonPen As New Pen(buttonColor)

            ' Expanded draws two up-pointing chevrons with apexes at Top+4 and Top+8 and arms
            ' ending at Top+7 and Top+11. Each is drawn twice, the second one pixel narrower, to
            ' give a two-pixel stroke; the collapsed branch mirrors them to point down.
            If expandedState Then

                ' Draw a line from the left middle to the center top  
                g.DrawLine(ButtonPen, buttonRect.Left + 5, buttonRect.Top + 7, buttonRect.Left + 8, buttonRect.Top + 4)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 4, buttonRect.Left + 11, buttonRect.Top + 7)
                ' Draw a line from the left middle to the center top  
                g.DrawLine(ButtonPen, buttonRect.Left + 6, buttonRect.Top + 7, buttonRect.Left + 8, buttonRect.Top + 5)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 5, buttonRect.Left + 10, buttonRect.Top + 7)

                ' Draw a line from the left middle to the center buttom
                g.DrawLine(ButtonPen, buttonRect.Left + 5, buttonRect.Top + 11, buttonRect.Left + 8, buttonRect.Top + 8)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 8, buttonRect.Left + 11, buttonRect.Top + 11)
                ' Draw a line from the left middle to the center buttom
                g.DrawLine(ButtonPen, buttonRect.Left + 6, buttonRect.Top + 11, buttonRect.Left + 8, buttonRect.Top + 9)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 9, buttonRect.Left + 10, buttonRect.Top + 11)
            Else
                ' Draw a line from the left middle to the center top  
                g.DrawLine(ButtonPen, buttonRect.Left + 5, buttonRect.Top + 4, buttonRect.Left + 8, buttonRect.Top + 7)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 7, buttonRect.Left + 11, buttonRect.Top + 4)
                ' Draw a line from the left middle to the center top  
                g.DrawLine(ButtonPen, buttonRect.Left + 6, buttonRect.Top + 4, buttonRect.Left + 8, buttonRect.Top + 6)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 6, buttonRect.Left + 10, buttonRect.Top + 4)

                ' Draw a line from the left middle to the center buttom
                g.DrawLine(ButtonPen, buttonRect.Left + 5, buttonRect.Top + 8, buttonRect.Left + 8, buttonRect.Top + 11)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 11, buttonRect.Left + 11, buttonRect.Top + 8)
                ' Draw a line from the left middle to the center buttom
                g.DrawLine(ButtonPen, buttonRect.Left + 6, buttonRect.Top + 8, buttonRect.Left + 8, buttonRect.Top + 10)
                ' Draw a line from the center top to the right middle  
                g.DrawLine(ButtonPen, buttonRect.Left + 8, buttonRect.Top + 10, buttonRect.Left + 10, buttonRect.Top + 8)
            End If

            'Draw the border around the button when the mouse is over it
            If mouseOver Then
                ' Sunken while pressed, raised while only hovered; with no mouse over the button
                ' there is no border.
                If mouseDown Then
                    ControlPaint.DrawBorder3D(g, buttonRect, Border3DStyle.Sunken, Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom)
                Else
                    ControlPaint.DrawBorder3D(g, buttonRect, Border3DStyle.Raised, Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom)
                End If
            End If
        End Using

        Return rect.Height
    End Function
#End Region

#Region "ExplorerBar"
    ''' <summary>
    ''' Owning bar, or Nothing while the group is detached.
    ''' </summary>
    Public Function ExplorerBar() As ExplorerBar
        Return m_ExplorerBar
    End Function
#End Region

#Region "GetStringFormat"
    ''' <summary>
    ''' Builds a single-line StringFormat from a copy of GenericTypographic: near-aligned,
    ''' vertically centered, no wrapping, whole lines only, ellipsis trimming, and right-to-left
    ''' when asked. Each call returns a new instance that the caller disposes.
    ''' </summary>
    Private Function GetStringFormat(ByVal RightToLeft As Boolean) As StringFormat
        'returns a StringFormat for drawing texts
        Dim sf As New StringFormat(StringFormat.GenericTypographic)
        sf.Alignment = StringAlignment.Near
        sf.LineAlignment = StringAlignment.Center
        If (sf.FormatFlags And StringFormatFlags.LineLimit) = 0 Then
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.LineLimit
        End If
        If (sf.FormatFlags And StringFormatFlags.NoWrap) = 0 Then
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
        End If
        If RightToLeft Then
            If (sf.FormatFlags And StringFormatFlags.DirectionRightToLeft) = 0 Then
                sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
            End If
        End If
        sf.Trimming = StringTrimming.EllipsisCharacter
        Return sf
    End Function
#End Region

#Region "GetHeightWithScroll"
    ''' <summary>
    ''' This is the height used while the scroll bar shows: the open height when expanded, the title
    ''' height when collapsed. In either animation mode it returns the open height plus m_AnimationOffset.
    ''' </summary>
    Friend Function GetHeightWithScroll() As Integer
        Dim height As Integer = 0
        If Me.m_IsExpanding OrElse Me.m_IsCollapsing Then
            height = Me.m_HeightWithScroll + Me.m_AnimationOffset
        ElseIf Me.m_Expanded Then
            height = Me.m_HeightWithScroll
        Else
            height = Me.m_TitleHeightWithScroll
        End If
        Return height
    End Function
#End Region

#Region "GetHeightWithoutScroll"
    ''' <summary>
    ''' This is the same as GetHeightWithScroll, but with the heights measured for no scroll bar.
    ''' </summary>
    Friend Function GetHeightWithoutScroll() As Integer
        Dim height As Integer = 0
        If Me.m_IsCollapsing OrElse Me.m_IsExpanding Then
            height = Me.m_HeightWithoutScroll + Me.m_AnimationOffset
        ElseIf Me.m_Expanded Then
            height = Me.m_HeightWithoutScroll
        Else
            height = Me.m_TitleHeightWithoutScroll
        End If
        Return height
    End Function
#End Region

#Region "HitTestTitle"
    ''' <summary>
    ''' Evaluates to True if the passed point is over the title area of this group.
    ''' </summary>
    ''' <param name="pt">Location to evaluate.</param>
    ''' <returns>Boolean</returns>
    Friend Function HitTestTitle(ByVal pt As Point) As Boolean
        ' Returns False while detached. The horizontal band runs from GroupsHorizontalMargin to
        ' the client width less that margin, minus the scroll bar width when it is visible; client
        ' width 200, margin 8 and a 17-pixel scroll bar give 8..175, with both bounds inclusive.
        If Me.m_ExplorerBar Is Nothing Then Return False
        Dim Result As Boolean = False
        Dim LeftPadding As Integer = Me.m_ExplorerBar.GroupsHorizontalMargin
        Dim titleHeight As Integer = 0
        Dim rightEdge As Integer = Me.m_ExplorerBar.ClientSize.Width - LeftPadding
        ' With the scroll bar showing, the band height is the title-text height, and the band
        ' starts lower than m_Top by the gap between title and title-text heights; without it, the
        ' band height is the full title height. m_Top comes from the last Draw, so the result
        ' follows what was painted.
        If Me.m_ExplorerBar.VerticalScrollBar.Visible Then
            titleHeight = m_TitleTextHeightWithScroll
            rightEdge -= Me.m_ExplorerBar.VerticalScrollBar.Width
            Dim titleTop As Integer = Me.m_Top + (Me.m_TitleHeightWithScroll - Me.m_TitleTextHeightWithScroll)
            If pt.Y >= titleTop AndAlso pt.Y <= (titleTop + titleHeight) AndAlso pt.X >= LeftPadding AndAlso pt.X <= rightEdge Then
                Result = True
            End If
        Else
            titleHeight = Me.m_TitleHeightWithoutScroll
            Dim titleTop As Integer = Me.m_Top + (Me.m_TitleHeightWithoutScroll - Me.m_TitleTextHeightWithoutScroll)
            If pt.Y >= titleTop AndAlso pt.Y <= (titleTop + titleHeight) AndAlso pt.X >= LeftPadding AndAlso pt.X <= (rightEdge) Then
                Result = True
            End If
        End If
        Return Result
    End Function
#End Region

#Region "GetCollapsedHeight"
    ''' <summary>
    ''' The collapsed height equals the title height; these two functions match
    ''' GetHeightWithoutScroll and GetHeightWithScroll for a closed group that is not animating.
    ''' </summary>
    Friend Function GetCollapsedHeight() As Integer
        Return Me.m_TitleHeightWithoutScroll
    End Function
#End Region

#Region "GetCollapsedHeightWithScroll"
    Friend Function GetCollapsedHeightWithScroll() As Integer
        Return Me.m_TitleHeightWithScroll
    End Function
#End Region

#Region "Top"
    ''' <summary>
    ''' Last drawn title position from Draw, or Integer.MinValue after SetItemsVisible(False).
    ''' </summary>
    Friend ReadOnly Property Top() As Integer
        Get
            Return Me.m_Top
        End Get
    End Property
#End Region

#Region "InitMnemonic"
    ''' <summary>
    ''' Takes the character right after the first ChrW(45) in m_Text. Example: a 9-character text
    ''' with the marker at index 3 yields the character at index 4; a marker at the last index, or
    ''' no marker, yields NullChar. Later markers are ignored.
    ''' </summary>
    Private Sub InitMnemonic()
        Dim pos As Integer = m_Text.IndexOf(ChrW(45))

        If (pos > -1) AndAlso (pos < m_Text.Length - 1) Then
            m_Mnemonic = m_Text.Substring(pos + 1, 1).ToCharArray()(0)
        Else
            m_Mnemonic = ControlChars.NullChar
        End If

    End Sub
#End Region

#Region "PaintBackImage"
    ''' <summary>
    ''' Paints the body below the title. With DrawParams.DrawGroupsBackground it draws a gradient
    ''' fill with left, bottom and right border lines, then the processed background image, tiled or
    ''' stretched. The body height is the measured total minus titleHeight, e.g. 74 - 24 = 50; a
    ''' group without items has a body of 0 and nothing is painted.
    ''' </summary>
    Private Sub PaintBackImage(ByVal DrawParams As DrawParams, ByVal titleHeight As Integer)

        If m_ExplorerBar Is Nothing Then Return

        Dim itemTop As Integer = 0

        'ExplorerBar margin
        Dim iframe As Integer = Me.m_ExplorerBar.GroupsHorizontalMargin

        ' While animating, the body is drawn into the animation bitmap, whose coordinates start at
        ' the body top, so itemTop stays 0.
        If Not Me.m_IsExpanding AndAlso Not Me.m_IsCollapsing Then
            itemTop = DrawParams.Top + titleHeight
        End If

        Dim rect As Rectangle = Rectangle.Empty

        ' Determine the display rectangle, accounting for the margins 
        ' of the group container.
        Dim bodyHeightWithScroll As Integer = m_HeightWithScroll - titleHeight
        Dim bodyHeightWithoutScroll As Integer = m_HeightWithoutScroll - titleHeight

        If (DrawParams.ScrollShowing) Then
            If (bodyHeightWithScroll > 0) Then
                rect = New Rectangle(iframe, itemTop, DrawParams.WidthWithScroll - (iframe * 2), bodyHeightWithScroll)
            End If
        ElseIf (bodyHeightWithoutScroll > 0) Then
            rect = New Rectangle(iframe, itemTop, DrawParams.WidthWithoutScroll - (iframe * 2), bodyHeightWithoutScroll)
        End If

        If rect.IsEmpty = False Then
            If m_IsExpanding OrElse m_IsCollapsing Then
                ' While animating, the body grows by m_AnimationOffset to match GetHeightWithoutScroll.
                rect.Height += m_AnimationOffset
            End If
        End If

        ' Draw the gradient background for the group
        If rect.IsEmpty = False AndAlso DrawParams.DrawGroupsBackground Then

            Dim StartColor As Color = Me.m_BackColor
            Dim EndColor As Color

            ' Solid fill unless the body gradient is enabled.
            If Me.m_GradientEnabled Then EndColor = Me.m_GradientColor Else EndColor = Me.m_BackColor

            Using LinearGBrush As New Drawing2D.LinearGradientBrush(rect, StartColor, EndColor, Me.m_GradientMode)
                DrawParams.Graphics.FillRectangle(LinearGBrush, rect)
            End Using

            ' The top edge is left open; the title strip drawn just above has its own bottom line.
            Using p As New Pen(Me.m_BorderColor)
                ' Draw the left line
                DrawParams.Graphics.DrawLine(p, rect.Left, rect.Top, rect.Left, rect.Bottom)

                ' Draw the bottom line
                DrawParams.Graphics.DrawLine(p, rect.Left, rect.Bottom, rect.Right - 1, rect.Bottom)

                ' Draw the right line
                DrawParams.Graphics.DrawLine(p, rect.Right - 1, rect.Bottom, rect.Right - 1, rect.Top)

            End Using

        End If

        ' Draw the group image background
        If rect.IsEmpty = False AndAlso Me.m_BackgroundImageProcessed IsNot Nothing Then

            ' Tiling uses a TextureBrush over the body rectangle; otherwise the image is stretched
            ' to fill it.
            If (Me.m_BackgroundImageTile) Then
                Using textureBrush As New TextureBrush(Me.m_BackgroundImageProcessed, WrapMode.Tile)
                    DrawParams.Graphics.FillRectangle(textureBrush, rect)
                End Using
            Else
                DrawParams.Graphics.DrawImage(Me.m_BackgroundImageProcessed, rect)
            End If

        End If
    End Sub
#End Region

#Region "Draw"
    ''' <summary>
    ''' Stores DrawParams.Top as this group's top and paints the title. If the body is open or
    ''' animating, it paints the body and lays out each item by calling Arrange with DrawParams.Top
    ''' set to that item's top. DrawParams.Top and DrawParams.Graphics change along the way:
    ''' Graphics is restored before returning, and after the item loop Top lies below the last item.
    ''' A collapsed group that is not animating paints only its title.
    ''' </summary>
    Friend Sub Draw(ByVal DrawParams As DrawParams)
        If m_ExplorerBar Is Nothing Then Return
        Dim Leftpadding As Integer = m_ExplorerBar.GroupsHorizontalMargin
        ' Store the top.
        m_Top = DrawParams.Top
        Dim titleHeight As Integer = DrawGroupTitle(DrawParams)

        If Me.m_Expanded OrElse Me.m_IsExpanding OrElse Me.m_IsCollapsing Then

            Dim g As Graphics = DrawParams.Graphics
            Dim gInner As Graphics = g

            ' While animating with a bitmap supplied, all body painting goes to a Graphics on
            ' DrawParams.AnimationBitmap so it can be blended in afterwards with m_Alpha.
            If (m_IsExpanding OrElse m_IsCollapsing) Then
                If (DrawParams.AnimationBitmap IsNot Nothing) Then
                    gInner = System.Drawing.Graphics.FromImage(DrawParams.AnimationBitmap)
                    DrawParams.Graphics = gInner
                End If
            End If
            Me.PaintBackImage(DrawParams, titleHeight)

            Dim pos As Integer
            If DrawParams.ScrollShowing Then
                pos = DrawParams.Top + Me.m_TitleHeightWithScroll
            Else
                pos = DrawParams.Top + Me.m_TitleHeightWithoutScroll
            End If

            Dim titleBottom As Integer = pos
            ' Items start 4 pixels below the bottom of the title.
            pos = titleBottom + 4    'ItemGroupsMarginHeight = 4

            Dim topOfItems As Integer = 0
            ' topOfItems keeps the bar-relative start so the final position can be converted back
            ' after the loop.
            If m_IsExpanding OrElse m_IsCollapsing Then
                pos += m_AnimationOffset
                topOfItems = pos
                ' Item tops become bitmap-relative here, beginning at m_AnimationOffset instead of the bar
                ' position.
                DrawParams.Top = m_AnimationOffset
            Else
                DrawParams.Top = pos
            End If

            ' Draw all items.
            For ixItem As Integer = 0 To m_Items.Count - 1
                Dim Item As ExplorerBarItem = m_Items(ixItem)
                ' Each item positions and paints itself from DrawParams.Top, and the next item
                ' starts its measured height plus ItemsVerticalMargin further down; top 32, height
                ' 20 and margin 2 give the next top 54.
                Item.Arrange(DrawParams)
                If DrawParams.ScrollShowing Then
                    pos = DrawParams.Top + Item.HeightWithScroll
                Else
                    pos = DrawParams.Top + Item.HeightWithoutScroll
                End If
                Item = Nothing
                DrawParams.Top = pos + m_ExplorerBar.ItemsVerticalMargin
            Next

            ' Do not add margins to item paddings if this group contains no items.
            If m_Items.Count > 0 Then DrawParams.Top -= m_ExplorerBar.ItemsVerticalMargin

            ' Converts the bitmap-relative end position back to bar coordinates by adding the
            ' start of the items.
            If (Me.m_IsExpanding OrElse Me.m_IsCollapsing) Then DrawParams.Top = DrawParams.Top + topOfItems

            If gInner IsNot g Then
                'GDI+ doesn't like us to share the same Graphics between two different
                'bitmaps, so we must dispose the one we created.
                Dim r As Rectangle
                If DrawParams.ScrollShowing Then
                    ' The blended area starts at titleBottom and spans the body height plus
                    ' m_AnimationOffset, i.e. the animated group height less the title; its pixels
                    ' are read from the bitmap at x = r.Left, y = 0.
                    r = New Rectangle(Leftpadding, titleBottom, DrawParams.WidthWithScroll - (2 * Leftpadding), m_HeightWithScroll - m_TitleHeightWithScroll + m_AnimationOffset)
                Else
                    r = New Rectangle(Leftpadding, titleBottom, DrawParams.WidthWithoutScroll - (2 * Leftpadding), m_HeightWithoutScroll - m_TitleHeightWithoutScroll + m_AnimationOffset)
                End If

                ' An identity color matrix except for the alpha scale m_Alpha / 255; a value of
                ' 128 gives about half opacity, and only bitmap colors are adjusted.
                Dim ArrMatrixItems As Single()() = New Single()() {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, _
                    New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, Me.m_Alpha / 255.0F, 0}, New Single() {0, 0, 0, 0, 1}}

                Dim ColorMatrix As New ColorMatrix(ArrMatrixItems)

                Dim ImgAttributes As New ImageAttributes
                Try
                    ImgAttributes.SetColorMatrix(ColorMatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)

                    g.DrawImage(DrawParams.AnimationBitmap, r, r.Left, 0, r.Width, r.Height, GraphicsUnit.Pixel, ImgAttributes)

                Finally
                    If ImgAttributes IsNot Nothing Then
                        ImgAttributes.Dispose()
                    End If
                End Try
                ColorMatrix = Nothing
                ' Restores the bar's Graphics before disposing the bitmap one, so any drawing that
                ' follows goes to the bar again.
                DrawParams.Graphics = g
                gInner.Dispose()

            End If

            g = Nothing
            gInner = Nothing

        End If
    End Sub
#End Region

#Region "EnsureVisible"
    ''' <summary>
    ''' Does nothing while detached; otherwise the bar is asked to scroll this group into view.
    ''' </summary>
    Public Sub EnsureVisible()
        If Me.m_ExplorerBar IsNot Nothing Then
            Me.m_ExplorerBar.ScrollGroupIntoView(Me)
        End If
    End Sub
#End Region

#Region "SetItemsVisible"
    ''' <summary>
    ''' Hiding an expanded group moves each hosted control to Top = Integer.MinValue; every other
    ''' case sets Visible to bEnable. Hiding also sets each item's Top and m_Top to
    ''' Integer.MinValue. When called from SetExpandedState(False), m_Expanded is already False, so
    ''' the controls get Visible = False.
    ''' </summary>
    Friend Sub SetItemsVisible(ByVal bEnable As Boolean)
        For ixItem As Integer = 0 To m_Items.Count - 1
            Dim Item As ExplorerBarItem = m_Items(ixItem)
            If Item.ItemType = ExplorerBarItemTypeEnum.Control AndAlso Item.Control IsNot Nothing Then
                If m_Expanded AndAlso bEnable = False Then
                    Item.Control.Top = Integer.MinValue
                Else
                    Item.Control.Visible = bEnable
                End If
            End If
            If bEnable = False Then Item.Top = Integer.MinValue
        Next
        If bEnable = False Then m_Top = Integer.MinValue
    End Sub
#End Region

#Region "MeasureHeight"
    ''' <summary>
    ''' Measures the heights of the group and of the items within it.
    ''' </summary>
    ''' <param name="e">MeasureItemParam</param>
    Friend Sub MeasureHeight(ByVal e As MeasureItemParams)
        ' Title heights come first, then each item's heights plus ItemsVerticalMargin are added;
        ' Draw and PaintBackImage read the totals set here.
        If (m_ExplorerBar Is Nothing) Then Return

        'Do not apply margins to group with no text
        If e.DrawGroupsBackground = False AndAlso m_Text.Length = 0 Then
            m_TitleHeightWithScroll = 0
            m_TitleHeightWithoutScroll = 0
            m_HeightWithScroll = 0
            m_HeightWithoutScroll = 0
        Else
            CalculateGroupSizes(e)
            m_HeightWithScroll = m_TitleHeightWithScroll
            m_HeightWithoutScroll = m_TitleHeightWithoutScroll
        End If

        If ((m_Items IsNot Nothing) AndAlso (m_Items.Count > 0)) Then

            Dim i As Integer

            ' Calculate the height for each item.
            For i = 0 To m_Items.Count - 1
                Dim Item As ExplorerBarItem = m_Items(i)
                ' Each item measures itself first, so its HeightWithScroll and HeightWithoutScroll
                ' are current before they are summed.
                Item.MeasureItem(e)
                ' Add the height of the item.
                m_HeightWithScroll += Item.HeightWithScroll
                m_HeightWithoutScroll += Item.HeightWithoutScroll
                ' Add the explorer bar item margin.
                m_HeightWithScroll += m_ExplorerBar.ItemsVerticalMargin
                m_HeightWithoutScroll += m_ExplorerBar.ItemsVerticalMargin
                Item = Nothing
            Next


            ' The last item margin is swapped for a fixed 8. Example: title 24, two 20-pixel items
            ' and margin 2 give 24 + 22 + 22 = 68, then 68 + (8 - 2) = 74.
            m_HeightWithScroll += (8 - m_ExplorerBar.ItemsVerticalMargin)
            m_HeightWithoutScroll += (8 - m_ExplorerBar.ItemsVerticalMargin)
        End If

    End Sub
#End Region

#Region "CalculateGroupSizes"
    ''' <summary>
    ''' Computes the title heights for both widths. With DrawGroupsBackground set, the height starts
    ''' from ImageSize. Otherwise the text is measured, with wrapping, in the width left after
    ''' margins, title image, button and padding, and PaddingY is added above and below. Either way
    ''' the result is at least 24.
    ''' </summary>
    Private Sub CalculateGroupSizes(ByVal e As MeasureItemParams)
        If m_ExplorerBar Is Nothing Then Return

        Dim nTitleHeightWithoutScroll As Integer = 0
        Dim nTitleHeightWithScroll As Integer = 0

        If e.DrawGroupsBackground Then
            nTitleHeightWithScroll = ImageSize
            nTitleHeightWithoutScroll = nTitleHeightWithScroll
        Else

            Dim NeedCloseFont As Boolean
            Dim NewFont As Font = Me.Font
            NeedCloseFont = False
            If NewFont Is Nothing Then
                NewFont = New Font(e.DefaultFont.FontFamily.Name, e.DefaultFont.Size, e.DefaultFont.Style Or FontStyle.Bold)
                NeedCloseFont = True
            End If

            ' Example: WidthWithoutScroll 200 and margin 8 give 184; a title image takes 20, the
            ' button 16 and the padding 8, which leaves 140 pixels for the text.
            Dim r As Rectangle = New Rectangle(0, 0, e.WidthWithoutScroll - (m_ExplorerBar.GroupsHorizontalMargin * 2), &H200)

            If Me.m_TitleImage IsNot Nothing Then
                r.X += PaddingX + ImageSize
                r.Width -= PaddingX + ImageSize
            End If
            ' Reduce for the button.
            r.Width -= ImageSize

            If Not e.DrawGroupsBackground Then
                r.Width -= PaddingX * 2
                Dim nWidth As Integer = r.Width
                ' MeasureString wraps at nWidth, so a long title measures as several lines and
                ' makes the title taller.
                Dim oSize As System.Drawing.SizeF = e.Graphics.MeasureString(m_Text, NewFont, nWidth)

                nTitleHeightWithoutScroll = CInt(oSize.Height) + PaddingY * 2

                ' The scroll-shown width is narrower by the difference between the two widths, for
                ' example 17 pixels, so the same text may wrap into more lines.
                nWidth -= e.WidthWithoutScroll - e.WidthWithScroll
                oSize = e.Graphics.MeasureString(m_Text, NewFont, nWidth)

                nTitleHeightWithScroll = CInt(oSize.Height) + PaddingY * 2

            Else
                Dim sf As StringFormat = GetStringFormat(False)

                Try
                    Dim oSize As System.Drawing.SizeF = e.Graphics.MeasureString(ChrW(32), NewFont, e.WidthWithoutScroll, sf)
                    nTitleHeightWithoutScroll = CInt(oSize.Height) + PaddingY * 2

                Finally
                    If sf IsNot Nothing Then
                        sf.Dispose()
                    End If
                End Try

                nTitleHeightWithScroll = nTitleHeightWithoutScroll

            End If
            If NeedCloseFont Then
                NewFont.Dispose()
                NewFont = Nothing
            End If
        End If
        If (nTitleHeightWithoutScroll < 24) Then
            nTitleHeightWithoutScroll = 24
        End If

        If (nTitleHeightWithScroll < 24) Then
            nTitleHeightWithScroll = 24
        End If
        ' These are stored before the image minimum. Both values are already at least 24 here, so
        ' raising them to ImageSize changes nothing, and title and title-text heights come out
        ' equal.
        m_TitleTextHeightWithoutScroll = nTitleHeightWithoutScroll
        m_TitleTextHeightWithScroll = nTitleHeightWithScroll
        If Me.m_TitleImage IsNot Nothing Then
            If nTitleHeightWithScroll < ImageSize Then nTitleHeightWithScroll = ImageSize
            If nTitleHeightWithoutScroll < ImageSize Then nTitleHeightWithoutScroll = ImageSize
        End If
        m_TitleHeightWithScroll = nTitleHeightWithScroll
        m_TitleHeightWithoutScroll = nTitleHeightWithoutScroll
    End Sub
#End Region

#Region "InvalidateBar"
    ''' <summary>
    ''' Redraw only; used by setters that change colors, focus, pointer state or swap images without
    ''' changing sizes.
    ''' </summary>
    Private Sub InvalidateBar()
        If m_ExplorerBar IsNot Nothing Then
            m_ExplorerBar.RequestRedraw()
        End If
    End Sub
#End Region

#Region "OnBackgroundImageChanged"
    ''' <summary>
    ''' Passes this group to the bar's UpdateGroupBackgroundImage; does nothing while detached.
    ''' </summary>
    Private Sub OnBackgroundImageChanged()
        If m_ExplorerBar IsNot Nothing Then
            m_ExplorerBar.UpdateGroupBackgroundImage(Me)
        End If
    End Sub
#End Region

#Region "OnClick"
    ''' <summary>
    ''' Friend entry point for raising Click from outside the class.
    ''' </summary>
    Friend Sub OnClick(ByVal e As GroupClickEventArgs)
        RaiseEvent Click(Me, e)
    End Sub
#End Region

#Region "RequestLayout"
    ''' <summary>
    ''' Full layout recalculation for changes that can alter measured heights: text, font, and
    ''' adding or removing the title image.
    ''' </summary>
    Private Sub RequestLayout()
        If m_ExplorerBar IsNot Nothing Then
            m_ExplorerBar.RecalculateLayout()
        End If
    End Sub
#End Region

#Region "OnDisposing"
    ''' <summary>
    ''' Handles the base Component's Disposed event, so the release runs when the component reports
    ''' its disposal.
    ''' </summary>
    Private Sub OnDisposing(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Me.ReleaseManagedResources()
    End Sub
#End Region

#Region "ReleaseManagedResources"
    ''' <summary>
    ''' Disposes what the group owns: the items collection, both background images, the title image
    ''' and the font. Tag and the bar reference are only set to Nothing.
    ''' </summary>
    Private Sub ReleaseManagedResources()
        If m_Tag IsNot Nothing Then
            m_Tag = Nothing
        End If
        If m_Items IsNot Nothing Then
            m_Items.Dispose()
            m_Items = Nothing
        End If
        If m_BackgroundImage IsNot Nothing Then
            m_BackgroundImage.Dispose()
            m_BackgroundImage = Nothing
        End If
        If m_TitleImage IsNot Nothing Then
            m_TitleImage.Dispose()
            m_TitleImage = Nothing
        End If
        If Me.m_BackgroundImageProcessed IsNot Nothing Then
            m_BackgroundImageProcessed.Dispose()
            m_BackgroundImageProcessed = Nothing
        End If
        If m_Font IsNot Nothing Then
            m_Font.Dispose()
            m_Font = Nothing
        End If
        If m_ExplorerBar IsNot Nothing Then m_ExplorerBar = Nothing
    End Sub
#End Region

#Region "SetAnimationFlags"
    ''' <summary>
    ''' Either flag makes IsAnimating return True and switches the height methods and Draw to
    ''' animated sizes; both must be False for the plain expanded or collapsed sizes to apply.
    ''' </summary>
    Friend Sub SetAnimationFlags(ByVal isExpanding As Boolean, ByVal isCollapsing As Boolean)
        Me.m_IsExpanding = isExpanding
        m_IsCollapsing = isCollapsing
    End Sub
#End Region

#Region "SetPositionAndAlpha"
    Friend Sub SetPositionAndAlpha(ByVal offset As Integer, ByVal alphaValue As Integer)
        ' m_AnimationOffset is offset + 1. GetHeightWithoutScroll, GetHeightWithScroll, PaintBackImage and Draw add it while
        ' either animation flag is set.
        m_AnimationOffset = offset + 1
        ' Opacity for the next blend in Draw; 255 is fully opaque and 0 is invisible.
        Me.m_Alpha = alphaValue
    End Sub
#End Region

#Region "SetParent"
    ''' <summary>
    ''' Detaches from the previous bar through ClearGroupReferences before attaching, points the
    ''' items at the new owner, recalculates the new bar's layout, and has it process the background
    ''' image if one is set. Passing Nothing detaches the group and its items.
    ''' </summary>
    Friend Sub SetParent(ByVal newBar As ExplorerBar)
        If Me.m_ExplorerBar IsNot Nothing Then
            m_ExplorerBar.ClearGroupReferences(Me)
        End If
        m_ExplorerBar = newBar
        Me.m_Items.SetOwner(m_ExplorerBar)
        If m_ExplorerBar IsNot Nothing Then m_ExplorerBar.RecalculateLayout()
        If Me.m_BackgroundImage IsNot Nothing Then OnBackgroundImageChanged()
    End Sub
#End Region

#Region "SetExpandedState"
    ''' <summary>
    ''' Writes m_Expanded directly, without animation, then shows or hides the hosted item controls
    ''' to match.
    ''' </summary>
    Friend Sub SetExpandedState(ByVal expanded As Boolean)
        m_Expanded = expanded
        SetItemsVisible(m_Expanded)
    End Sub
#End Region

#End Region

#Region "Properties"
#Region "Group Options"

#Region "AnimateGroup Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets whether bar state changes should be animated for this group.  " + "If the group contains items which hold controls then the value will always be False regardless of the setting."), _
    DefaultValue(True)> _
    Public Property AnimateGroup() As Boolean
        Get
            Return CanAnimateGroup() AndAlso m_AnimateGroup
        End Get
        Set(ByVal value As Boolean)
            m_AnimateGroup = value
        End Set
    End Property
#End Region

#Region "BackColor Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the background colour of this bar."), _
    DefaultValue(GetType(Color), "Window")> _
    Public Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal value As Color)
            ' Only a real change does any work: the bar updates the background image only when one
            ' is set, then it redraws.
            If m_BackColor.Equals(value) = False Then
                m_BackColor = value
                If Me.m_BackgroundImage IsNot Nothing Then
                    OnBackgroundImageChanged()
                End If
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "BackgroundImage Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the image displayed in to the background of group."), _
    DefaultValue(GetType(Image), Nothing)> _
    Public Property BackgroundImage() As Image
        Get
            Return m_BackgroundImage
        End Get
        Set(ByVal value As Image)
            ' The group takes ownership of the assigned image. It isn't cloned, the previous one
            ' is disposed unless it is assigned again, and ReleaseManagedResources disposes it.
            If (m_BackgroundImage IsNot Nothing) AndAlso m_BackgroundImage IsNot value Then
                m_BackgroundImage.Dispose()
                m_BackgroundImage = Nothing
            End If
            m_BackgroundImage = value
            ' Runs on every assignment, including Nothing and the image already held.
            OnBackgroundImageChanged()
            InvalidateBar()
        End Set
    End Property
#End Region

#Region "BackgroundImageTile Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets if image background will be paint tiled."), _
    DefaultValue(True)> _
    Public Property BackgroundImageTile() As Boolean
        Get
            Return m_BackgroundImageTile
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the color setters, this setter and BackgroundImageTransparent notify the bar
            ' even when no background image is set.
            If m_BackgroundImageTile <> value Then
                m_BackgroundImageTile = value
                OnBackgroundImageChanged()
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "BackgroundImageTransparent Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets if image background will be paint transparent."), _
    DefaultValue(False)> _
    Public Property BackgroundImageTransparent() As Boolean
        Get
            Return m_BackgroundImageTransparent
        End Get
        Set(ByVal value As Boolean)
            If m_BackgroundImageTransparent <> value Then
                m_BackgroundImageTransparent = value
                OnBackgroundImageChanged()
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "BorderColor Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the color used to draw group border."), _
    DefaultValueAttribute(GetType(Color), "Highlight")> _
    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            ' Outline color for both the title strip and the body.
            If m_BorderColor.Equals(value) = False Then
                m_BorderColor = value
                If Me.m_BackgroundImage IsNot Nothing Then
                    OnBackgroundImageChanged()
                End If
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "DefaultBackColor Property"
    ''' <summary>
    ''' Gets the default group background color.
    ''' </summary>
    <Description("Gets the default group background color.")> _
    Public Shared ReadOnly Property DefaultBackColor() As Color
        Get
            ' Also the initial value of m_BackColor, and the color that the designer DefaultValue
            ' "Window" names.
            Return System.Drawing.SystemColors.Window
        End Get
    End Property
#End Region

#Region "DefaultBorderColor Property"
    ''' <summary>
    ''' Gets the default group border color.
    ''' </summary>
    <Description("Gets the default group border color.")> _
    Public Shared ReadOnly Property DefaultBorderColor() As Color
        Get
            ' Serves as the default for both the border color and the body gradient color.
            Return System.Drawing.SystemColors.Highlight
        End Get
    End Property
#End Region

#Region "DefaultGradientColor Property"
    ''' <summary>
    ''' Gets the default gradient color.
    ''' </summary>
    <Description("Gets the default gradient color.")> _
    Public Shared ReadOnly Property DefaultGradientColor() As Color
        Get
            Return System.Drawing.SystemColors.Highlight
        End Get
    End Property
#End Region

#Region "DefaultTitleBackColor Property"
    ''' <summary>
    ''' Gets the default title background color.
    ''' </summary>
    <Description("Gets the default title background color.")> _
    Public Shared ReadOnly Property DefaultTitleBackColor() As Color
        Get
            Return System.Drawing.SystemColors.ActiveCaption
        End Get
    End Property
#End Region

#Region "DefaultTitleForeColor Property"
    ''' <summary>
    ''' Gets the default title foreground color.
    ''' </summary>
    <Description("Gets the default title foreground color.")> _
    Public Shared ReadOnly Property DefaultTitleForeColor() As Color
        Get
            Return System.Drawing.SystemColors.ActiveCaptionText
        End Get
    End Property
#End Region

#Region "DefaultTitleForeColorLight Property"
    ''' <summary>
    ''' Gets the default title light foreground color.  This is used when the user
    ''' mouse overs a title group.
    ''' </summary>
    <Description("Gets the default title light foreground color.")> _
    Public Shared ReadOnly Property DefaultTitleForeColorLight() As Color
        Get
            ' Title text color used while the mouse is over the title.
            Return System.Drawing.SystemColors.ControlLight
        End Get
    End Property
#End Region

#Region "DefaultTitleGradientColor Property"
    ''' <summary>
    ''' Gets the default title gradient background color.
    ''' </summary>
    <Description("Gets the default title gradient background color.")> _
    Public Shared ReadOnly Property DefaultTitleGradientColor() As Color
        Get
            Return System.Drawing.SystemColors.InactiveCaptionText
        End Get
    End Property
#End Region

#Region "Expanded Property"
    <Category("ExplorerBar"), DefaultValue(True), Description("Gets/Sets the state of this Group.")> _
    Public Property Expanded() As Boolean
        Get
            Return Me.m_Expanded
        End Get
        Set(ByVal value As Boolean)
            ' While attached, the change goes to the bar's AnimateGroupExpansion and m_Expanded is
            ' not written here; SetExpandedState is the Friend method that writes it and updates
            ' item controls. While detached, the value is stored directly and item controls are
            ' left as they are.
            If m_Expanded <> value Then

                If m_ExplorerBar IsNot Nothing Then
                    m_ExplorerBar.AnimateGroupExpansion(Me)
                Else
                    m_Expanded = value
                End If

            End If
        End Set
    End Property
#End Region

#Region "Focused Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets whether this bar has the focus in the control"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False), _
    DefaultValue(False)> _
    Public Property Focused() As Boolean
        Get
            Return m_Focused
        End Get
        Set(ByVal value As Boolean)
            ' Gaining focus with a bar attached goes through SetSelectedElement instead of a plain
            ' redraw; losing focus, or having no bar, just redraws. EnsureVisible is skipped while
            ' the mouse is down, so a click that focuses the group does not scroll it.
            If m_Focused <> value Then
                m_Focused = value
                If m_ExplorerBar IsNot Nothing AndAlso value Then
                    m_ExplorerBar.SetSelectedElement(Me)
                Else
                    InvalidateBar()
                End If

                'if focused and not MouseDown then ensure that it gets shown
                If value And Not m_MouseDown Then
                    EnsureVisible()
                End If
            End If
        End Set
    End Property
#End Region

#Region "Font Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets the used to draw the title of this Group."), _
    DefaultValue(GetType(Font), Nothing)> _
    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal value As Font)
            ' kill the old font, if there is one and it is not assigned again.
            If (m_Font IsNot Nothing) AndAlso m_Font IsNot value Then
                m_Font.Dispose()
                m_Font = Nothing
            End If

            If value IsNot Nothing AndAlso m_Font IsNot value Then m_Font = CType(value.Clone(), Font)
            RequestLayout()
        End Set
    End Property
#End Region

#Region "GradientColor Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the colour to use at the begin of the title group.'''"), _
    DefaultValue(GetType(Color), "Highlight")> _
    Public Property GradientColor() As Color
        Get
            Return m_GradientColor
        End Get
        Set(ByVal value As Color)
            ' End color of the body gradient that PaintBackImage paints when GradientEnabled is
            ' True.
            If Not m_GradientColor.Equals(value) Then
                m_GradientColor = value
                If Me.m_BackgroundImage IsNot Nothing Then
                    OnBackgroundImageChanged()
                End If
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "GradientEnabled Property"
    <Category("ExplorerBar"), DefaultValue(False), Description("Gets/Sets if gradient effect ot titlebar groudp is enabled.")> _
    Public Property GradientEnabled() As Boolean
        Get
            Return Me.m_GradientEnabled
        End Get
        Set(ByVal value As Boolean)
            If m_GradientEnabled <> value Then
                m_GradientEnabled = value
                If Me.m_BackgroundImage IsNot Nothing Then
                    OnBackgroundImageChanged()
                End If
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "GradientMode Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the gradient mode used to draw group background."), _
    DefaultValue(GetType(Drawing2D.LinearGradientMode), "Horizontal")> _
    Public Property GradientMode() As Drawing2D.LinearGradientMode
        Get
            Return m_GradientMode
        End Get
        Set(ByVal value As Drawing2D.LinearGradientMode)
            ' Direction of the body gradient; TitleGradientMode controls the title strip.
            If m_GradientMode <> value Then
                m_GradientMode = value
                If Me.m_BackgroundImage IsNot Nothing Then
                    OnBackgroundImageChanged()
                End If
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#End Region

#Region "Items"

#Region "Items Property"
    <Category("ExplorerBar"), _
    Description("Gets the collection of items associated with this group."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Items() As ExplorerBarItems
        Get
            ' Returns the live collection, not a copy; DesignerSerializationVisibility.Content
            ' makes the designer serialize its contents.
            Return m_Items
        End Get
    End Property
#End Region

#Region "Key Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the string key associated with this group."), _
    DefaultValue("")> _
    Public Property Key() As String
        Get
            Return Me.m_Key
        End Get
        Set(ByVal Value As String)
            ' Stored as given, with no redraw or layout.
            Me.m_Key = Value

        End Set
    End Property
#End Region

#Region "MouseDown Property"
    Friend Property MouseDown() As Boolean
        Get
            Return Me.m_MouseDown
        End Get
        Set(ByVal value As Boolean)
            ' Focus follows the button: pressing focuses the group and releasing clears its focus.
            ' m_MouseDown is set first, so the Focused setter sees the press and skips
            ' EnsureVisible.
            If Me.m_MouseDown <> value Then
                Me.m_MouseDown = value
                Focused = value

                If value AndAlso m_ExplorerBar IsNot Nothing Then
                    m_ExplorerBar.SetPressedElement(Me)
                End If

                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "MouseOver Property"
    Friend Property MouseOver() As Boolean
        Get
            Return Me.m_MouseOver
        End Get
        Set(ByVal value As Boolean)
            ' Only entering calls SetHoveredElement; leaving just redraws.
            If m_MouseOver <> value Then
                m_MouseOver = value

                If value Then
                    If m_ExplorerBar IsNot Nothing Then
                        m_ExplorerBar.SetHoveredElement(Me)
                    End If
                End If

                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "ProcessedBackgroundImage Property"
    Friend Property ProcessedBackgroundImage() As Image
        Get
            Return Me.m_BackgroundImageProcessed
        End Get
        Set(ByVal value As Image)
            ' The group owns the assigned image: the previous one is disposed on each assignment,
            ' and the last one is disposed by ReleaseManagedResources.
            If Me.m_BackgroundImageProcessed IsNot Nothing Then
                Me.m_BackgroundImageProcessed.Dispose()
                Me.m_BackgroundImageProcessed = Nothing
            End If
            Me.m_BackgroundImageProcessed = value
        End Set
    End Property
#End Region

#Region "Tag Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets a custom object to be associated with this Group."), _
    DefaultValue(CType(Nothing, String)), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public Property Tag() As Object
        Get
            Return m_Tag
        End Get
        Set(ByVal value As Object)
            m_Tag = value
        End Set
    End Property
#End Region

#Region "Text Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets the text title for this group."), _
    DefaultValue("")> _
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as "", because InitMnemonic reads m_Text.IndexOf immediately after.
            If m_Text.Equals(Value) = False Then
                m_Text = If(Value, "")
                ' Equals is an ordinal, case-sensitive comparison, so a change in letter case
                ' alone also recomputes the mnemonic and layout.
                InitMnemonic()
                RequestLayout()
            End If
        End Set
    End Property
#End Region

#Region "Titles"

#Region "TitleBackColor Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets custom titlebar group background color."), _
    DefaultValue(GetType(Color), "ActiveCaption")> _
    Public Property TitleBackColor() As Color
        Get
            Return m_TitleBackColor
        End Get
        Set(ByVal value As Color)
            If m_TitleBackColor.Equals(value) = False Then
                ' Start color of the title gradient, and the chevron color when a non-vertical
                ' title gradient is on.
                m_TitleBackColor = value
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "TitleForeColor Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets custom titlebar group foreground color."), _
    DefaultValue(GetType(Color), "ActiveCaptionText")> _
    Public Property TitleForeColor() As Color
        Get
            Return m_TitleForeColor
        End Get
        Set(ByVal value As Color)
            If Not m_TitleForeColor.Equals(value) Then
                ' Title text color, and the chevron color when the title gradient is off or
                ' vertical.
                m_TitleForeColor = value
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "TitleForeColorLight Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets custom titlebar group light foreground color (this color will be used when mouse is over the titlebar group)."), _
    DefaultValue(GetType(Color), "ControlLight")> _
    Public Property TitleForeColorLight() As Color
        Get
            Return m_TitleForeColorLight
        End Get
        Set(ByVal value As Color)
            If m_TitleForeColorLight.Equals(value) = False Then
                m_TitleForeColorLight = value
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "TitleGradientColor Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets custom titlebar group start backrground gradient color (this color will be used only if " + "TitleGradientEnabled is sets to True)."), _
    DefaultValue(GetType(Color), "InactiveCaptionText")> _
    Public Property TitleGradientColor() As Color
        Get
            Return m_TitleGradientColor
        End Get
        Set(ByVal value As Color)
            If Not m_TitleGradientColor.Equals(value) Then
                m_TitleGradientColor = value
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "TitleGradientEnabled Property"
    <Category("ExplorerBar"), _
    Description("Enable/Disable custom titlebar group grdient effects."), _
    DefaultValue(True)> _
    Public Property TitleGradientEnabled() As Boolean
        Get
            Return m_TitleGradientEnabled
        End Get
        Set(ByVal value As Boolean)
            If Me.m_TitleGradientEnabled <> value Then
                ' Turning this off gives a solid title fill and switches the chevrons to
                ' TitleForeColor.
                m_TitleGradientEnabled = value
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "TitleGradientMode"
    <Category("ExplorerBar"), _
    Description("Gets/sets the gradient mode used to draw group titlebar background."), _
    DefaultValue(GetType(LinearGradientMode), "Horizontal")> _
    Public Property TitleGradientMode() As LinearGradientMode
        Get
            Return Me.m_TitleGradientMode
        End Get
        Set(ByVal value As LinearGradientMode)
            If m_TitleGradientMode <> value Then
                ' Vertical also switches the chevrons to TitleForeColor.
                m_TitleGradientMode = value
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#Region "TitleImage Property"
    <Category("ExplorerBar"), _
    Description("Gets/sets the 0-based index of an icon in an ImageList to show in the title for this bar."), _
    DefaultValue(GetType(Image), Nothing)> _
    Public Property TitleImage() As Image
        Get
            Return m_TitleImage
        End Get

        Set(ByVal value As Image)
            ' Adding or removing an image changes the measured title width and may change its
            ' height, so layout is recalculated, while swapping one image for another only
            ' redraws. Assigning the image already held does nothing, and the stored image is
            ' always a clone owned by the group.
            If ((m_TitleImage Is Nothing) AndAlso (value IsNot Nothing)) OrElse ((m_TitleImage IsNot Nothing) AndAlso (value Is Nothing)) Then
                ' Setup the new headerImage; the title size changes.
                If m_TitleImage IsNot Nothing Then
                    m_TitleImage.Dispose()
                    m_TitleImage = Nothing
                End If
                If value IsNot Nothing Then m_TitleImage = CType(value.Clone(), Image)
                RequestLayout()
            ElseIf m_TitleImage IsNot value Then
                ' Replace the headerImage; the title size stays.
                If m_TitleImage IsNot Nothing Then
                    m_TitleImage.Dispose()
                    m_TitleImage = Nothing
                End If
                If value IsNot Nothing Then m_TitleImage = CType(value.Clone(), Image)
                InvalidateBar()
            End If
        End Set
    End Property
#End Region

#End Region

#Region "ToolTipText Property"
    <Category("ExplorerBar"), _
    Description("Gets/Sets the tooltip text that should be shown for this group."), _
    DefaultValue("")> _
    Public Property ToolTipText() As String
        Get
            Return m_ToolTipText
        End Get
        Set(ByVal Value As String)
            ' Stored without a redraw or layout.
            m_ToolTipText = Value
        End Set
    End Property
#End Region

#End Region

#End Region

End Class

End Namespace
