' Implements one collapsible group of an explorer-style side bar. The group holds a collection of
' items, measures a title band and a body for two layouts (vertical scrollbar shown or hidden),
' and paints them with gradients, borders, an expand/collapse glyph, an optional title image and
' text. The parent ExplorerBar drives it. SetParentBar attaches the group, and Measure must run
' before Draw because Draw and the hit test read the heights Measure stores. SetAnimationState and
' SetPositionAndAlpha switch Draw into a mode that renders the body into an offscreen bitmap and
' blends it under the title. Property setters report back to the bar by asking for a redraw, a
' relayout or a reprocessed background image, and disposal releases every image, font and item the
' group owns.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging


Namespace Brarevia.NetExplorerBar

    ''' <summary>
    ''' Fields marked NonSerialized hold runtime layout, hover, focus and animation state, which
    ''' Measure, Draw and the bar rebuild. Only the property backing values are serialized.
    ''' ToolboxItem(False) and DesignTimeVisible(False) keep the component off the toolbox and the
    ''' design surface.
    ''' </summary>
    <Serializable(), ToolboxItem(False), DesignTimeVisible(False)> Public Class ExplorerBarGroup

        Inherits System.ComponentModel.Component
        Implements ICloneable

#Region "Private variables"

        ''' <summary>
        ''' Pixel size of the title image and of the square box holding the expand/collapse glyph.
        ''' It is also reserved as width next to the title text and used as a starting title height
        ''' in CalcHeights.
        ''' </summary>
        Private Const ImageSize As Integer = 16

        ''' <summary>
        ''' Horizontal gap between the title edges and the image, glyph and text.
        ''' </summary>
        Private Const PaddingX As Integer = 4
        Private Const PaddingY As Integer = 4

        ''' <summary>
        ''' Set True only by the parameterless constructor; every other constructor leaves it False.
        ''' </summary>
        <NonSerialized()> Friend m_NeedsDefaultText As Boolean = False

        ''' <summary>
        ''' Opacity of the animated body, 0 to 255. SetPositionAndAlpha sets it and Draw divides it
        ''' by 255 into a ColorMatrix alpha scale.
        ''' </summary>
        <NonSerialized()> Private m_Alpha As Integer = 255
        ''' <summary>
        ''' Pixels added to the measured full height while expanding or collapsing. A negative value
        ''' shortens the body and shifts the items up, which produces the slide.
        ''' </summary>
        <NonSerialized()> Private m_AnimationOffset As Integer = 0
        ''' <summary>
        ''' Set together with m_IsExpanding by SetAnimationState. Either flag being True makes
        ''' heights, background and item placement follow the animation path instead of Expanded.
        ''' </summary>
        <NonSerialized()> Private m_IsCollapsing As Boolean = False
        <NonSerialized()> Private m_IsExpanding As Boolean = False
        <NonSerialized()> Private m_Explorerbar As ExplorerBar = Nothing
        <NonSerialized()> Private m_Focused As Boolean = False
        ''' <summary>
        ''' Full group height (title, items and padding) computed by Measure for the layout without
        ''' a scrollbar. The companion field holds the height with the scrollbar shown.
        ''' </summary>
        <NonSerialized()> Private m_HeightWithoutScroll As Integer = 12
        <NonSerialized()> Private m_HeightWithScroll As Integer = 12
        ''' <summary>
        ''' Character that follows the first '&amp;' in the text, or Chr(0) when there is none.
        ''' InitMnemonicChar keeps it current and ContainsMnemonic compares against it.
        ''' </summary>
        <NonSerialized()> Private m_MnemonicChar As Char = Chr(0)
        <NonSerialized()> Private m_MouseDown As Boolean = False
        <NonSerialized()> Private m_MouseOver As Boolean = False
        ''' <summary>
        ''' The image actually painted in the body. The bar supplies it through the
        ''' ProcessedBackgroundImage property, and the group disposes it when it is replaced or when
        ''' the group is disposed. m_BackgroundImage itself is never painted directly.
        ''' </summary>
        <NonSerialized()> Private m_ProcessedBackgroundImage As Image = Nothing
        <NonSerialized()> Private m_Tag As Object = Nothing
        ''' <summary>
        ''' Title band heights come from CalcHeights, or are 0 from Measure for an untitled,
        ''' unpainted group. The TitleText pair records the height before the image-size floor, and
        ''' IsPointInTitle uses the gap between the two pairs to push the clickable strip to the
        ''' bottom of the title.
        ''' </summary>
        <NonSerialized()> Private m_TitleHeightWithoutScroll As Integer = 24
        <NonSerialized()> Private m_TitleHeightWithScroll As Integer = 24
        <NonSerialized()> Private m_TitleTextHeightWithoutScroll As Integer = 24
        <NonSerialized()> Private m_TitleTextHeightWithScroll As Integer = 24
        ''' <summary>
        ''' Y coordinate where Draw last placed the group. SetItemsVisible(False) sets it to
        ''' Integer.MinValue, which keeps IsPointInTitle from ever matching a hidden group.
        ''' </summary>
        <NonSerialized()> Private m_Top As Integer = 0

#End Region

#Region "Properties private variables"

        ''' <summary>
        ''' Backing values of the public properties. The initial colours equal the shared Default*
        ''' properties further down.
        ''' </summary>
        Private m_AnimateGroup As Boolean = True
        Private m_BackColor As Color = SystemColors.Window
        Private m_BackgroundImage As Image = Nothing
        Private m_BackgroundImageTile As Boolean = True
        Private m_BackgroundImageTransparent As Boolean = False
        Private m_BorderColor As Color = SystemColors.Highlight
        Private m_Expanded As Boolean = True
        Private m_Font As Font = Nothing
        Private m_GradientColor As Color = SystemColors.Highlight
        Private m_GradientEnabled As Boolean = False
        Private m_GradientMode As LinearGradientMode = _
            LinearGradientMode.Horizontal
        ''' <summary>
        ''' Created by every constructor. It stays set until PerformDispose releases it.
        ''' </summary>
        Private m_Items As ExplorerBarItems = Nothing
        Private m_Key As String = ""
        ''' <summary>
        ''' Never Nothing: it starts as "" and the Text setter turns Nothing into "".
        ''' </summary>
        Private m_Text As String = ""
        Private m_TitleBackColor As Color = SystemColors.ActiveCaption
        Private m_TitleForeColor As Color = SystemColors.ActiveCaptionText
        Private m_TitleForeColorLight As Color = SystemColors.ControlLight
        Private m_TitleGradientColor As Color = SystemColors.InactiveCaptionText
        Private m_TitleGradientEnabled As Boolean = True
        Private m_TitleGradientMode As LinearGradientMode = _
            LinearGradientMode.Horizontal
        Private m_TitleImage As Image = Nothing
        Private m_ToolTipText As String = ""

#End Region

