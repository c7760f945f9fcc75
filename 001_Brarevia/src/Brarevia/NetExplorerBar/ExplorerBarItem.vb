' Models one entry of an ExplorerBar, such as a label, link, checkbox, radio button, separator or
' hosted control, and holds its own text, image, font, colours and check state. The owning bar
' attaches it through SetOwner and then drives it in two passes. MeasureItem stores heights and
' widths for the layouts with and without a vertical scroll bar. DrawItem records the item's top
' and then paints it, or positions the hosted control, from those stored sizes. ContainsPoint
' hit-tests against the same top and heights. Property setters report back to the owner:
' RequestLayout when the size can change, NotifyOwnerChanged when only a repaint is needed, and
' both do nothing while the item is detached.
Imports System.ComponentModel
Imports System.Drawing.Text

Namespace Brarevia.NetExplorerBar
    ''' <summary>
    ''' Represents an item in an ExplorerBar
    ''' </summary>
    <ToolboxItem(False), DesignTimeVisible(False), Serializable()> _
    Public Class ExplorerBarItem
        Inherits System.ComponentModel.Component
        Implements ICloneable

        ''' <summary>
        ''' Friend, so code outside this class can read it; NonSerialized, so a deserialized item
        ''' starts with it False. Clone builds its copy through the parameterless constructor, so
        ''' every clone has it set.
        ''' </summary>
        <NonSerialized()> Friend m_NeedsDefaultText As Boolean
        '
        ' Member Variables
        '
        <NonSerialized()> Private WithEvents m_Control As Control
        '
        ' Other Variables
        '
        <NonSerialized()> Private m_ExplorerBar As ExplorerBar '// Pointers to owner objects (NULL when not attached to a collection)
        <NonSerialized()> Private m_MouseOver As Boolean '// Mouse currently over this item
        ''' <summary>
        ''' MeasureItem writes both heights and both widths. OnPaint and ContainsPoint pick from
        ''' each pair by whether the vertical scroll bar is showing.
        ''' </summary>
        <NonSerialized()> Private m_nHeightWithScroll As Integer '// Item's height while the scroll bar is shown
        <NonSerialized()> Private m_nHeightWithoutScroll As Integer '// Item's height
        ''' <summary>
        ''' Written only by ParseText, which stores the lowercased character; when a Char holds
        ''' Nothing it is the null character.
        ''' </summary>
        <NonSerialized()> Private m_Mnemonic As Char '// Mnemonic for this item (NULL if n/a)
        ''' <summary>
        ''' Set by the ItemType setter: True only for CheckBox and LinkLabel. CanFocus falls back to
        ''' it for every type other than CheckBox, RadioButton and Control.
        ''' </summary>
        <NonSerialized()> Private m_HasLink As Boolean '// Item contains a link
        Private m_Enabled As Boolean '// This item is enabled/disabled
        <NonSerialized()> Private m_Focused As Boolean '// This item has the focus

        <NonSerialized()> Private m_Tag As Object
        ''' <summary>
        ''' Set from DrawParams.Top on each DrawItem call, so it reflects the last paint rather than
        ''' the last measure.
        ''' </summary>
        <NonSerialized()> Private m_nTop As Integer '// Item's top offset
        <NonSerialized()> Private m_MouseDown As Boolean '// Mouse currently down on this item
        <NonSerialized()> Private m_nWidthWithScroll As Integer '// Item's width while the scroll bar is shown
        <NonSerialized()> Private m_nWidthWithoutScroll As Integer '// Item's width

        ''' <summary>
        ''' Serialized appearance state. m_Font and m_Image hold clones made by their setters, which
        ''' is why ReleaseAllData and the setters may dispose them.
        ''' </summary>
        Private m_Bold As Boolean
        Private m_Checked As Boolean
        Private m_Font As Font
        Private m_ForeColor As Color
        Private m_HighlightColor As Color
        Private m_Image As Image
        ''' <summary>
        ''' There is no public setter, so this stays 16 by 16 unless Clone copies another item's
        ''' value. DrawImage scales the image to it, and measuring uses it as the icon size.
        ''' </summary>
        Private m_ImageSize As Size
        Private m_ItemType As ExplorerBarItemTypeEnum
        Private m_Key As String
        Private m_Text As String
        Private m_ToolTipText As String

        ''' <summary>
        ''' Only a blank item is marked as needing default text, so only it gets the numbered default
        ''' text when it is inserted into a collection.
        ''' </summary>
        Public Sub New()
            Me.New(ExplorerBarItemTypeEnum.Label, "", "", Nothing)
            m_NeedsDefaultText = True
        End Sub
        Public Sub New(ByVal sText As String)
            Me.New(ExplorerBarItemTypeEnum.Label, sText, "", Nothing)
        End Sub
        Public Sub New(ByVal sText As String, ByVal sKey As String)
            Me.New(ExplorerBarItemTypeEnum.Label, sText, sKey, Nothing)
        End Sub
        Public Sub New(ByVal sText As String, ByVal sKey As String, ByVal oImage As Image)
            Me.New(ExplorerBarItemTypeEnum.Label, sText, sKey, oImage)
        End Sub
        Public Sub New(ByVal eItemType As ExplorerBarItemTypeEnum)
            Me.New(eItemType, "", "", Nothing)
        End Sub
        Public Sub New(ByVal eItemType As ExplorerBarItemTypeEnum, ByVal sText As String)
            Me.New(eItemType, sText, "", Nothing)
        End Sub
        Public Sub New(ByVal eItemType As ExplorerBarItemTypeEnum, ByVal sText As String, ByVal sKey As String)
            Me.New(eItemType, sText, sKey, Nothing)
        End Sub
        Public Sub New(ByVal eItemType As ExplorerBarItemTypeEnum, ByVal sText As String, ByVal sKey As String, ByVal oImage As Image)
            ' The fields start at the values that the properties' DefaultValue attributes state.
            m_Text = ""
            m_Key = ""
            m_ToolTipText = ""
            m_ImageSize = New Size(16, 16)
            m_ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            m_HighlightColor = Color.FromKnownColor(KnownColor.Window)
            m_Enabled = True
            ' Pre-setting Label means the ItemType call below changes nothing for Label items, so
            ' m_HasLink keeps its default False. Any other type runs the setter's type rules,
            ' which also reset m_Enabled.
            m_ItemType = ExplorerBarItemTypeEnum.Label
            Me.ItemType = eItemType
            ' Text is assigned after ItemType, so a separator type blanks the text. It relies on
            ' m_Text already holding an empty string, because the setter calls m_Text.Equals. A
            ' text of "-" switches a Label to Separator here: New(Label, "-") yields a blank
            ' separator.
            Me.Text = sText
            Me.Key = sKey
            ' Image comes last, so a Separator type refuses the image. The setter stores a clone,
            ' so the caller keeps ownership of oImage. With no owner yet, the RequestLayout calls
            ' inside these setters do nothing.
            Me.Image = oImage
        End Sub

        ''' <summary>
        ''' A change to the hosted control's size or font can change this item's measured size, so
        ''' the owner is asked to lay out again. Nothing happens while the item is detached.
        ''' </summary>
        Private Sub OnControlResized(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Control.Resize
            If Not m_ExplorerBar Is Nothing Then
                m_ExplorerBar.RecalculateLayout()
            End If
        End Sub
        Private Sub OnControlFontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Control.FontChanged
            If Not m_ExplorerBar Is Nothing Then
                m_ExplorerBar.RecalculateLayout()
            End If
        End Sub
        ''' <summary>
        ''' Raised by RaiseClick after the checked state has been updated.
        ''' </summary>
        Public Event Click As ClickEventHandler

        ''' <summary>
        ''' CheckBox and RadioButton items can take focus while enabled. A Control item can take
        ''' focus only when its hosted control exists and is visible, which OnControlPaint makes
        ''' true once painted. Every other type uses m_HasLink, so a LinkLabel can take focus even
        ''' when disabled, and Label and Separator items cannot take focus.
        ''' </summary>
        Public Function CanFocus() As Boolean
            '//Can the current item have a focus?
            Select Case m_ItemType
                Case ExplorerBarItemTypeEnum.CheckBox, ExplorerBarItemTypeEnum.RadioButton
                    Return m_Enabled
            End Select
            Select Case m_ItemType
                Case ExplorerBarItemTypeEnum.Control
                    Dim bRet As Boolean = False
                    If (Not m_Control Is Nothing) AndAlso m_Control.Visible Then
                        bRet = True
                    End If
                    Return bRet
                Case Else
                    Return m_HasLink
            End Select

        End Function
        ''' <summary>
        ''' Decides whether OnPaint draws the hover highlight: only enabled LinkLabel, CheckBox and
        ''' RadioButton items qualify.
        ''' </summary>
        Friend Function IsToggleOrLinkItem() As Boolean

            '//Can be item hit.

            Select Case (m_ItemType)

                Case ExplorerBarItemTypeEnum.LinkLabel, ExplorerBarItemTypeEnum.CheckBox, ExplorerBarItemTypeEnum.RadioButton

                    Return m_Enabled
            End Select

            Return False

        End Function
        ''' <summary>
        ''' ItemType is copied first so that separator rules apply to the text and image copied
        ''' after it. Enabled is copied after ItemType, because the ItemType setter resets m_Enabled
        ''' to True. SetOwner runs last, so setting Checked on a copied radio button, while the copy
        ''' is still detached, leaves its group untouched.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim ret As New ExplorerBarItem()
            ret.ItemType = Me.m_ItemType

            ' The clone refers to the same hosted control object. Font and image are cloned by
            ' their setters so that each item owns and disposes its own copy.
            ret.Control = Me.m_Control
            ' Tag is shared by reference, not copied.
            ret.Tag = Me.m_Tag
            ret.ToolTipText = Me.m_ToolTipText
            ret.Bold = Me.m_Bold
            If (Not m_Font Is Nothing) Then
                ret.Font = m_Font
            End If
            ret.Key = Me.m_Key
            If (Not Me.m_Image Is Nothing) Then
                ret.Image = Me.m_Image
            End If
            ' ImageSize has no setter, so the field is written directly.
            ret.m_ImageSize = New Size(Me.m_ImageSize.Width, Me.m_ImageSize.Height)
            ret.Text = Me.m_Text

            ret.ForeColor = Me.m_ForeColor
            ret.HighlightColor = Me.m_HighlightColor
            ret.Checked = Me.m_Checked
            ret.Enabled = Me.m_Enabled
            ret.SetOwner(m_ExplorerBar)

            Return ret
        End Function

        ''' <summary>
        ''' ParseText stores the lowercased character, so the caller's CharCode must be lowercase to
        ''' match, for example 'o' for "&amp;Open".
        ''' </summary>
        Public Function ContainsMnemonic(ByVal CharCode As Char) As Boolean
            ' Returns TRUE if the item has an accelerator for the specified charcode
            ' PARAMETERS: 
            '		CharCode   - [in] character code to look for
            ' RETURN VALUE:
            '		Returns TRUE if the item supports the sepcified charcode

            ' Only normal items posses a mnemonic
            '
            If (m_ItemType = ExplorerBarItemTypeEnum.Control) Then
                Return False
            End If
            ' Compare charcodes
            '
            Return CharCode = m_Mnemonic
        End Function
        ''' <summary>
        ''' Returns the width the glyph takes so that OnPaint can shift the text past it, or 0 when
        ''' the content area is narrower than ImageSize. The glyph is centred vertically: a content
        ''' height of 24 and an image height of 16 give y = Top + 4. An unchecked, disabled box is
        ''' drawn with state Normal Or Inactive.
        ''' </summary>
        Private Function DrawCheckboxOrRadio(ByVal dp As DrawParams, ByVal rectContent As Rectangle) As Integer
            '//Draws a checkbox.
            Dim state As ButtonState = If(m_Checked, ButtonState.Checked, ButtonState.Normal)
            If (Not Enabled) Then
                state = state Or ButtonState.Inactive
            End If

            Dim rectImage As New Rectangle()
            Dim y As Integer = rectContent.Top + (rectContent.Height - m_ImageSize.Height) \ 2

            ' In right-to-left layout the glyph is right-aligned in the content area.
            If (dp.RightToLeft) Then
                rectImage = New Rectangle(rectContent.Right - m_ImageSize.Width, y, m_ImageSize.Width, m_ImageSize.Height)

            Else

                rectImage = New Rectangle(rectContent.Left, y, m_ImageSize.Width, m_ImageSize.Height)
            End If
            ' Make sure the icon can fit in the content area. If not, return.
            If (rectContent.Width < rectImage.Width) Then
                Return 0
            End If

            If (m_ItemType = ExplorerBarItemTypeEnum.CheckBox) Then
                ControlPaint.DrawCheckBox(dp.Graphics, rectImage, state)
            ElseIf (m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
                ControlPaint.DrawRadioButton(dp.Graphics, rectImage, state)
            End If

            Return rectImage.Width

        End Function
        ''' <summary>
        ''' Draws m_Image scaled to ImageSize, with the same vertical centring and RTL placement as
        ''' DrawCheckboxOrRadio. A return of 0 means there is no image or no room, and then the text
        ''' is not offset.
        ''' </summary>
        Private Function DrawImage(ByVal dp As DrawParams, ByVal rectContent As Rectangle) As Integer
            '//Draws the image on the left side of the item, returning the width.

            If (Me.m_Image Is Nothing) Then
                Return 0
            End If
            ' Center the icon vertically
            '
            Dim ImageY As Integer = rectContent.Top() + (rectContent.Height() - m_ImageSize.Height) \ 2
            Dim rectImage As New Rectangle()
            If (dp.RightToLeft) Then
                ' Place the icon on the right if RTL
                '
                rectImage = New Rectangle(rectContent.Right() - m_ImageSize.Width, ImageY, m_ImageSize.Width, m_ImageSize.Height)

            Else

                rectImage = New Rectangle(rectContent.Left(), ImageY, m_ImageSize.Width, m_ImageSize.Height)
            End If
            ' Make sure the icon can fit in the content area. If not, return.
            If (rectContent.Width() < rectImage.Width()) Then
                Return 0
            End If

            dp.Graphics.DrawImage(m_Image, rectImage)

            Return rectImage.Width

        End Function
        Public Function ExplorerBar() As ExplorerBar

            Return m_ExplorerBar

        End Function
        ''' <summary>
        ''' Used in both measuring and painting: as padding added to the text height, as the gap
        ''' after the icon and as the text inset. Changing it shifts measured and painted sizes
        ''' together. A separator's height is this value plus one, which is 3 pixels.
        ''' </summary>
        Private Function GetContentSpacing() As Integer

            '//Returns the space between an item's icon and text.
            If (m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
                Return 2
            Else
                Return 4
            End If

        End Function
        ''' <summary>
        ''' Measures with word wrap off, so only explicit line breaks in text add lines to the
        ''' height.
        ''' </summary>
        Private Function GetLabelHeight(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal width As Integer) As Single
            '//Fast calculation of text label height.
            Dim sz As SizeF
            Using sf As StringFormat = GetStringFormat(False, False)
                sz = g.MeasureString(text, font, width, sf)
            End Using

            Return sz.Height

        End Function
        ''' <summary>
        ''' Example: an item in a group, with ItemsHorizontalMargin 8 and GroupsHorizontalMargin 6,
        ''' gets 14. Callers subtract it from both sides of the width. A detached item has no
        ''' margin.
        ''' </summary>
        Private Function GetMargin() As Integer
            '//Returns the margin. If the item is in a Group, the groups'
            '//margins are added to the items' margin.

            If (m_ExplorerBar Is Nothing) Then
                Return 0
            End If

            Dim nMargin As Integer = m_ExplorerBar.ItemsHorizontalMargin

            Dim grp As ExplorerBarGroup = Me.Group()
            If (Not grp Is Nothing) Then
                nMargin += m_ExplorerBar.GroupsHorizontalMargin
            End If

            Return nMargin

        End Function
        ''' <summary>
        ''' The caller owns the returned StringFormat and must dispose it, as each caller here does
        ''' with Using. HotkeyPrefix.Show underlines the character after &amp; that ParseText takes
        ''' as the mnemonic. LineLimit shows only whole lines, and EllipsisCharacter trims overflow
        ''' with an ellipsis.
        ''' </summary>
        Private Function GetStringFormat(ByVal bWordWrap As Boolean, ByVal bRightToLeft As Boolean) As StringFormat
            '// Return the text format for painting the label.
            Dim ret As New StringFormat(StringFormat.GenericTypographic)
            ret.Alignment = StringAlignment.Near
            ret.LineAlignment = StringAlignment.Center
            ret.HotkeyPrefix = HotkeyPrefix.Show
            ret.Trimming = StringTrimming.EllipsisCharacter
            ret.FormatFlags = (StringFormatFlags.FitBlackBox Or StringFormatFlags.LineLimit Or StringFormatFlags.NoClip)
            If (Not bWordWrap) Then
                ret.FormatFlags = ret.FormatFlags Or StringFormatFlags.NoWrap
            End If
            If (bRightToLeft) Then
                ret.FormatFlags = ret.FormatFlags Or StringFormatFlags.DirectionRightToLeft
            End If
            Return ret
        End Function
        ''' <summary>
        ''' Found by asking the owner. Returns Nothing while detached; otherwise it returns whatever
        ''' the owner's GroupFromItem gives.
        ''' </summary>
        Public Function Group() As ExplorerBarGroup
            If (Not m_ExplorerBar Is Nothing) Then

                Return m_ExplorerBar.GroupFromItem(Me)
            End If

            Return Nothing

        End Function
        ''' <summary>
        ''' Hit-tests against the geometry from the last MeasureItem and DrawItem, using the height
        ''' that matches the scroll bar's current visibility. Bounds are inclusive: with top 40 and
        ''' height 20, Y from 40 to 60 hits. For X, with client width 200, margin 10 and a visible
        ''' 17-pixel scroll bar, X from 10 to 173 hits.
        ''' </summary>
        Friend Function ContainsPoint(ByVal pt As System.Drawing.Point) As Boolean

            '//Returns whether the item wast hit

            If (m_ExplorerBar Is Nothing) Then
                Return False
            End If

            Dim bRet As Boolean = False
            Dim nItemHeight As Integer = 0
            Dim nMargin As Integer = Me.GetMargin()
            '//Figure out the type of the scroll bar
            Dim ClientWidth As Integer = m_ExplorerBar.ClientRectangle.Width - nMargin
            If (m_ExplorerBar.VScrollBar.Visible) Then
                nItemHeight = m_nHeightWithScroll
                ClientWidth -= m_ExplorerBar.VScrollBar.Width
            Else
                nItemHeight = m_nHeightWithoutScroll
            End If

            If (pt.Y >= m_nTop) Then
                If (pt.Y <= (m_nTop + nItemHeight)) Then
                    If (pt.X >= nMargin) Then
                        If (pt.X <= ClientWidth) Then
                            bRet = True
                        End If
                    End If
                End If
            End If

            Return bRet

        End Function
        ''' <summary>
        ''' Checkbox and radio glyphs take the full ImageSize; mp is not used.
        ''' </summary>
        Private Function MeasureAutoIconSize(ByVal mp As MeasureItemParams) As System.Drawing.Size

            '//Measures the requested size for the item. This is for items
            '//that display a checkbox or a radio button.

            Return New Size(m_ImageSize.Width, m_ImageSize.Height)

        End Function
        ''' <summary>
        ''' An item with no image reserves no icon space, so its text starts at the left edge of the
        ''' content area.
        ''' </summary>
        Private Function MeasureAutoSystemSize(ByVal mp As MeasureItemParams) As System.Drawing.Size
            '//Measures the requested size for the item. This is for items
            '//that display an image.

            If (Not m_Image Is Nothing) Then
                Return New Size(m_ImageSize.Width, m_ImageSize.Height)
            Else
                Return New Size(0, 0)
            End If

        End Function
        ''' <summary>
        ''' A detached item wraps; otherwise the owner's Multiline setting decides.
        ''' </summary>
        Private Function IsWordWrapEnabled() As Boolean

            '//Returns whether WordWrap is enabled.
            If Not m_ExplorerBar Is Nothing Then
                Return m_ExplorerBar.Multiline
            End If
            Return True

        End Function
        ''' <summary>
        ''' Written by DrawItem and read by OnControlPaint.
        ''' </summary>
        Friend Property Top() As Integer
            Get
                Return m_nTop
            End Get
            Set(ByVal Value As Integer)
                m_nTop = Value
            End Set
        End Property
        ''' <summary>
        ''' Only the first &amp; counts. "&amp;Open" gives 'o'. "Save &amp;" has &amp; as its last
        ''' character, so it gets no mnemonic. "&amp;&amp;x" gives '&amp;'. ToLower uses the current
        ''' culture.
        ''' </summary>
        Private Sub ParseText()

            '//Parses the item's text and extracts the character after & to use as a
            '//mnemonic, saved in m_Mnemonic.

            ' Lookup the index of the '&' prefix
            '
            Dim AmperPos As Integer = m_Text.IndexOf("&")

            ' Then lookup the accelerator character
            '
            If ((AmperPos > -1) AndAlso (AmperPos < m_Text.Length - 1)) Then

                m_Mnemonic = m_Text.Substring(AmperPos + 1, 1).ToLower().ToCharArray()(0)
            Else

                m_Mnemonic = Nothing
            End If

        End Sub
        Friend Sub DrawItem(ByVal dp As DrawParams)
            ' Stores the painted position so that ContainsPoint and the control placement use the last
            ' drawn top.
            Me.m_nTop = dp.Top
            ' Control items are positioned rather than drawn; all other types paint through
            ' OnPaint.
            If (Me.m_ItemType = ExplorerBarItemTypeEnum.Control) Then
                OnControlPaint(dp)
            Else
                OnPaint(dp)
            End If
        End Sub
        ''' <summary>
        ''' Places the hosted control at the painted top and at the margin, with the margin taken
        ''' off both sides: a width of 200 and a margin of 10 give 180. Setting Visible makes
        ''' CanFocus report True for this item. A width change raises the control's Resize event,
        ''' which OnControlResized turns into a layout request to the owner.
        ''' </summary>
        Private Sub OnControlPaint(ByVal dp As DrawParams)
            If (m_Control Is Nothing) Then
                Return
            End If
            Dim margin As Integer = Me.GetMargin()
            m_Control.Top = Me.Top
            m_Control.Left = Me.GetMargin()
            If (dp.ScrollShowing) Then
                m_Control.Width = dp.WidthWithScroll - margin * 2
            Else

                m_Control.Width = dp.WidthWithoutScroll - margin * 2
            End If
            m_Control.Visible = True
        End Sub

        ''' <summary>
        ''' Paints the hover highlight, then the glyph or image, then the separator line or text,
        ''' narrowing the rectangle after each stage. The rectangle height comes from the measured
        ''' value that matches the scroll bar state, so MeasureItem must run before painting.
        ''' </summary>
        Private Sub OnPaint(ByVal dp As DrawParams)

            '//Draws the item.
            If (m_ExplorerBar Is Nothing) Then
                Return
            End If

            Dim grp As ExplorerBarGroup = Me.Group()
            Dim margin As Integer = Me.GetMargin()

            Dim rect As Rectangle
            If (dp.ScrollShowing) Then
                rect = New Rectangle(margin, dp.Top, dp.WidthWithScroll - margin * 2, HeightWithScroll)

            Else

                rect = New Rectangle(margin, dp.Top, dp.WidthWithoutScroll - margin * 2, HeightWithoutScroll)
            End If

            '  //Draw hotlight
            If (MouseOver AndAlso IsToggleOrLinkItem()) Then

                ' The highlight reaches one pixel above and one below the item.
                Dim rectHot As New Rectangle(rect.Left, rect.Top - 1, rect.Width, rect.Height + 2)

                ' When the item margin is wider than the content spacing, the highlight grows into
                ' the margin by the difference on each side. A margin of 8 and a spacing of 4 move
                ' X left by 4 and add 8 to the width.
                If (GetContentSpacing() < m_ExplorerBar.ItemsHorizontalMargin) Then

                    rectHot.X -= (m_ExplorerBar.ItemsHorizontalMargin - GetContentSpacing())
                    rectHot.Width += ((m_ExplorerBar.ItemsHorizontalMargin - GetContentSpacing()) * 2)
                End If

                ' The fill colour is a blend of the border colour and HighlightColor, computed in
                ' GetHotLightTopColor.
                Using hotBrush As New SolidBrush(GetHotLightTopColor(grp))

                    dp.Graphics.FillRectangle(hotBrush, rectHot.Left, rectHot.Top, rectHot.Width, rectHot.Height)

                End Using

                Dim borderPen As New Pen(GetHotLightBorderColor(grp))
                Try

                    ' DrawRectangle covers width+1 by height+1 pixels, hence the -1 that keeps the
                    ' border inside rectHot.
                    dp.Graphics.DrawRectangle(borderPen, rectHot.Left, rectHot.Top, rectHot.Width - 1, rectHot.Height - 1)
                Finally


                    If (Not borderPen Is Nothing) Then
                        borderPen.Dispose()
                    End If
                End Try

            End If  '(MouseOver AndAlso IsToggleOrLinkItem())

            '//Draws the checkbox/radio button
            Dim nIconWidth As Integer = 0
            ' Checkbox and radio items draw a glyph instead of the image. Either way, the returned
            ' width offsets the text.
            If (m_ItemType = ExplorerBarItemTypeEnum.CheckBox OrElse m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then

                nIconWidth = DrawCheckboxOrRadio(dp, rect)
            Else

                nIconWidth = DrawImage(dp, rect)
            End If

            '//Adjust the rect for text rendering
            If (Not dp.RightToLeft) Then

                ' Operator precedence makes this nIconWidth + (spacing \ 2). With a 16 px icon and
                ' spacing 4, the text starts 18 px in. In right-to-left layout the icon sits on
                ' the right, so X is not moved, but the width still shrinks.
                rect.X += (nIconWidth + Me.GetContentSpacing() \ 2)
            End If

            rect.Width -= (nIconWidth + Me.GetContentSpacing() \ 2)

            '//Draw separator or text.
            If (m_ItemType = ExplorerBarItemTypeEnum.Separator) Then

                ' Draw the separator
                '
                Dim sepPen As New Pen(GetHotLightBorderColor(grp))
                Try

                    ' Centres a one-pixel line: a measured separator height of 3 gives SepY = Top
                    ' + 1. The line starts after the 1-pixel text offset, because a separator
                    ' holds no image.
                    Dim SepY As Integer = rect.Top + (rect.Height - 1) \ 2
                    dp.Graphics.DrawLine(sepPen, rect.X, SepY, rect.Right, SepY)
                Finally

                    If (Not sepPen Is Nothing) Then

                        sepPen.Dispose()
                    End If
                End Try
            ElseIf ((m_Text Is Nothing) OrElse (m_Text.Length() <= 0)) Then

                ' Draw nothing since the item's text is not defined
                '
            Else

                ' Actually draw the text label
                '
                Dim bFontCreated As Boolean
                ' The item's own font is its clone and is not disposed here; only a bold font
                ' created below is.
                Dim fnt As Font = Me.Font
                bFontCreated = False
                If (fnt Is Nothing) Then

                    fnt = dp.DefaultFont
                End If
                ' Bold is added to the style only if it is missing. A new font is created only
                ' when that changes the style, and bFontCreated marks it for disposal at the end.
                Dim fSty As FontStyle = fnt.Style

                If (m_Bold) Then

                    fSty = fSty Or FontStyle.Bold
                End If
                If (fSty <> fnt.Style) Then

                    fnt = New Font(fnt.FontFamily.Name, fnt.Size, fSty)
                    bFontCreated = True
                End If

                Using sf As StringFormat = GetStringFormat(Me.IsWordWrapEnabled(), dp.RightToLeft)
                    Using br As Brush = New SolidBrush(Me.ForeColor)

                        '//adjust the rect for the text rendering
                        rect = New Rectangle(rect.Left, rect.Top, rect.Width - Me.GetContentSpacing() * 2, rect.Height)

                        ' The rectangle has just been narrowed by twice the content spacing, 8
                        ' pixels, so the text keeps that space free on the right. Both measuring
                        ' and drawing use this narrower width.
                        Dim TextSize As SizeF = dp.Graphics.MeasureString(m_Text, fnt, rect.Width, sf)
                        Dim dwHeight As Single = Me.GetLabelHeight(dp.Graphics, m_Text, fnt, rect.Width)
                        ' Nothing is drawn when the icon and spacing have used up the whole width
                        ' or the height is zero.
                        If (rect.Width > 0) AndAlso (rect.Height > 0) Then
                            dp.Graphics.DrawString(m_Text, fnt, br, rect, sf)

                            ' The focus rectangle is drawn only while the owner's
                            ' IsKeyboardFocusActive returns True. It sits at the text's start and
                            ' is sized to the measured text.
                            If (m_Focused AndAlso m_ExplorerBar.IsKeyboardFocusActive()) Then

                                Dim rectFocused As New Rectangle(rect.Location, TextSize.ToSize())
                                ControlPaint.DrawFocusRectangle(dp.Graphics, rectFocused)

                            End If
                        End If    '((rect.Width > 0) AndAlso (rect.Height > 0))

                    End Using

                End Using  'stringFormat

                If (bFontCreated) Then

                    fnt.Dispose()
                End If

                fnt = Nothing
            End If ' (m_ItemType = ExplorerBarItemTypeEnum.Separator) 

        End Sub
        ''' <summary>
        ''' Called by the Focused setter each time focus is set to True.
        ''' </summary>
        Public Sub EnsureVisible()

            ' Scroll the sucker so this item is visible.


            If Not m_ExplorerBar Is Nothing Then
                m_ExplorerBar.ScrollItemIntoView(Me)
            End If

        End Sub
        ''' <summary>
        ''' Sizing for Control items. Without a hosted control, the item takes ImageSize, 16 by 16
        ''' by default. With one, the height is the control height plus the content spacing in both
        ''' layouts (21 + 4 = 25), and the width is the available width less the margin on both
        ''' sides.
        ''' </summary>
        Private Sub MeasureDefaultSize(ByVal mp As MeasureItemParams)

            Dim dwHeightWithoutScroll As Integer = m_ImageSize.Height
            Dim dwHeightWithScroll As Integer = m_ImageSize.Height
            Dim dwWidthWithScroll As Integer = m_ImageSize.Width
            Dim dwWidthWithoutScroll As Integer = m_ImageSize.Width
            Dim margin As Integer = Me.GetMargin()
            If (Not m_Control Is Nothing) Then
                dwHeightWithoutScroll = m_Control.Height + GetContentSpacing()
                dwHeightWithScroll = m_Control.Height + GetContentSpacing()
                dwWidthWithoutScroll = mp.WidthWithoutScroll - margin * 2
                dwWidthWithScroll = mp.WidthWithScroll - margin * 2
            End If
            m_nHeightWithScroll = dwHeightWithScroll
            m_nHeightWithoutScroll = dwHeightWithoutScroll
            m_nWidthWithScroll = dwWidthWithScroll
            m_nWidthWithoutScroll = dwWidthWithoutScroll

        End Sub
        ''' <summary>
        ''' Stores the result in the four size fields rather than returning it. OnPaint and
        ''' ContainsPoint read those fields, as do the Friend Height and Width properties.
        ''' </summary>
        Friend Sub MeasureItem(ByVal mp As MeasureItemParams)

            '//Measure the size of the item, using the style.
            If (m_ItemType = ExplorerBarItemTypeEnum.Control) Then

                MeasureDefaultSize(mp)
            Else
                MeasureImpl(mp)
            End If

        End Sub
        ''' <summary>
        ''' Sizes non-Control items. The icon size sets the minimum height. The text is measured
        ''' twice: at dwMaxWidth for the layout without a scroll bar, and narrower by the scroll bar
        ''' width for the layout with one. Each height becomes the larger of the icon height and the
        ''' text height plus spacing.
        ''' </summary>
        Private Sub MeasureImpl(ByVal mp As MeasureItemParams)
            Dim dwHeightWithoutScroll As Integer = 0
            Dim dwHeightWithScroll As Integer = 0
            Dim iconSize As Size
            Dim dwWidthWithScroll As Integer = 0
            Dim dwWidthWithoutScroll As Integer = 0

            ' Example: WidthWithoutScroll 200, margin 10 and a 16-pixel icon with spacing 4 leave
            ' 180 - (16 + 8) = 156 pixels for text after the next subtraction.
            Dim dwMaxWidth As Integer = mp.WidthWithoutScroll - (Me.GetMargin() * 2)

            '//First, handle custom icons.
            If (m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
                iconSize = New Size(0, 0)

            ElseIf (m_ItemType = ExplorerBarItemTypeEnum.CheckBox OrElse m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
                iconSize = MeasureAutoIconSize(mp)

            Else
                iconSize = MeasureAutoSystemSize(mp)
            End If

            dwHeightWithScroll = iconSize.Height
            dwHeightWithoutScroll = iconSize.Height
            dwWidthWithScroll = iconSize.Width + Me.GetContentSpacing()
            dwWidthWithoutScroll = iconSize.Width + Me.GetContentSpacing()

            '//And dont forget the size checkbox
            dwMaxWidth -= (iconSize.Width + Me.GetContentSpacing() * 2)

            ' If no more than the icon width plus spacing remains (20 in the example), the text is
            ' not measured and the item keeps the icon-only size. A separator then keeps width 2
            ' and height 0.
            If (dwMaxWidth > (iconSize.Width + Me.GetContentSpacing())) Then
                '//Next, handle the separator
                '//The height is the height of the separator.
                '//The width = 0
                If (m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
                    ' A separator is content spacing plus one pixel high, 3 pixels, and reserves
                    ' no width.
                    dwHeightWithScroll = Me.GetContentSpacing() + 1
                    dwHeightWithoutScroll = dwHeightWithScroll
                    dwWidthWithoutScroll = 0
                    dwWidthWithScroll = 0
                Else
                    Dim bCreatedFont As Boolean = False
                    Dim fnt As Font = Me.Font
                    If (fnt Is Nothing) Then

                        fnt = mp.DefaultFont
                    End If

                    If (m_Bold) Then

                        ' Apply bold to the font
                        '
                        If ((fnt.Style And FontStyle.Bold) <> FontStyle.Bold) Then

                            fnt = New Font(fnt.FontFamily.Name, fnt.Size, fnt.Style Or FontStyle.Bold)
                            bCreatedFont = True
                        End If
                    End If
                    ' Measuring uses left-to-right format regardless of the painting direction.
                    Using sf As StringFormat = GetStringFormat(Me.IsWordWrapEnabled(), False)
                        Dim textSize As SizeF = mp.Graphics.MeasureString(Me.Text, fnt, dwMaxWidth, sf)


                        ' Example: a 15-pixel text height plus 4 gives 19, which beats a 16-pixel
                        ' icon, so the item becomes 19 pixels high.
                        If ((CInt(textSize.Height) + Me.GetContentSpacing()) > dwHeightWithoutScroll) Then

                            dwHeightWithoutScroll = CInt(textSize.Height) + GetContentSpacing()
                            dwHeightWithScroll = dwHeightWithoutScroll
                        End If

                        ' The width becomes the text width alone, replacing the icon-plus-spacing
                        ' width set above.
                        dwWidthWithoutScroll = CInt(textSize.Width)

                        ' Narrower by WidthWithoutScroll - WidthWithScroll, so text that fits on
                        ' one line without the scroll bar may wrap and grow taller when the scroll
                        ' bar shows.
                        textSize = mp.Graphics.MeasureString(Me.Text, fnt, dwMaxWidth - (mp.WidthWithoutScroll - mp.WidthWithScroll), sf)

                        If ((CInt(textSize.Height) + Me.GetContentSpacing()) > dwHeightWithScroll) Then

                            dwHeightWithScroll = CInt(textSize.Height) + GetContentSpacing()
                        End If

                        dwWidthWithScroll = CInt(textSize.Width)

                    End Using

                    ' Only the bold font created above is disposed; Me.Font and mp.DefaultFont are
                    ' not owned by this method.
                    If (bCreatedFont) Then

                        fnt.Dispose()
                    End If

                    fnt = Nothing
                End If
            End If

            m_nHeightWithScroll = dwHeightWithScroll
            m_nHeightWithoutScroll = dwHeightWithoutScroll

            m_nWidthWithScroll = dwWidthWithScroll
            m_nWidthWithoutScroll = dwWidthWithoutScroll
        End Sub 'MeasureImpl
        ''' <summary>
        ''' Repaint-only notification, used when a change keeps the item's size.
        ''' </summary>
        Friend Sub NotifyOwnerChanged()

            If Not m_ExplorerBar Is Nothing Then
                m_ExplorerBar.InvalidateItem(Me)
            End If

        End Sub
        ''' <summary>
        ''' The checked state changes before Click is raised, so handlers see the new value. A click
        ''' toggles a checkbox. A click on a radio button only checks it, never unchecks it, and
        ''' checking it unchecks the rest of its group through the Checked setter.
        ''' </summary>
        Friend Sub RaiseClick(ByVal e As ItemClickEventArgs)

            '//Invoke the user item-click handler.

            '// On Click toggle the item checked state.
            If (Me.ItemType = ExplorerBarItemTypeEnum.CheckBox) Then

                Checked = Not Checked
            Else
                If (Me.ItemType = ExplorerBarItemTypeEnum.RadioButton) Then

                    If (Not Checked) Then
                        Checked = True
                    End If
                End If
            End If

            RaiseEvent Click(Me, e)

        End Sub
        ''' <summary>
        ''' Used by setters whose change can alter the measured size.
        ''' </summary>
        Friend Sub RequestLayout()

            If Not m_ExplorerBar Is Nothing Then

                m_ExplorerBar.RequestLayoutUpdate()
            End If

        End Sub
        ''' <summary>
        ''' Image and font are clones owned by this item, so they are disposed. The tag and the
        ''' hosted control are only dropped, not disposed. Clearing the WithEvents control field
        ''' also detaches its handlers. Runs when the component is disposed, through OnDisposed.
        ''' </summary>
        Private Sub ReleaseAllData()

            If (Not m_Tag Is Nothing) Then
                m_Tag = Nothing

            End If

            If (Not m_Control Is Nothing) Then
                m_Control = Nothing

            End If

            If (Not m_Image Is Nothing) Then

                m_Image.Dispose()
                m_Image = Nothing

            End If

            If (Not m_Font Is Nothing) Then

                m_Font.Dispose()
                m_Font = Nothing

            End If

            If (Not m_ExplorerBar Is Nothing) Then
                m_ExplorerBar = Nothing
            End If

        End Sub
        '//
        Friend Sub SetOwner(ByVal Bar As ExplorerBar)
            ' The old owner is told to drop its references first. A new owner then lays the item
            ' out and receives the hosted control with no previous control. Passing Nothing
            ' detaches the item, after which layout and repaint calls do nothing.
            If Not m_ExplorerBar Is Nothing Then
                m_ExplorerBar.ClearItemReferences(Me)
            End If

            '//Set the new owner control.
            m_ExplorerBar = Bar

            If Not m_ExplorerBar Is Nothing Then
                m_ExplorerBar.UpdateItemLayout(Me)
                m_ExplorerBar.ReplaceItemHost(Me, Nothing, m_Control)
            End If

        End Sub
        <DefaultValue(False), Category("ExplorerBar"), Description("Gets/sets whether the font for this item should be boldened.")> _
        Public Property Bold() As Boolean
            Get
                Return m_Bold
            End Get
            Set(ByVal value As Boolean)
                If (m_Bold <> value) Then

                    m_Bold = value
                    ' Bold changes the text size, so a full layout is requested rather than a
                    ' repaint.
                    Me.RequestLayout()
                End If
            End Set
        End Property
        <Description("Gets/sets whether this item is checked."), DefaultValue(False), Category("ExplorerBar")> _
        Public Property Checked() As Boolean
            Get
                Return m_Checked
            End Get
            Set(ByVal value As Boolean)
                If (m_Checked <> value) Then
                    '//MAKE OTHER RADIOBUTTONS in this group unchecked.
                    If (m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
                        If (value = True) Then
                            If Not m_ExplorerBar Is Nothing Then
                                Dim gr As ExplorerBarGroup = Me.Group()
                                If Not gr Is Nothing Then
                                    ' Each sibling is unchecked through this same setter. Its
                                    ' value is False, so the recursion goes only one level deep.
                                    ' Detached or ungrouped radio buttons leave other items alone.
                                    For Each itm As ExplorerBarItem In gr.Items
                                        If itm.ItemType = ExplorerBarItemTypeEnum.RadioButton Then
                                            If Not itm Is Me Then
                                                itm.Checked = False
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If

                    m_Checked = value
                    Me.NotifyOwnerChanged()
                End If

            End Set
        End Property
        <DefaultValue(GetType(Control), Nothing), Category("ExplorerBar"), Description("Gets/sets the control associated with this item."), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Control() As Control
            Get
                Return m_Control
            End Get
            Set(ByVal value As Control)
                '//The new control is assigned when:
                '//- m_Control is NULL and ctrl is not NULL
                '//- m_Control is NOT NULL and ctrl is   NULL
                '//- m_Control is not NULL and ctrl is not NULL
                '//     and the pointers differ.

                Dim assignValue As Boolean = False
                If (m_Control Is Nothing) Then
                    If Not value Is Nothing Then
                        assignValue = True
                    End If
                Else
                    If (value Is Nothing) Then

                        assignValue = True
                    Else

                        assignValue = Not (m_Control Is value)
                    End If
                End If

                ' The three cases above amount to assigning whenever the new reference differs
                ' from the old one. The owner is passed both the old and the new control; the
                ' WithEvents field moves the event handlers by itself.
                If assignValue Then
                    Dim oldctrl As Control = m_Control

                    m_Control = value

                    If Not m_ExplorerBar Is Nothing Then
                        m_ExplorerBar.ReplaceItemHost(Me, oldctrl, m_Control)
                    End If
                End If


            End Set
        End Property
        <Description("Gets the default item foreground color.")> _
        Public Shared ReadOnly Property DefaultForeColor() As Color
            Get
                ' The same value the constructor gives ForeColor; DefaultHighlightColor likewise
                ' matches HighlightColor's starting value.
                Return Color.FromKnownColor(KnownColor.ControlText)
            End Get
        End Property
        <Description("Gets the default item highlight color.")> _
        Public Shared ReadOnly Property DefaultHighlightColor() As Color
            Get
                Return Color.FromKnownColor(KnownColor.Window)
            End Get
        End Property
        <DefaultValue(True), Category("ExplorerBar"), Description("Gets/sets whether this item is enabled.")> _
        Public Property Enabled() As Boolean

            Get

                Return m_Enabled

            End Get
            Set(ByVal value As Boolean)

                ' There is no change check, so every assignment repaints. A later ItemType change
                ' sets this back to True.
                m_Enabled = value
                Me.NotifyOwnerChanged()

            End Set

        End Property
        <Description("Gets/sets whether this item has the focus"), DefaultValue(False), Category("ExplorerBar"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overridable Property Focused() As Boolean
            Get
                Return m_Focused
            End Get
            Set(ByVal value As Boolean)
                ' The field is set before the owner is told, so the owner sees the item as already
                ' focused. Setting True also scrolls the item into view. Setting False only
                ' repaints and does not clear the owner's selected target here. A Control item
                ' passes focus on to its hosted control when that control can take it.
                m_Focused = value

                If (value = True) Then

                    If Not m_ExplorerBar Is Nothing Then
                        If (m_Focused = True) Then
                            m_ExplorerBar.SetSelectedTarget(Me)
                        End If
                    End If

                    EnsureVisible()
                End If
                Me.NotifyOwnerChanged()
                If value AndAlso (Me.m_ItemType = ExplorerBarItemTypeEnum.Control) Then
                    If (Not m_Control Is Nothing) Then
                        If (m_Control.CanFocus) Then

                            m_Control.Focus()
                        End If
                    End If
                End If
            End Set
        End Property
        <DefaultValue(GetType(Font), Nothing), Category("ExplorerBar"), Description("Gets/sets the Font for this item.  This can be set to Nothing to use the default font.")> _
        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal value As Font)
                ' The previous font is disposed because it is a private clone. The caller's font
                ' is cloned, so the caller keeps ownership of it. The stored font assigned again is
                ' kept.
                If (Not m_Font Is Nothing) AndAlso Not m_Font Is value Then
                    m_Font.Dispose()
                    m_Font = Nothing
                End If
                If (Not value Is Nothing) AndAlso Not m_Font Is value Then
                    m_Font = CType(value.Clone(), Font)
                End If
                ' Nothing clears the font, so painting and measuring fall back to the DefaultFont
                ' of their parameters. Layout is requested even when the font is unchanged.
                Me.RequestLayout()
            End Set
        End Property
        <Description("Gets/sets the foreground colour for this item."), DefaultValue(GetType(Color), "ControlText"), Category("ExplorerBar")> _
        Public Property ForeColor() As Color
            Get
                Return m_ForeColor
            End Get
            Set(ByVal value As Color)
                ' Color.Equals also compares the colour's name, so a named colour and an unnamed
                ' colour with the same ARGB value still count as a change.
                If Not m_ForeColor.Equals(value) Then
                    m_ForeColor = value
                    Me.NotifyOwnerChanged()
                End If

            End Set
        End Property
        ''' <summary>
        ''' Written by MeasureItem; OnPaint reads both height properties to size the painted
        ''' rectangle.
        ''' </summary>
        Friend Property HeightWithoutScroll() As Integer
            Get
                Return m_nHeightWithoutScroll
            End Get
            Set(ByVal Value As Integer)
                m_nHeightWithoutScroll = Value
            End Set
        End Property
        Friend Property HeightWithScroll() As Integer
            Get
                Return m_nHeightWithScroll
            End Get
            Set(ByVal Value As Integer)
                m_nHeightWithScroll = Value
            End Set
        End Property
        <Description("Gets/sets the hot background colour for this item."), DefaultValue(GetType(Color), "Window"), Category("ExplorerBar")> _
        Public Property HighlightColor() As Color
            Get
                Return m_HighlightColor
            End Get
            Set(ByVal value As Color)
                If Not m_HighlightColor.Equals(value) Then
                    m_HighlightColor = value
                    Me.NotifyOwnerChanged()

                End If
            End Set
        End Property
        <Description("Gets/sets the 0-based index of the icon to use for this item, if any. If no icon is needed then the index should be set to -1."), DefaultValue(GetType(Image), Nothing), Category("ExplorerBar")> _
        Public Property Image() As Image
            Get
                Return m_Image

            End Get
            Set(ByVal value As Image)
                ' The previous image is a clone and is disposed, unless the stored image itself is
                ' assigned again. A separator refuses images. The stored value is a clone, so the
                ' caller keeps ownership of its image.
                If (Not m_Image Is Nothing) AndAlso Not m_Image Is value Then

                    m_Image.Dispose()
                    m_Image = Nothing

                End If

                If ((Not value Is Nothing)) AndAlso (m_ItemType <> ExplorerBarItemTypeEnum.Separator) AndAlso Not m_Image Is value Then

                    m_Image = CType(value.Clone(), Image)
                End If

                Me.RequestLayout()

            End Set
        End Property
        <Category("ExplorerBar"), DefaultValue(GetType(System.Drawing.Size), "16,16"), Description("Gets/Seta the size of item image. Image of item  will be scaled to this size.")> _
        Public ReadOnly Property ImageSize() As System.Drawing.Size
            Get
                ' Size is a structure, so callers receive a copy and changing it does not alter
                ' the item.
                Return m_ImageSize
            End Get
        End Property
        <Description("Gets/sets the item type."), Category("ExplorerBar"), DefaultValue(GetType(ExplorerBarItemTypeEnum), "Label")> _
        Public Property ItemType() As ExplorerBarItemTypeEnum
            Get
                Return m_ItemType
            End Get
            Set(ByVal value As ExplorerBarItemTypeEnum)
                ' Every type change sets m_Enabled back to True, so Enabled must be set after
                ' ItemType. Only CheckBox and LinkLabel get m_HasLink; RadioButton and any
                ' unlisted type fall to the final branch.
                If (m_ItemType <> value) Then
                    m_ItemType = value

                    If (m_ItemType = ExplorerBarItemTypeEnum.CheckBox) Then

                        m_Enabled = True
                        m_HasLink = True
                    ElseIf (m_ItemType = ExplorerBarItemTypeEnum.LinkLabel) Then


                        m_Enabled = True
                        m_HasLink = True
                    ElseIf (m_ItemType = ExplorerBarItemTypeEnum.Label) Then

                        m_Enabled = True
                        m_HasLink = False
                    ElseIf (m_ItemType = ExplorerBarItemTypeEnum.Control) Then

                        m_Enabled = True
                        m_HasLink = False
                    ElseIf (m_ItemType = ExplorerBarItemTypeEnum.Separator) Then

                        ' m_ItemType is already Separator at this point, so the Image setter
                        ' disposes any image and the Text setter blanks the text and resets the
                        ' mnemonic.
                        m_Enabled = True
                        m_HasLink = False
                        Me.Image = Nothing
                        Me.Text = ""
                    Else

                        m_Enabled = True
                        m_HasLink = False
                    End If
                    Me.RequestLayout()
                End If

            End Set
        End Property
        <Category("ExplorerBar"), DefaultValue(""), Description("Gets/sets a user-defined string value which can be used to look up the item in the collection which owns it.")> _
        Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                ' Stored as given, with no layout or repaint.
                m_Key = value
            End Set
        End Property
        Friend Property MouseDown() As Boolean

            Get

                Return m_MouseDown

            End Get
            Set(ByVal value As Boolean)
                ' Pressing sets Focused, which tells the owner about the selection and scrolls
                ' into view, before the owner receives this item as the pressed target. Releasing
                ' only repaints; the owner's pressed target is not cleared here.
                If (m_MouseDown <> value) Then
                    m_MouseDown = value
                    If (value = True) Then

                        ' The mouse button went down on us. We can now have a focus
                        '
                        Focused = value
                    End If

                    If Not m_ExplorerBar Is Nothing Then
                        If value Then
                            m_ExplorerBar.SetPressedTarget(Me)
                        End If
                    End If

                    'Repaint
                    Me.NotifyOwnerChanged()
                End If
            End Set
        End Property
        Friend Property MouseOver() As Boolean

            Get
                Return m_MouseOver
            End Get
            Set(ByVal value As Boolean)
                ' A repaint follows every change, because OnPaint draws the hover highlight from
                ' MouseOver. Only entering the item updates the owner's hovered target.
                If (m_MouseOver <> value) Then

                    m_MouseOver = value

                    If Not m_ExplorerBar Is Nothing Then
                        If value Then
                            m_ExplorerBar.SetHoveredTarget(Me)
                        End If

                    End If

                    NotifyOwnerChanged()
                End If
            End Set
        End Property
        <Category("ExplorerBar"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), DefaultValue(GetType(Object), Nothing), Description("Gets/sets a custom object to be associated with this Item.")> _
        Public Property Tag() As Object
            Get
                Return m_Tag
            End Get

            Set(ByVal value As Object)

                ' Kept by reference; ReleaseAllData drops it without disposing it.
                m_Tag = value

            End Set

        End Property
        <Category("ExplorerBar"), DefaultValue(""), Description("Gets/sets the text to display for this item, if any.")> _
        Public Property Text() As String

            Get

                Return m_Text

            End Get
            Set(ByVal value As String)

                Dim bChanged As Boolean
                ' Nothing is stored as an empty string.
                Dim sNewText As String = If(value, "")

                bChanged = Not m_Text.Equals(sNewText)

                If m_ItemType = ExplorerBarItemTypeEnum.Separator Then

                    ' A separator keeps empty text. bChanged is recomputed, so assigning text to a
                    ' separator whose text is already empty does nothing.
                    sNewText = ""
                    bChanged = Not m_Text.Equals(sNewText)


                Else

                    ' Exactly "-" turns any other type into a separator. The ItemType setter's own
                    ' Text call blanks the text first, and bChanged is forced so the mnemonic is
                    ' reset and layout is requested. Example: Text = "-" on a Label leaves Text as
                    ' "" and the type as Separator.
                    If sNewText.Equals("-") Then
                        Me.ItemType = ExplorerBarItemTypeEnum.Separator
                        sNewText = ""
                        bChanged = True

                    End If

                End If
                If (bChanged) Then

                    ' Each text change re-parses the mnemonic and requests layout, since the text
                    ' size drives the item height.
                    m_Text = sNewText
                    Me.ParseText()
                    Me.RequestLayout()
                End If

            End Set

        End Property

        ' Tooltip Text
        '
        <DefaultValue(""), Description("Gets/sets the tooltip text to be shown when the mouse hovers over this item."), Category("ExplorerBar")> _
        Public Property ToolTipText() As String


            Get

                Return m_ToolTipText

            End Get

            Set(ByVal value As String)

                ' Stored only; nothing here repaints or relayouts.
                m_ToolTipText = value

            End Set

        End Property

        ''' <summary>
        ''' Written by MeasureItem alongside the height values.
        ''' </summary>
        Friend Property WidthWithoutScroll() As Integer

            Get

                Return m_nWidthWithoutScroll

            End Get

            Set(ByVal Value As Integer)

                m_nWidthWithoutScroll = Value

            End Set
        End Property
        Friend Property WidthWithScroll() As Integer

            Get
                Return m_nWidthWithScroll

            End Get
            Set(ByVal Value As Integer)
                m_nWidthWithScroll = Value
            End Set
        End Property

        ''' <summary>
        ''' Component.Dispose raises Disposed, which routes here to release the owned clones.
        ''' </summary>
        Private Sub OnDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
            ReleaseAllData()
        End Sub

        ''' <summary>
        ''' Uses the group's border colour, or the system Highlight colour for an item that is
        ''' detached or outside a group.
        ''' </summary>
        Private Function GetHotLightBorderColor(ByVal grp As ExplorerBarGroup) As Color

            '//Returns the color of the item's hot-light border.

            If Not grp Is Nothing Then
                Return grp.BorderColor

            End If    ' (grp != NULL)

            Return Color.FromKnownColor(KnownColor.Highlight)

        End Function
        Private Function GetHotLightTopColor(ByVal grp As ExplorerBarGroup) As Color

            '//Returns the color of the item's hot-light top color.

            Dim crBorder As Color = GetHotLightBorderColor(grp)
            Dim crHighlight As Color = Me.HighlightColor

            Dim nBorderWeight As Integer = 70
            ' Mixes 70/255 of the border colour with 185/255 of HighlightColor in each channel.
            ' Example: a border of (0, 0, 255) over a white highlight gives red and green of 185
            ' and blue of 70 + 185 = 255.
            Dim r As Byte = CType(CSng(crBorder.R * nBorderWeight / 255.0 + crHighlight.R * CSng((255 - nBorderWeight) / 255.0)), Byte)
            Dim b As Byte = CType(CSng(crBorder.B * nBorderWeight / 255.0 + crHighlight.B * CSng((255 - nBorderWeight) / 255.0)), Byte)
            Dim g As Byte = CType(CSng(crBorder.G * nBorderWeight / 255.0 + crHighlight.G * CSng((255 - nBorderWeight) / 255.0)), Byte)
            Return Color.FromArgb(255, CInt(r), CInt(g), CInt(b))

        End Function

        ''' <summary>
        ''' Signature of the Click event; RaiseClick passes the item itself as sender.
        ''' </summary>
        Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    End Class
End Namespace