#Region "Interfaces"

        ''' <summary>
        ''' Builds a new group with the same appearance, key, text, tag and items. The background
        ''' image is cloned here. The Font and TitleImage setters of the new group store clones
        ''' themselves, so the copy owns its own font and images. Tag is shared by reference. Focus,
        ''' hover, measured heights and animation state are not copied.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone

            Dim Group As New ExplorerBarGroup()

            Group.AnimateGroup = m_AnimateGroup
            Group.BackColor = m_BackColor
            Group.BorderColor = m_BorderColor
            If Not (m_BackgroundImage Is Nothing) Then
                Group.BackgroundImage = CType(m_BackgroundImage.Clone(), Image)
            End If
            Group.BackgroundImageTile = m_BackgroundImageTile
            Group.BackgroundImageTransparent = m_BackgroundImageTransparent
            ' The new group has no bar yet, so the Expanded setter stores the value directly
            ' instead of handing the toggle to a bar animation.
            Group.Expanded = m_Expanded
            If Not (m_Font Is Nothing) Then
                Group.Font = m_Font
            End If
            Group.Key = m_Key
            Group.GradientColor = m_GradientColor
            Group.GradientEnabled = m_GradientEnabled
            Group.GradientMode = m_GradientMode
            Group.Tag = m_Tag
            Group.Key = m_Key
            Group.Text = m_Text
            If Not (m_TitleImage Is Nothing) Then
                Group.TitleImage = m_TitleImage
            End If
            Group.TitleBackColor = m_TitleBackColor
            Group.TitleForeColor = m_TitleForeColor
            Group.TitleForeColorLight = m_TitleForeColorLight
            Group.TitleGradientColor = m_TitleGradientColor
            Group.TitleGradientEnabled = m_TitleGradientEnabled
            Group.TitleGradientMode = m_TitleGradientMode
            Group.ToolTipText = m_ToolTipText
            ' Attaching last keeps the earlier setters free of bar callbacks. SetParentBar then
            ' triggers a single relayout and, when a background image was copied, asks the bar to
            ' process it.
            Group.SetParentBar(m_Explorerbar)

            'Items
            For Each BarItem As ExplorerBarItem In m_Items

                Dim NewItem As ExplorerBarItem = CType(BarItem.Clone, ExplorerBarItem)
                Group.Items.Add(NewItem)

            Next

            Return Group

        End Function

#End Region

#Region "Constuctors"

        ''' <summary>
        ''' Leaves Text as "" and raises m_NeedsDefaultText. The other constructors keep that flag
        ''' False.
        ''' </summary>
        Public Sub New()

            m_Items = New ExplorerBarItems()
            m_NeedsDefaultText = True

        End Sub

        ''' <summary>
        ''' Going through the Text setter computes the mnemonic. OnFontChanged does nothing here
        ''' because no bar is attached yet.
        ''' </summary>
        Public Sub New(ByVal sText As String)

            m_Items = New ExplorerBarItems()
            Me.Text = sText

        End Sub

        Public Sub New(ByVal sText As String, ByVal sKey As String)

            m_Items = New ExplorerBarItems()
            Me.Text = sText
            Me.Key = sKey

        End Sub

        ''' <summary>
        ''' The TitleImage setter stores a clone, so the caller keeps ownership of oTitleImage and
        ''' may dispose it.
        ''' </summary>
        Public Sub New(ByVal sText As String, ByVal sKey As String, ByVal oTitleImage As Image)

            m_Items = New ExplorerBarItems()
            Me.Text = sText
            Me.Key = sKey
            Me.TitleImage = oTitleImage

        End Sub

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised only through OnClick, with the arguments the caller built.
        ''' </summary>
        Public Event Click(ByVal sender As Object, ByVal e As GroupClickEventArgs)

#End Region

#Region "Internal methods"

        ''' <summary>
        ''' True while either animation flag set by SetAnimationState is on.
        ''' </summary>
        Friend Function IsAnimating() As Boolean

            If Not m_IsExpanding AndAlso Not m_IsCollapsing Then

                Return False

            End If

            Return True

        End Function

        ''' <summary>
        ''' Any item of the Control type rules out animation, because a hosted control cannot be
        ''' drawn into the fading bitmap. An empty group can always animate.
        ''' </summary>
        Public Function CanAnimateGroup() As Boolean

            For Each BarItem As ExplorerBarItem In m_Items

                If BarItem.ItemType = ExplorerBarItemTypeEnum.Control Then Return False

            Next

            Return True

        End Function

        ''' <summary>
        ''' Exact, case-sensitive comparison, so "&amp;File" matches 'F' but not 'f'.
        ''' </summary>
        Public Function ContainsMnemonic(ByVal CharCode As Char) As Boolean

            Return m_MnemonicChar = CharCode

        End Function

        ''' <summary>
        ''' Paints the title band at oDp.Top across the width minus GroupsHorizontalMargin on both
        ''' sides, then the focus frame, the title image and the text. It returns the title height
        ''' for the current scrollbar state, and Draw passes that value to DrawBackground as the
        ''' point where the body starts. For a width of 200 and a margin of 8, the band is X 8,
        ''' width 184. With no parent bar it draws nothing and returns 0.
        ''' </summary>
        Private Function DoDraw(ByVal oDp As DrawParams) As Integer

            Dim oFont As Font = Nothing
            Dim bFreeFont As Boolean = False
            Dim oFormat As StringFormat = Nothing

            If m_Explorerbar Is Nothing Then Return 0
            Dim XMargin As Integer = m_Explorerbar.GroupsHorizontalMargin

            Dim r As Rectangle

            ' Width and title height are both taken from the set measured for the current
            ' scrollbar state.
            If oDp.ScrollShowing Then

                r = New Rectangle(XMargin, oDp.Top, oDp.WidthWithScroll - (XMargin * 2), m_TitleHeightWithScroll)

            Else

                r = New Rectangle(XMargin, oDp.Top, oDp.WidthWithoutScroll - (XMargin * 2), m_TitleHeightWithoutScroll)

            End If

            Dim iRes As Integer = 0

            ' A zero-size band (for example a title Measure zeroed) skips the background, because
            ' LinearGradientBrush cannot take an empty rectangle. iRes then stays 0, which also
            ' gives the text rectangle a zero height, so no text is drawn.
            If r.Height <= 0 OrElse r.Width <= 0 Then

                iRes = 0

            Else

                iRes = DoDrawTitleBackGround(oDp.Graphics, r, oDp.RightToLeft, m_Expanded, m_MouseOver, m_MouseDown, oDp.DrawGroupsBackground)

            End If

            ' The dotted focus frame appears only when the bar reports keyboard focus as active
            ' and this group holds focus.
            If m_Explorerbar.IsKeyboardFocusActive() Then

                If m_Focused Then

                    Dim oRect As New Rectangle(r.Location, r.Size)

                    ' The frame is limited to the bottom iRes pixels of the band. It is then inset
                    ' by one pixel so it falls inside the border lines drawn by
                    ' DoDrawTitleBackGround.
                    If oRect.Height > iRes Then

                        oRect.Y += (oRect.Height - iRes)
                        oRect.Height = iRes

                    End If

                    oRect.Inflate(-1, -1)
                    ControlPaint.DrawFocusRectangle(oDp.Graphics, oRect)

                End If

            End If

            If Not m_TitleImage Is Nothing Then

                ' Centres the image vertically. For example, a 24-pixel band gives 12 - 8 = 4.
                Dim iImageY As Integer = (r.Height \ 2) - (ImageSize \ 2)

                ' With right-to-left layout the image sits at the right edge, inset by PaddingX.
                ' It is drawn only when at least ImageSize + 8 pixels remain to its left for the
                ' glyph. Example: band X 8, width 184 gives Right 192 and image Left 192 - 4 - 16
                ' = 172, which is more than 32, so the image is drawn and the text area narrows by
                ' 24 (image plus two paddings).
                If oDp.RightToLeft Then

                    Dim rPic As New Rectangle(r.Right - PaddingX - ImageSize, r.Top + iImageY, ImageSize, ImageSize)

                    If (rPic.Left > r.Left + ImageSize + 8) Then

                        oDp.Graphics.DrawImage(m_TitleImage, rPic)
                        r.Width -= 24

                    Else

                        r.Width -= PaddingX

                    End If

                Else

                    ' Left-to-right: the image goes at Left + PaddingX, and the text area then
                    ' starts PaddingX past it. Example: band X 8, width 184 gives image Right 28,
                    ' which is less than 184 - 24 = 160. The image is drawn, r.X becomes 32 and
                    ' the width becomes 156. If the image does not fit, it is skipped and only the
                    ' padding is applied.
                    Dim rPic As New Rectangle(r.Left + PaddingX, r.Top + iImageY, ImageSize, ImageSize)

                    If rPic.Right < r.Width - ImageSize - 8 Then

                        oDp.Graphics.DrawImage(m_TitleImage, rPic)
                        r.X = rPic.Right + PaddingX
                        r.Width -= rPic.Right

                    Else

                        r.X = r.X + PaddingX
                        r.Width -= PaddingX

                    End If

                End If

            Else

                ' Without an image, only a PaddingX inset is applied on the leading side. In
                ' right-to-left layout the leading side is the right edge, so only the width
                ' shrinks.
                If oDp.RightToLeft Then

                    r.Width -= PaddingX

                Else

                    r.X = r.X + PaddingX
                    r.Width -= PaddingX

                End If

            End If

            ' With no group font, a bold copy of the bar's default font is made. bFreeFont ensures
            ' only that temporary font is disposed at the end, never the stored m_Font.
            oFont = m_Font

            If oFont Is Nothing Then

                oFont = New Font(oDp.DefaultFont.FontFamily.Name, oDp.DefaultFont.Size, oDp.DefaultFont.Style Or FontStyle.Bold)
                bFreeFont = True

            End If

            oFormat = GetStringFormat(oDp.RightToLeft)

            ' Hovering switches the text to TitleForeColorLight.
            If (Not m_Text Is Nothing) AndAlso (m_Text.Length > 0) Then

                Dim c As Color = If(m_MouseOver, m_TitleForeColorLight, m_TitleForeColor)

                Using oBrush As Brush = New SolidBrush(c)

                    Dim rs As Rectangle

                    ' ImageSize + 8 pixels are removed on the side where DoDrawTitleBackGround
                    ' puts the glyph: the left in right-to-left layout, the right otherwise.
                    ' Example: text area X 32, width 156 becomes width 132.
                    If oDp.RightToLeft Then

                        rs = New Rectangle(r.Left + ImageSize + 8, r.Top, r.Width - ImageSize - 8, r.Height)

                    Else

                        rs = New Rectangle(r.Left, r.Top, r.Width - ImageSize - 8, r.Height)

                    End If

                    ' The text is confined to the bottom iRes pixels of the band and centred
                    ' vertically there by the string format.
                    rs.Y = rs.Y + (r.Height - iRes)
                    rs.Height = iRes

                    ' Zero or negative rectangles are skipped. This happens when the band is too
                    ' narrow for text beside the glyph and image.
                    If rs.Width > 0 AndAlso rs.Height > 0 Then

                        oDp.Graphics.DrawString(m_Text, oFont, oBrush, rs, oFormat)

                    End If

                End Using

            End If

            ' The StringFormat returned by GetStringFormat is a new object owned by this method,
            ' so it is disposed here.
            oFormat.Dispose()

            If bFreeFont Then

                oFont.Dispose()

            End If

            ' Horizontal adjustments never change r.Height, so this is the band height chosen at
            ' the top of the method.
            Return r.Height

        End Function

        ''' <summary>
        ''' Paints the title band: an optional gradient fill with a border, then the glyph in a
        ''' 16-pixel box, plus a raised or sunken 3D frame around that box on hover or press. It
        ''' returns rTitle.Height, which DoDraw uses to size the focus frame and the text.
        ''' </summary>
        Private Function DoDrawTitleBackGround(ByVal oG As Graphics, ByVal rTitle As Rectangle, ByVal bRightToLeft As Boolean, ByVal bExpanded As Boolean, ByVal bMouseOver As Boolean, ByVal bMouseDown As Boolean, ByVal bDrawBkg As Boolean) As Integer

            If bDrawBkg Then

                Dim c1 As Color = m_TitleBackColor
                ' When the title gradient is off, both ends of the brush get the same colour,
                ' which yields a solid fill.
                Dim c2 As Color = If(m_TitleGradientEnabled, m_TitleGradientColor, m_TitleBackColor)

                Using oBrush As New Drawing2D.LinearGradientBrush(rTitle, c1, c2, m_TitleGradientMode)

                    oG.FillRectangle(oBrush, rTitle)

                End Using

                Using oPen As New Pen(m_BorderColor)

                    ' The top, left, bottom and right edges are drawn with Right - 1 and Bottom -
                    ' 1 so the lines stay inside the rectangle being filled.
                    oG.DrawLine(oPen, rTitle.Left, rTitle.Top, rTitle.Right - 1, rTitle.Top)
                    oG.DrawLine(oPen, rTitle.Left, rTitle.Top, rTitle.Left, rTitle.Bottom)
                    oG.DrawLine(oPen, rTitle.Left, rTitle.Bottom - 1, rTitle.Right - 1, rTitle.Bottom - 1)
                    oG.DrawLine(oPen, rTitle.Right - 1, rTitle.Bottom, rTitle.Right - 1, rTitle.Top)

                End Using

            End If

            ' The glyph box is centred vertically and inset by PaddingX from the left edge in
            ' right-to-left layout, or from the right edge otherwise. It sits on the side opposite
            ' the title image.
            Dim rIcon As New Rectangle(rTitle.Location, rTitle.Size)
            rIcon.Y = rIcon.Top + ((rIcon.Height - ImageSize) \ 2)
            rIcon.Height = ImageSize

            If bRightToLeft Then

                rIcon.X = rIcon.X + PaddingX
                rIcon.Width = ImageSize

            Else

                rIcon.X = rIcon.Right - ImageSize - PaddingX
                rIcon.Width = ImageSize

            End If

            ' The glyph takes TitleBackColor when the title gradient is on and not vertical, and
            ' TitleForeColor otherwise.
            Dim c3 As Color = If(m_TitleGradientEnabled AndAlso m_TitleGradientMode <> LinearGradientMode.Vertical, _
                m_TitleBackColor, m_TitleForeColor)

            Using oPen As New Pen(c3)

                ' Expanded draws two stacked chevrons pointing up, the apex at the top (y 4 and y
                ' 8 within the box). Each chevron is traced twice, the second copy one pixel
                ' inward, to make it two pixels thick.
                If bExpanded Then

                    oG.DrawLine(oPen, rIcon.Left + 5, rIcon.Top + 7, rIcon.Left + 8, rIcon.Top + 4)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 4, rIcon.Left + 11, rIcon.Top + 7)
                    oG.DrawLine(oPen, rIcon.Left + 6, rIcon.Top + 7, rIcon.Left + 8, rIcon.Top + 5)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 5, rIcon.Left + 10, rIcon.Top + 7)

                    oG.DrawLine(oPen, rIcon.Left + 5, rIcon.Top + 11, rIcon.Left + 8, rIcon.Top + 8)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 8, rIcon.Left + 11, rIcon.Top + 11)
                    oG.DrawLine(oPen, rIcon.Left + 6, rIcon.Top + 11, rIcon.Left + 8, rIcon.Top + 9)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 9, rIcon.Left + 10, rIcon.Top + 11)

                Else

                    ' Collapsed mirrors the expanded shape: two chevrons with the apex at the
                    ' bottom (y 7 and y 11), each also traced twice.
                    oG.DrawLine(oPen, rIcon.Left + 5, rIcon.Top + 4, rIcon.Left + 8, rIcon.Top + 7)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 7, rIcon.Left + 11, rIcon.Top + 4)
                    oG.DrawLine(oPen, rIcon.Left + 6, rIcon.Top + 4, rIcon.Left + 8, rIcon.Top + 6)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 6, rIcon.Left + 10, rIcon.Top + 4)

                    oG.DrawLine(oPen, rIcon.Left + 5, rIcon.Top + 8, rIcon.Left + 8, rIcon.Top + 11)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 11, rIcon.Left + 11, rIcon.Top + 8)
                    oG.DrawLine(oPen, rIcon.Left + 6, rIcon.Top + 8, rIcon.Left + 8, rIcon.Top + 10)
                    oG.DrawLine(oPen, rIcon.Left + 8, rIcon.Top + 10, rIcon.Left + 10, rIcon.Top + 8)

                End If

                ' The 3D frame appears only under the mouse. It is sunken while the button is held
                ' and raised otherwise.
                If bMouseOver Then

                    If bMouseDown Then

                        ControlPaint.DrawBorder3D(oG, rIcon, Border3DStyle.Sunken, Border3DSide.Top Or Border3DSide.Bottom Or Border3DSide.Right Or Border3DSide.Left)

                    Else

                        ControlPaint.DrawBorder3D(oG, rIcon, Border3DStyle.Raised, Border3DSide.Top Or Border3DSide.Bottom Or Border3DSide.Right Or Border3DSide.Left)

                    End If

                End If

            End Using

            Return rTitle.Height

        End Function

        ''' <summary>
        ''' Returns the parent set by SetParentBar, or Nothing while detached.
        ''' </summary>
        Public Function ExplorerBar() As ExplorerBar

            Return m_Explorerbar

        End Function

        ''' <summary>
        ''' Builds a fresh typographic StringFormat that the caller must dispose. Text is
        ''' near-aligned, centred vertically, kept on one line (NoWrap with LineLimit) and trimmed
        ''' with an ellipsis, and right-to-left direction is added when requested. Each flag is
        ''' added only if it is absent, which gives the same result as OR-ing it in.
        ''' </summary>
        Private Function GetStringFormat(ByVal bRightToLeft As Boolean) As StringFormat

            Dim oRes As New StringFormat(StringFormat.GenericTypographic)

            oRes.Alignment = StringAlignment.Near
            oRes.LineAlignment = StringAlignment.Center

            If (oRes.FormatFlags And StringFormatFlags.LineLimit) = 0 Then

                oRes.FormatFlags = oRes.FormatFlags Or StringFormatFlags.LineLimit

            End If

            If (oRes.FormatFlags And StringFormatFlags.NoWrap) = 0 Then

                oRes.FormatFlags = oRes.FormatFlags Or StringFormatFlags.NoWrap

            End If

            If bRightToLeft Then

                If (oRes.FormatFlags And StringFormatFlags.DirectionRightToLeft) = 0 Then

                    oRes.FormatFlags = oRes.FormatFlags Or StringFormatFlags.DirectionRightToLeft

                End If

            End If

            oRes.Trimming = StringTrimming.EllipsisCharacter

            Return oRes

        End Function

        ''' <summary>
        ''' Height when the vertical scrollbar is hidden. While fading it is m_HeightWithoutScroll +
        ''' m_AnimationOffset whatever Expanded says. For example, 120 with m_AnimationOffset -40 reports
        ''' 80. When collapsed it is the title height alone.
        ''' </summary>
        Friend Function GetHeightWithoutScroll() As Integer

            Dim iRes As Integer = 0

            ' The animation check comes before Expanded, so a collapsing group keeps reporting its
            ' shrinking height rather than snapping to the title height.
            If m_IsCollapsing OrElse m_IsExpanding Then

                iRes = m_HeightWithoutScroll + m_AnimationOffset

            Else

                If m_Expanded Then

                    iRes = m_HeightWithoutScroll

                Else

                    iRes = m_TitleHeightWithoutScroll

                End If

            End If

            Return iRes

        End Function

        ''' <summary>
        ''' Same rule as GetHeightWithoutScroll, using the heights measured with the scrollbar showing.
        ''' </summary>
        Friend Function GetHeightWithScroll() As Integer

            Dim iRes As Integer = 0

            If m_IsExpanding OrElse m_IsCollapsing Then

                iRes = m_HeightWithScroll + m_AnimationOffset

            Else

                If m_Expanded Then

                    iRes = m_HeightWithScroll

                Else

                    iRes = m_TitleHeightWithScroll

                End If

            End If

            Return iRes

        End Function

        ''' <summary>
        ''' Hit test for the title against the position recorded by the last Draw. X must lie
        ''' between the left margin and the client width minus the margin, also minus the scrollbar
        ''' width when the scrollbar is visible. Y must lie in the strip that ends at the bottom of
        ''' the title. Both ends are inclusive, so with m_Top 100 and a 24-pixel title, y values 100
        ''' through 124 match.
        ''' </summary>
        Friend Function IsPointInTitle(ByVal oPt As Point) As Boolean

            If m_Explorerbar Is Nothing Then Return False

            Dim bRes As Boolean = False
            Dim XMargin As Integer = m_Explorerbar.GroupsHorizontalMargin
            Dim XRight As Integer = m_Explorerbar.ClientSize.Width - XMargin
            Dim TitleTop As Integer
            Dim TitleHeight As Integer

            ' Reads the live scrollbar visibility of the bar rather than a DrawParams value, so
            ' the result follows the current layout state.
            If m_Explorerbar.VScrollBar.Visible Then

                TitleHeight = m_TitleTextHeightWithScroll
                XRight = XRight - m_Explorerbar.VScrollBar.Width
                TitleTop = m_Top + (m_TitleHeightWithScroll - m_TitleTextHeightWithScroll)

            Else

                TitleHeight = m_TitleHeightWithoutScroll
                TitleTop = m_Top + (m_TitleHeightWithoutScroll - m_TitleTextHeightWithoutScroll)

            End If

            If oPt.Y >= TitleTop AndAlso oPt.Y <= TitleTop + TitleHeight AndAlso oPt.X >= XMargin AndAlso oPt.X <= XRight Then

                bRes = True

            End If

            Return bRes

        End Function

        ''' <summary>
        ''' Height of the title alone, the size the group shrinks to when collapsed without a
        ''' scrollbar. The next method gives the same for the scrollbar layout.
        ''' </summary>
        Friend Function GetCollapsedHeight() As Integer

            Return m_TitleHeightWithoutScroll

        End Function

        Friend Function GetCollapsedHeightWithScroll() As Integer

            Return m_TitleHeightWithScroll

        End Function

        Friend ReadOnly Property Top() As Integer
            Get
                Return m_Top
            End Get
        End Property

        ''' <summary>
        ''' Finds the first '&amp;' only. "&amp;File" gives 'F'. A trailing '&amp;', as in "Save
        ''' &amp;", or text with no '&amp;' gives Chr(0). "A &amp;&amp; B" gives '&amp;'.
        ''' </summary>
        Private Sub InitMnemonicChar()

            Dim Pos As Integer = m_Text.IndexOf("&")

            If Pos > -1 Then

                If Pos < m_Text.Length - 1 Then

                    m_MnemonicChar = m_Text.Substring(Pos + 1, 1).ToCharArray()(0)

                Else

                    m_MnemonicChar = Chr(0)

                End If

            Else

                m_MnemonicChar = Chr(0)

            End If

        End Sub

        ''' <summary>
        ''' Paints the body below the title: a gradient fill with left, bottom and right borders
        ''' when the bar draws group backgrounds, then the processed background image, tiled or
        ''' stretched. The body height is the measured full height minus iTitleHeight, so a group
        ''' with no items (equal heights) gets an empty rectangle and nothing is painted.
        ''' </summary>
        Private Sub DrawBackground(ByVal oDp As DrawParams, ByVal iTitleHeight As Integer)

            If m_Explorerbar Is Nothing Then Exit Sub

            Dim iTop As Integer = 0
            Dim iBodyHeightWithScroll As Integer = 0
            Dim iBodyHeightWithoutScroll As Integer = 0
            Dim XMargin As Integer = m_Explorerbar.GroupsHorizontalMargin

            ' Normally the body starts right under the title. While animating, iTop stays 0
            ' because Draw routes this painting into the animation bitmap, whose row 0 it later
            ' places at the title's lower edge.
            If Not m_IsExpanding AndAlso Not m_IsCollapsing Then

                iTop = oDp.Top + iTitleHeight

            End If

            Dim rGrBkg As Rectangle = Rectangle.Empty
            ' Example: a full height of 120 and a 24-pixel title leave a 96-pixel body.
            iBodyHeightWithScroll = m_HeightWithScroll - iTitleHeight
            iBodyHeightWithoutScroll = m_HeightWithoutScroll - iTitleHeight

            ' Net effect of the branches: with the scrollbar showing, the with-scroll width and
            ' body height are used; otherwise the without-scroll ones are used.
            If oDp.ScrollShowing Then

                If oDp.ScrollShowing Then

                    If iBodyHeightWithScroll > 0 Then

                        rGrBkg = New Rectangle(XMargin, iTop, oDp.WidthWithScroll - (XMargin * 2), iBodyHeightWithScroll)

                    End If

                Else

                    If iBodyHeightWithoutScroll > 0 Then

                        rGrBkg = New Rectangle(XMargin, iTop, oDp.WidthWithScroll - (XMargin * 2), iBodyHeightWithoutScroll)

                    End If

                End If

            Else

                If oDp.ScrollShowing Then

                    If iBodyHeightWithScroll > 0 Then

                        rGrBkg = New Rectangle(XMargin, iTop, oDp.WidthWithoutScroll - (XMargin * 2), iBodyHeightWithScroll)

                    End If

                Else

                    If iBodyHeightWithoutScroll > 0 Then

                        rGrBkg = New Rectangle(XMargin, iTop, oDp.WidthWithoutScroll - (XMargin * 2), iBodyHeightWithoutScroll)

                    End If

                End If

            End If

            If Not rGrBkg.IsEmpty Then

                If m_IsExpanding OrElse m_IsCollapsing Then

                    ' During a fade the body grows or shrinks by m_AnimationOffset, matching
                    ' GetHeightWithScroll and GetHeightWithoutScroll.
                    rGrBkg.Height = rGrBkg.Height + m_AnimationOffset

                End If

            End If

            ' The top border is left out because the body meets the title, which draws its own
            ' bottom line.
            If Not rGrBkg.IsEmpty Then

                If oDp.DrawGroupsBackground Then

                    Dim c1 As Color = m_BackColor
                    Dim c2 As Color = If(m_GradientEnabled, m_GradientColor, m_BackColor)

                    Using oBrush As New Drawing2D.LinearGradientBrush(rGrBkg, c1, c2, m_GradientMode)

                        oDp.Graphics.FillRectangle(oBrush, rGrBkg)

                    End Using

                    Using oPen As Pen = New Pen(m_BorderColor)

                        oDp.Graphics.DrawLine(oPen, rGrBkg.Left, rGrBkg.Top, rGrBkg.Left, rGrBkg.Bottom)
                        oDp.Graphics.DrawLine(oPen, rGrBkg.Left, rGrBkg.Bottom, rGrBkg.Right - 1, rGrBkg.Bottom)
                        oDp.Graphics.DrawLine(oPen, rGrBkg.Right - 1, rGrBkg.Bottom, rGrBkg.Right - 1, rGrBkg.Top)

                    End Using

                End If

            End If

            ' The processed image is painted even when group backgrounds are off, as long as the
            ' body rectangle is not empty.
            If Not rGrBkg.IsEmpty AndAlso Not m_ProcessedBackgroundImage Is Nothing Then

                ' Tiling repeats the image with a TextureBrush. Otherwise the image is stretched
                ' to fill the body rectangle.
                If m_BackgroundImageTile Then

                    Using oBrush As New TextureBrush(m_ProcessedBackgroundImage, WrapMode.Tile)

                        oDp.Graphics.FillRectangle(oBrush, rGrBkg)

                    End Using

                Else

                    oDp.Graphics.DrawImage(m_ProcessedBackgroundImage, rGrBkg)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Records m_Top, paints the title through DoDraw, then paints the body and items while the
        ''' group is expanded or animating. While animating with an AnimationBitmap present,
        ''' oDp.Graphics is temporarily swapped for a Graphics on that bitmap. The body and items
        ''' are drawn there and then blended onto the real surface with m_Alpha. oDp is modified:
        ''' Graphics is restored before returning, and Top is left at the point after the last item,
        ''' or at the group top when collapsed.
        ''' </summary>
        Friend Sub Draw(ByVal oDp As DrawParams)

            If m_Explorerbar Is Nothing Then Exit Sub

            Dim XMargin As Integer = m_Explorerbar.GroupsHorizontalMargin

            m_Top = oDp.Top

            Dim iTitleHeight As Integer = DoDraw(oDp)

            If m_Expanded OrElse m_IsExpanding OrElse m_IsCollapsing Then

                Dim g As Graphics = oDp.Graphics
                Dim gInner As Graphics = g

                If m_IsExpanding OrElse m_IsCollapsing Then

                    If Not oDp.AnimationBitmap Is Nothing Then

                        gInner = Graphics.FromImage(oDp.AnimationBitmap)
                        oDp.Graphics = gInner

                    End If

                End If

                DrawBackground(oDp, iTitleHeight)

                ' Pos starts at the title's lower edge, and the first item goes 4 pixels below it.
                ' Example: top 100 and a 24-pixel title give a title bottom of 124 and items
                ' starting at 128.
                Dim Pos As Integer

                If oDp.ScrollShowing Then

                    Pos = oDp.Top + m_TitleHeightWithScroll

                Else

                    Pos = oDp.Top + m_TitleHeightWithoutScroll

                End If

                Dim iTitleBottom As Integer = Pos
                Pos = Pos + 4

                Dim iItemsTop As Integer = 0

                ' While animating, items are drawn into the bitmap starting at m_AnimationOffset,
                ' so a negative offset slides them up under the title. iItemsTop keeps the
                ' on-screen start so oDp.Top can be translated back afterwards. Example: top 100,
                ' title 24, offset -40 gives Pos 88 and items drawn at y -40.
                If m_IsExpanding OrElse m_IsCollapsing Then

                    Pos += m_AnimationOffset
                    iItemsTop = Pos
                    oDp.Top = m_AnimationOffset

                Else

                    oDp.Top = Pos

                End If

                ' Each item is drawn at oDp.Top, which is then advanced past the item's height for
                ' the current scrollbar state plus ItemsVerticalMargin.
                For Idx As Integer = 0 To m_Items.Count - 1

                    Dim BarItem As ExplorerBarItem = m_Items(Idx)

                    BarItem.DrawItem(oDp)

                    If oDp.ScrollShowing Then

                        Pos = oDp.Top + BarItem.HeightWithScroll

                    Else

                        Pos = oDp.Top + BarItem.HeightWithoutScroll

                    End If

                    BarItem = Nothing
                    oDp.Top = Pos + m_Explorerbar.ItemsVerticalMargin

                Next

                ' Removes the margin added after the last item, so oDp.Top ends at that item's
                ' bottom edge.
                If m_Items.Count > 0 Then

                    oDp.Top -= m_Explorerbar.ItemsVerticalMargin

                End If

                ' Converts the bitmap-relative position back to the group's coordinates. Example:
                ' offset -40 with one 20-pixel item ends at -20, plus iItemsTop 88, giving 68.
                If m_IsExpanding OrElse m_IsCollapsing Then

                    oDp.Top += iItemsTop

                End If

                ' Blending runs only when a bitmap Graphics was actually created. Otherwise
                ' everything was already drawn straight onto the real surface.
                If Not gInner Is g Then

                    Dim rgClip As Rectangle

                    ' As in DrawBackground, the effective choice is the with-scroll width and
                    ' heights when the scrollbar shows and the without-scroll ones otherwise. The
                    ' clip height is the body height plus the animation offset. Example: 120 - 24
                    ' - 40 = 56 rows.
                    If oDp.ScrollShowing Then

                        If oDp.ScrollShowing Then

                            rgClip = New Rectangle(XMargin, iTitleBottom, oDp.WidthWithScroll - XMargin * 2, m_HeightWithScroll - m_TitleHeightWithScroll + m_AnimationOffset)

                        Else

                            rgClip = New Rectangle(XMargin, iTitleBottom, oDp.WidthWithScroll - XMargin * 2, m_HeightWithoutScroll - m_TitleHeightWithoutScroll + m_AnimationOffset)

                        End If

                    Else

                        If oDp.ScrollShowing Then

                            rgClip = New Rectangle(XMargin, iTitleBottom, oDp.WidthWithoutScroll - XMargin * 2, m_HeightWithScroll - m_TitleHeightWithScroll + m_AnimationOffset)

                        Else

                            rgClip = New Rectangle(XMargin, iTitleBottom, oDp.WidthWithoutScroll - XMargin * 2, m_HeightWithoutScroll - m_TitleHeightWithoutScroll + m_AnimationOffset)

                        End If

                    End If

                    ' The 5x5 ColorMatrix that will be applied to the image.
                    Dim cm As ColorMatrix

                    ' Identity matrix except the alpha scale m_Alpha / 255. For example, 255
                    ' draws the body opaque, 0 hides it, and 128 gives about half opacity.
                    cm = New ColorMatrix(New Single()() {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, m_Alpha / 255.0F, 0}, New Single() {0, 0, 0, 0, 1}})

                    ' The ImageAttributes object that will be passed to the drawing method.
                    Dim ia As New ImageAttributes()

                    Try

                        ' ColorAdjustType.Bitmap makes the alpha scale apply when a bitmap is
                        ' drawn, which is how the bitmap is drawn here.
                        ia.SetColorMatrix(cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)

                        ' Source row 0 of the bitmap is drawn at iTitleBottom, the title's lower edge.
                        ' This is why DrawBackground starts the body at 0 while fading.
                        g.DrawImage(oDp.AnimationBitmap, rgClip, rgClip.Left, 0, rgClip.Width, rgClip.Height, GraphicsUnit.Pixel, ia)

                    Finally

                        ' Disposed in Finally so the ImageAttributes handle is released even if
                        ' DrawImage throws.
                        ia.Dispose()

                    End Try

                    cm = Nothing
                    ' oDp.Graphics is restored before the bitmap Graphics is disposed, so later
                    ' users of oDp never receive a disposed Graphics.
                    oDp.Graphics = g
                    gInner.Dispose()

                End If

                g = Nothing
                gInner = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Delegates scrolling to the bar. It does nothing when the group has no parent.
        ''' </summary>
        Public Sub EnsureVisible()

            If m_Explorerbar Is Nothing Then Exit Sub

            m_Explorerbar.ScrollGroupIntoView(Me)

        End Sub

        ''' <summary>
        ''' Shows or hides the items' hosted controls and hit positions. For control items, the
        ''' Visible flag follows bValue, except when hiding while m_Expanded is True: the control
        ''' then stays visible but is moved to Integer.MinValue. Hiding also moves every item and
        ''' the group's m_Top to Integer.MinValue so hit tests cannot match. SetExpandedState passes
        ''' m_Expanded itself, so on that path a True value shows controls and a False value hides
        ''' them.
        ''' </summary>
        Friend Sub SetItemsVisible(ByVal bValue As Boolean)

            For Idx As Integer = 0 To m_Items.Count - 1

                Dim BarItem As ExplorerBarItem = m_Items(Idx)

                If BarItem.ItemType = ExplorerBarItemTypeEnum.Control Then

                    If Not BarItem.Control Is Nothing Then

                        If Not m_Expanded OrElse bValue Then

                            BarItem.Control.Visible = bValue

                        Else

                            BarItem.Control.Top = Integer.MinValue

                        End If

                    End If

                End If

                If Not bValue Then

                    BarItem.Top = Integer.MinValue

                End If

            Next

            If Not bValue Then

                m_Top = Integer.MinValue

            End If

        End Sub

        ''' <summary>
        ''' Fills m_HeightWithScroll and m_HeightWithoutScroll. A
        ''' group with no background drawing and empty text gets a zero-height title.
        ''' </summary>
        Friend Sub Measure(ByVal oMp As MeasureItemParams)

            If m_Explorerbar Is Nothing Then Exit Sub

            ' A group that neither paints a background nor has text gets zero title heights, so
            ' only its items take space.
            If Not oMp.DrawGroupsBackground AndAlso _
                m_Text.Length = 0 Then

                m_TitleHeightWithScroll = 0
                m_TitleHeightWithoutScroll = 0
                m_HeightWithScroll = 0
                m_HeightWithoutScroll = 0

            Else

                ' Totals start from the title heights CalcHeights just stored.
                CalcHeights(oMp)
                m_HeightWithScroll = m_TitleHeightWithScroll
                m_HeightWithoutScroll = m_TitleHeightWithoutScroll

            End If

            ' Each item is measured first so its heights are current, then added together with one
            ' ItemsVerticalMargin.
            If Not m_Items Is Nothing Then

                If m_Items.Count > 0 Then

                    For Idx As Integer = 0 To m_Items.Count - 1

                        Dim BarItem As ExplorerBarItem = m_Items(Idx)

                        BarItem.MeasureItem(oMp)
                        m_HeightWithScroll = m_HeightWithScroll + BarItem.HeightWithScroll
                        m_HeightWithoutScroll = m_HeightWithoutScroll + BarItem.HeightWithoutScroll
                        m_HeightWithScroll = m_HeightWithScroll + m_Explorerbar.ItemsVerticalMargin
                        m_HeightWithoutScroll = m_HeightWithoutScroll + m_Explorerbar.ItemsVerticalMargin
                        BarItem = Nothing

                    Next

                    ' The last margin is replaced by 8 pixels: 4 above the first item (Draw's
                    ' offset) and 4 below the last. Example: title 24, two 20-pixel items and
                    ' margin 2 give 24 + 22 + 22 + 8 - 2 = 74.
                    m_HeightWithScroll = m_HeightWithScroll + (8 - m_Explorerbar.ItemsVerticalMargin)
                    m_HeightWithoutScroll = m_HeightWithoutScroll + (8 - m_Explorerbar.ItemsVerticalMargin)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Title height without scrollbar (m_TitleHeightWithoutScroll) and with scrollbar
        ''' (m_TitleHeightWithScroll). Both are never less than 24.
        ''' </summary>
        Private Sub CalcHeights(ByVal oMp As MeasureItemParams)

            If m_Explorerbar Is Nothing Then Exit Sub

            Const Limit As Integer = 512
            Dim iHeightWithScroll As Integer = GetHeightWithScroll()
            Dim iHeightWithoutScroll As Integer = GetHeightWithoutScroll()
            Dim iTitleHeightWithScroll As Integer = 0
            Dim iTitleHeightWithoutScroll As Integer = 0

            ' When backgrounds are painted, the title starts from ImageSize and is raised to the
            ' 24-pixel floor below, so its height does not depend on the font.
            If oMp.DrawGroupsBackground Then

                iTitleHeightWithScroll = ImageSize
                iTitleHeightWithoutScroll = iTitleHeightWithScroll

            Else

                ' Without backgrounds, the title height follows the wrapped text height plus 8.
                ' The text is measured with the group font or a temporary bold default font, which
                ' is disposed afterwards.
                Dim oFont As Font = Font
                Dim bFreeFont As Boolean = False

                If oFont Is Nothing Then

                    oFont = New Font(oMp.DefaultFont.FontFamily.Name, oMp.DefaultFont.Size, oMp.DefaultFont.Style Or FontStyle.Bold)
                    bFreeFont = True

                End If

                ' The available width is the client width without a scrollbar, minus both margins,
                ' minus 20 when there is an image, minus the glyph box and 8 more. Example: 200 -
                ' 16 - 20 - 16 - 8 = 140 pixels.
                Dim r As New Rectangle(0, 0, oMp.WidthWithoutScroll - m_Explorerbar.GroupsHorizontalMargin * 2, Limit)

                If Not m_TitleImage Is Nothing Then

                    r.X = r.X + 20
                    r.Width = r.Width - 20

                End If

                r.Width = r.Width - ImageSize

                If Not oMp.DrawGroupsBackground Then

                    r.Width = r.Width - 8

                    Dim iTextWidth As Integer = r.Width
                    Dim oTextSize As SizeF = oMp.Graphics.MeasureString(m_Text, oFont, iTextWidth)
                    iTitleHeightWithoutScroll = CInt(oTextSize.Height) + 8
                    ' The scrollbar-showing width is adjusted by the difference between the two
                    ' client widths. Text that wraps to more lines there gives a taller
                    ' title with the scrollbar showing.
                    iTextWidth = iTextWidth - (oMp.WidthWithoutScroll - oMp.WidthWithScroll)
                    oTextSize = oMp.Graphics.MeasureString(m_Text, oFont, iTextWidth)
                    iTitleHeightWithScroll = CInt(oTextSize.Height) + 8

                Else

                    Dim oTextSize As SizeF

                    Using oFormat As StringFormat = GetStringFormat(False)

                        oTextSize = oMp.Graphics.MeasureString("W", oFont, oMp.WidthWithoutScroll, oFormat)

                    End Using

                    iTitleHeightWithoutScroll = CInt(oTextSize.Height) + 8
                    iTitleHeightWithScroll = iTitleHeightWithoutScroll

                End If

                If bFreeFont Then

                    oFont.Dispose()
                    oFont = Nothing

                End If

            End If

            ' Both title heights are floored at 24 pixels, so a small font still leaves room for
            ' the 16-pixel glyph and image.
            If iTitleHeightWithoutScroll < 24 Then

                iTitleHeightWithoutScroll = 24

            End If

            If iTitleHeightWithScroll < 24 Then

                iTitleHeightWithScroll = 24

            End If

            ' Stored before the image floor so IsPointInTitle can tell the text strip from the
            ' full band.
            m_TitleTextHeightWithoutScroll = iTitleHeightWithoutScroll
            m_TitleTextHeightWithScroll = iTitleHeightWithScroll

            If Not m_TitleImage Is Nothing Then

                If iTitleHeightWithScroll < ImageSize Then

                    iTitleHeightWithScroll = ImageSize

                End If

                If iTitleHeightWithoutScroll < ImageSize Then

                    iTitleHeightWithoutScroll = ImageSize

                End If

            End If

            m_TitleHeightWithScroll = iTitleHeightWithScroll
            m_TitleHeightWithoutScroll = iTitleHeightWithoutScroll

        End Sub

        ''' <summary>
        ''' Asks the bar for a repaint only. Layout is left as it is.
        ''' </summary>
        Private Sub NotifyForceRedraw()

            If m_Explorerbar Is Nothing Then Exit Sub

            m_Explorerbar.RequestRedraw()

        End Sub

        ''' <summary>
        ''' Asks the bar to rebuild the processed background image for this group. It does nothing
        ''' while detached.
        ''' </summary>
        Private Sub NotifyChanged()

            If Not m_Explorerbar Is Nothing Then

                m_Explorerbar.ProcessGroupBackgroundImage(Me)

            End If

        End Sub

        Friend Sub OnClick(ByVal oClickParams As GroupClickEventArgs)

            RaiseEvent Click(Me, oClickParams)

        End Sub

        ''' <summary>
        ''' Text, font and title-image changes alter the title height, so they require a full
        ''' relayout rather than a repaint.
        ''' </summary>
        Private Sub OnFontChanged()

            If m_Explorerbar Is Nothing Then Exit Sub

            m_Explorerbar.RecalculateLayout()

        End Sub

        ''' <summary>
        ''' Releases everything the group owns: items, background image, title image, processed
        ''' image and font. The parent reference is dropped without calling ClearGroupReferences.
        ''' Tag is only released, never disposed.
        ''' </summary>
        Private Sub PerformDispose()

            If Not m_Tag Is Nothing Then

                m_Tag = Nothing

            End If

            If Not m_Items Is Nothing Then

                m_Items.Dispose()
                m_Items = Nothing

            End If

            If Not m_BackgroundImage Is Nothing Then

                m_BackgroundImage.Dispose()
                m_BackgroundImage = Nothing

            End If

            If Not m_TitleImage Is Nothing Then

                m_TitleImage.Dispose()
                m_TitleImage = Nothing

            End If

            If Not m_ProcessedBackgroundImage Is Nothing Then

                m_ProcessedBackgroundImage.Dispose()
                m_ProcessedBackgroundImage = Nothing

            End If

            If Not m_Font Is Nothing Then

                m_Font.Dispose()
                m_Font = Nothing

            End If

            If Not m_Explorerbar Is Nothing Then

                m_Explorerbar = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Both flags are stored as given. Clearing both returns the heights, background and item
        ''' placement to the Expanded-based path.
        ''' </summary>
        Friend Sub SetAnimationState(ByVal bIsExpanding As Boolean, ByVal bIsCollapsing As Boolean)

            m_IsExpanding = bIsExpanding
            m_IsCollapsing = bIsCollapsing

        End Sub

        ''' <summary>
        ''' m_AnimationOffset is iOffset + 1, so iOffset 0 gives an offset of 1. iAlpha is divided
        ''' by 255 in Draw, so 255 means opaque.
        ''' </summary>
        Friend Sub SetPositionAndAlpha(ByVal iOffset As Integer, ByVal iAlpha As Integer)

            m_AnimationOffset = iOffset + 1
            m_Alpha = iAlpha

        End Sub

        ''' <summary>
        ''' Detaches from any previous bar through ClearGroupReferences, then points the items at
        ''' the new owner. The new bar recalculates its layout and processes the background image
        ''' when one exists. Passing Nothing detaches the group.
        ''' </summary>
        Friend Sub SetParentBar(ByVal oEb As ExplorerBar)

            If Not m_Explorerbar Is Nothing Then

                m_Explorerbar.ClearGroupReferences(Me)

            End If

            m_Explorerbar = oEb
            m_Items.SetOwner(m_Explorerbar)

            If Not m_Explorerbar Is Nothing Then

                m_Explorerbar.RecalculateLayout()

            End If

            If Not m_BackgroundImage Is Nothing Then

                NotifyChanged()

            End If

        End Sub

        ''' <summary>
        ''' Changes the state immediately, with no animation, and shows or hides the hosted controls
        ''' to match. Use this instead of the Expanded setter when the bar must not be asked to
        ''' toggle.
        ''' </summary>
        Friend Sub SetExpandedState(ByVal bValue As Boolean)

            m_Expanded = bValue
            SetItemsVisible(m_Expanded)

        End Sub

#End Region

#Region "Properties"

        <Category("ExplorerBar"), _
        DefaultValue(True), _
        Description("Gets/sets whether bar state changes should be animated for this group.  If the group contains items which hold controls then the value will always be False regardless of the setting.")> Property AnimateGroup() As Boolean
            Get
                ' Returns False whenever any item hosts a control, whatever was stored. The stored
                ' request is returned only when every item can be drawn into the animation bitmap.
                If CanAnimateGroup() Then
                    If Not m_AnimateGroup Then Return False
                Else
                    Return False
                End If
                Return True
            End Get
            Set(ByVal Value As Boolean)
                m_AnimateGroup = Value
            End Set
        End Property

        <Category("ExplorerBar"), _
        Description("Gets/sets the background colour of this bar."), _
        DefaultValue(GetType(Color), "Window")> Public Property BackColor() As Color
            Get
                Return m_BackColor
            End Get
            Set(ByVal Value As Color)
                ' Changing a body colour asks the bar to reprocess the background image when there
                ' is one, then redraws. BorderColor, GradientColor, GradientEnabled and
                ' GradientMode follow the same pattern.
                If Not m_BackColor.Equals(Value) Then
                    m_BackColor = Value
                    If Not m_BackgroundImage Is Nothing Then
                        NotifyChanged()
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(GetType(Image), Nothing), _
        Description("Gets/sets the image displayed in to the background of group.")> Public Property BackgroundImage() As Image
            Get
                Return m_BackgroundImage
            End Get
            Set(ByVal Value As Image)
                ' The group takes ownership of the assigned image. It is disposed when replaced by
                ' another assignment and when the group is disposed, so callers must not dispose
                ' it themselves. The stored image assigned again is kept.
                If Not m_BackgroundImage Is Nothing AndAlso Not m_BackgroundImage Is Value Then
                    m_BackgroundImage.Dispose()
                    m_BackgroundImage = Nothing
                End If
                m_BackgroundImage = Value
                NotifyChanged()
                NotifyForceRedraw()
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(True), _
        Description("Gets/sets if image background will be paint tiled.")> Public Property _
        BackgroundImageTile() As Boolean
            Get
                Return m_BackgroundImageTile
            End Get
            Set(ByVal Value As Boolean)
                ' Reprocesses unconditionally, unlike the colour setters, because this flag
                ' concerns the image itself.
                If m_BackgroundImageTile <> Value Then
                    m_BackgroundImageTile = Value
                    NotifyChanged()
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(False), _
        Description("Gets/sets if image background will be paint transparent.")> Public Property _
        BackgroundImageTransparent() As Boolean
            Get
                Return m_BackgroundImageTransparent
            End Get
            Set(ByVal Value As Boolean)
                If m_BackgroundImageTransparent <> Value Then
                    m_BackgroundImageTransparent = Value
                    NotifyChanged()
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(GetType(Color), "Highlight"), _
        Description("Gets/sets the color used to draw group border.")> Public Property _
        BorderColor() As Color
            Get
                Return m_BorderColor
            End Get
            Set(ByVal Value As Color)
                If Not m_BorderColor.Equals(Value) Then
                    m_BorderColor = Value
                    If Not m_BackgroundImage Is Nothing Then
                        NotifyChanged()
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Description("Gets the default group background color.")> _
        Public Shared ReadOnly Property DefaultBackColor() As Color
            Get
                Return SystemColors.Window
            End Get
        End Property

        <Description("Gets the default group border color.")> _
        Public Shared ReadOnly Property DefaultBorderColor() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property

        <Description("Gets the default gradient color.")> _
        Public Shared ReadOnly Property DefaultGradientColor() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property

        <Description("Gets the default title background color.")> _
        Public Shared ReadOnly Property DefaultTitleBackColor() As Color
            Get
                Return SystemColors.ActiveCaption
            End Get
        End Property

        <Description("Gets the default title foreground color.")> _
        Public Shared ReadOnly Property DefaultTitleForeColor() As Color
            Get
                Return SystemColors.ActiveCaptionText
            End Get
        End Property

        <Description("Gets the default title light foreground color.")> _
        Public Shared ReadOnly Property DefaultTitleForeColorLight() As Color
            Get
                Return SystemColors.ControlLight
            End Get
        End Property

        <Description("Gets the default title gradient background color.")> _
        Public Shared ReadOnly Property DefaultTitleGradientColor() As Color
            Get
                Return SystemColors.InactiveCaptionText
            End Get
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(True), _
        Description("Gets/Sets the state of this Group.")> Public Property Expanded() As Boolean
            Get
                Return m_Expanded
            End Get
            Set(ByVal Value As Boolean)
                If Not m_Expanded = Value Then
                    ' When detached, the value is stored directly and item visibility is left
                    ' alone. When attached, the change goes to the bar's AnimateGroupToggle and
                    ' m_Expanded is not touched here.
                    If m_Explorerbar Is Nothing Then
                        m_Expanded = Value
                    Else
                        m_Explorerbar.AnimateGroupToggle(Me)
                    End If
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(False), _
        Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Description("Gets/Sets whether this bar has the focus in the control")> _
        Public Property Focused() As Boolean
            Get
                Return m_Focused
            End Get
            Set(ByVal Value As Boolean)
                ' Gaining focus with a bar present goes through SetSelectedTarget instead of a
                ' direct redraw. Losing focus, or having no bar, just redraws. Focus gained other
                ' than by a mouse press scrolls the group into view.
                If Not m_Focused = Value Then
                    m_Focused = Value
                    If Not m_Explorerbar Is Nothing AndAlso Value Then
                        m_Explorerbar.SetSelectedTarget(Me)
                    Else
                        NotifyForceRedraw()
                    End If
                    If Value And (Not m_MouseDown) Then
                        EnsureVisible()
                    End If
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(GetType(Font), Nothing), _
        Description("Gets/Sets the used to draw the title of this Group.")> Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal Value As Font)
                ' The previous font is disposed only when a different object is assigned.
                If Not m_Font Is Nothing AndAlso Not m_Font Is Value Then

                    m_Font.Dispose()
                    m_Font = Nothing

                End If
                If Not Value Is Nothing AndAlso Not m_Font Is Value Then
                    ' A clone is stored and the previous font disposed; the stored font assigned
                    ' again is kept. Nothing falls back to a bold version of the bar's default
                    ' font at draw time.
                    m_Font = CType(Value.Clone, Font)
                End If
                ' A relayout runs on every assignment, including Nothing or the same font, because
                ' the title height depends on the font.
                OnFontChanged()
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(GetType(Color), "Highlight"), _
        Description("Gets/sets the colour to use at the begin of the title group.'''")> _
        Public Property GradientColor() As Color
            Get
                Return m_GradientColor
            End Get
            Set(ByVal Value As Color)
                If Not m_GradientColor.Equals(Value) Then
                    m_GradientColor = Value
                    If Not m_BackgroundImage Is Nothing Then
                        NotifyChanged()
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(False), _
        Description("Gets/Sets if gradient effect ot titlebar groudp is enabled.")> Public Property _
        GradientEnabled() As Boolean
            Get
                Return m_GradientEnabled
            End Get
            Set(ByVal Value As Boolean)
                If m_GradientEnabled <> Value Then
                    m_GradientEnabled = Value
                    If Not m_BackgroundImage Is Nothing Then
                        NotifyChanged()
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(GetType(Drawing2D.LinearGradientMode), "Horizontal"), _
        Description("Gets/sets the gradient mode used to draw group background.")> Public Property _
        GradientMode() As LinearGradientMode
            Get
                Return m_GradientMode
            End Get
            Set(ByVal Value As Drawing2D.LinearGradientMode)
                If m_GradientMode <> Value Then
                    m_GradientMode = Value
                    If Not m_BackgroundImage Is Nothing Then
                        NotifyChanged()
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        Description("Gets the collection of items associated with this group."), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property Items() As ExplorerBarItems
            Get
                Return m_Items
            End Get
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(""), _
        Description("Gets/sets the string key associated with this group.")> Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal Value As String)
                m_Key = Value
            End Set
        End Property

        Friend Property MouseDown() As Boolean
            Get
                Return m_MouseDown
            End Get
            Set(ByVal Value As Boolean)
                ' m_MouseDown is set before Focused, so focus taken by a press skips
                ' EnsureVisible. Releasing the button also clears focus, because Focused receives
                ' the same value.
                If Not m_MouseDown = Value Then
                    m_MouseDown = Value
                    Focused = Value
                    If Value Then
                        If Not m_Explorerbar Is Nothing Then
                            m_Explorerbar.SetPressedTarget(Me)
                        End If
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        Friend Property MouseOver() As Boolean
            Get
                Return m_MouseOver
            End Get
            Set(ByVal Value As Boolean)
                ' Entering reports the group to the bar as the hover target. Both entering and
                ' leaving redraw, because the text colour and the glyph's 3D frame depend on
                ' hover.
                If Not m_MouseOver = Value Then
                    m_MouseOver = Value
                    If Value Then
                        If Not m_Explorerbar Is Nothing Then
                            m_Explorerbar.SetHoveredTarget(Me)
                        End If
                    End If
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        Friend Property ProcessedBackgroundImage() As Image
            Get
                Return m_ProcessedBackgroundImage
            End Get
            Set(ByVal Value As Image)
                If Not m_ProcessedBackgroundImage Is Nothing Then
                    m_ProcessedBackgroundImage.Dispose()
                    m_ProcessedBackgroundImage = Nothing
                End If
                m_ProcessedBackgroundImage = Value
            End Set
        End Property

        <Category("ExplorerBar"), _
        Browsable(False), _
        DefaultValue(CType(Nothing, String)), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Description("Gets/sets a custom object to be associated with this Group.")> Public Property Tag() As Object
            Get
                Return m_Tag
            End Get
            Set(ByVal Value As Object)
                m_Tag = Value
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(""), _
        Description("Gets/Sets the text title for this group.")> Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal Value As String)
                ' Assigning Nothing stores "". The mnemonic is recomputed and the layout
                ' refreshed, since the text affects the title height.
                If Not m_Text.Equals(Value) Then
                    m_Text = If(Value, "")
                    InitMnemonicChar()
                    OnFontChanged()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
            DefaultValue(GetType(Color), "ActiveCaption"), _
            Description("Gets/Sets custom titlebar group background color.")> _
            Public Property TitleBackColor() As Color
            Get
                Return m_TitleBackColor
            End Get
            Set(ByVal value As Color)
                ' The title colour and gradient setters only redraw, because they change neither
                ' the layout nor the processed body image.
                If Not m_TitleBackColor.Equals(value) Then
                    m_TitleBackColor = value
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
            DefaultValue(GetType(Color), "ActiveCaptionText"), _
            Description("Gets/Sets custom titlebar group foreground color.")> _
            Public Property TitleForeColor() As Color
            Get
                Return m_TitleForeColor
            End Get
            Set(ByVal value As Color)
                If Not m_TitleForeColor.Equals(value) Then
                    m_TitleForeColor = value
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
            DefaultValue(GetType(Color), "ControlLight"), _
            Description("Gets/Sets custom titlebar group light foreground color (this color will be used when mouse is over the titlebar group).")> _
            Public Property TitleForeColorLight() As Color
            Get
                Return m_TitleForeColorLight
            End Get
            Set(ByVal value As Color)
                If Not m_TitleForeColorLight.Equals(value) Then
                    m_TitleForeColorLight = value
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
            DefaultValue(GetType(Color), "InactiveCaptionText"), _
            Description("Gets/Sets custom titlebar group start backrground gradient color (this color will be used only if TitleGradientEnabled is sets to True).")> _
            Public Property TitleGradientColor() As Color
            Get
                Return m_TitleGradientColor
            End Get
            Set(ByVal value As Color)
                If Not m_TitleGradientColor.Equals(value) Then
                    m_TitleGradientColor = value
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(True), _
        Description("Enable/Disable custom titlebar group grdient effects.")> _
            Public Property TitleGradientEnabled() As Boolean
            Get
                Return m_TitleGradientEnabled
            End Get
            Set(ByVal value As Boolean)

                If Not m_TitleGradientEnabled = value Then
                    m_TitleGradientEnabled = value
                    NotifyForceRedraw()
                End If

            End Set
        End Property

        <Category("ExplorerBar"), _
            DefaultValue(GetType(LinearGradientMode), "Horizontal"), _
            Description("Gets/sets the gradient mode used to draw group titlebar background.")> _
            Public Property TitleGradientMode() As LinearGradientMode
            Get
                Return m_TitleGradientMode
            End Get
            Set(ByVal value As LinearGradientMode)
                If Not m_TitleGradientMode = value Then
                    m_TitleGradientMode = value
                    NotifyForceRedraw()
                End If
            End Set
        End Property

        <Category("ExplorerBar"), _
            DefaultValue(GetType(Image), Nothing), _
            Description("Gets/sets the 0-based index of an icon in an ImageList to show in the title for this bar.")> _
            Public Property TitleImage() As Image
            Get
                Return m_TitleImage
            End Get
            Set(ByVal value As Image)

                ' A clone is always stored, so the caller keeps its image. Adding or removing an
                ' image triggers a relayout, because CalcHeights narrows the text width when an
                ' image exists. Swapping one image for another only redraws. Assigning the stored
                ' image again does nothing.
                If (m_TitleImage Is Nothing AndAlso Not value Is Nothing) OrElse _
                    (Not m_TitleImage Is Nothing AndAlso value Is Nothing) Then

                    If Not m_TitleImage Is Nothing Then

                        m_TitleImage.Dispose()
                        m_TitleImage = Nothing

                    End If

                    If Not value Is Nothing Then

                        m_TitleImage = CType(value.Clone, Image)

                    End If

                    OnFontChanged()

                ElseIf Not m_TitleImage Is value Then

                    If Not m_TitleImage Is Nothing Then

                        m_TitleImage.Dispose()
                        m_TitleImage = Nothing

                    End If

                    If Not value Is Nothing Then

                        m_TitleImage = CType(value.Clone, Image)

                    End If

                    NotifyForceRedraw()

                End If

            End Set
        End Property

        <Category("ExplorerBar"), _
        DefaultValue(""), _
        Description("Gets/Sets the tooltip text that should be shown for this group.")> Public Property ToolTipText() As String
            Get
                Return m_ToolTipText
            End Get
            Set(ByVal Value As String)
                ' Stored with no redraw or relayout.
                m_ToolTipText = Value
            End Set
        End Property

#End Region

#Region "Private handlers"

        ''' <summary>
        ''' Disposing the component raises Disposed, which routes here to release the owned
        ''' resources.
        ''' </summary>
        Private Sub OnDisposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed

            PerformDispose()

        End Sub

#End Region

    End Class

End Namespace
