' Represents one row of an explorer bar: a label, link, checkbox, radio button, separator or
' hosted control. The owning bar drives it in two passes: MeasureItem stores a height and width
' for the vertical scroll bar shown and hidden, then Arrange records Top and either positions the
' hosted control or paints the row. HitTest later reuses that stored Top and the height that
' matches the scroll bar state. Property setters report back to the bar through RequestLayout or
' RequestRedraw, and both do nothing until SetExplorerBar attaches a bar. The bar pushes hover,
' press, focus and clicks in through MouseOver, MouseDown, Focused and OnItemClick.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace Brarevia.NetExplorerBar
''' <summary>
''' Runtime state such as layout, mouse state and the bar reference is marked NonSerialized, so only
''' the appearance and content fields below are serialized. The attributes keep the component off
''' the designer tray and the toolbox.
''' </summary>
<Serializable(), DesignTimeVisible(False), ToolboxItem(False)> Public Class ExplorerBarItem
	Inherits Component
	Implements ICloneable

	<NonSerialized()> Friend m_NeedsDefaultText As Boolean
	''' <summary>
	''' Set by the ItemType setter and used by CanFocus only for types that CanFocus does not handle
	''' explicitly.
	''' </summary>
	<NonSerialized()> Private fIsFocusable As Boolean
	''' <summary>
	''' WithEvents lets the FontChanged and Resize handlers below follow whichever control is
	''' currently assigned, because reassigning the field rewires them.
	''' </summary>
	<NonSerialized()> Private WithEvents m_Control As Control
	<NonSerialized()> Private mv_ExplorerBar As Brarevia.NetExplorerBar.ExplorerBar
	<NonSerialized()> Private mv_Focused As Boolean
	''' <summary>
	''' Written by MeasureItem; each pair holds the size for one scroll bar state, and readers
	''' choose the pair by whether the bar's vertical scroll bar is visible.
	''' </summary>
	<NonSerialized()> Private mv_HeightWithoutScroll As Integer
	<NonSerialized()> Private mv_HeightWithScroll As Integer
	''' <summary>
	''' Lower-cased character after the first ampersand in Text, or Chr(0) when there is none; kept
	''' current by ParseText.
	''' </summary>
	<NonSerialized()> Private mv_MnemonicChar As Char
	<NonSerialized()> Private mv_MouseDown As Boolean
	<NonSerialized()> Private mv_MouseOver As Boolean
	<NonSerialized()> Private m_Tag As Object
	''' <summary>
	''' Y position assigned by Arrange, read by HitTest and PositionControlItem.
	''' </summary>
	<NonSerialized()> Private mv_Top As Integer
	<NonSerialized()> Private mv_WidthWithoutScroll As Integer
	<NonSerialized()> Private mv_WidthWithScroll As Integer

	Private m_Bold As Boolean
	Private m_Checked As Boolean
	Private m_Enabled As Boolean
	Private m_Font As Font
	Private m_ForeColor As Color
	Private m_HighlightColor As Color
	Private m_Image As Image
	''' <summary>
	''' Has no setter in this class; only Clone writes another item's copy.
	''' </summary>
	Private m_ImageSize As Size
	Private m_ItemType As ExplorerBarItemTypeEnum
	Private m_Key As String
	Private m_Text As String
	Private m_ToolTipText As String

	Public Event Click(ByVal sender As Object, ByVal e As ItemClickEventArgs)

	''' <summary>
	''' Checkboxes and radio buttons are focusable while enabled, and control items while their
	''' hosted control exists and is visible. Every other type uses fIsFocusable, which the ItemType
	''' setter makes True for LinkLabel and CheckBox.
	''' </summary>
	Public Function CanFocus() As Boolean
		If ItemType = ExplorerBarItemTypeEnum.CheckBox OrElse ItemType = ExplorerBarItemTypeEnum.RadioButton Then
			Return m_Enabled
		ElseIf ItemType = ExplorerBarItemTypeEnum.Control Then
			CanFocus = False
			If Not m_Control Is Nothing AndAlso m_Control.Visible Then
				CanFocus = True
			End If
		Else
			Return fIsFocusable
		End If
	End Function

	''' <summary>
	''' Only enabled links, checkboxes and radio buttons react to activation; DrawStandardItem also
	''' uses this to decide whether to paint the hot background.
	''' </summary>
	Friend Function CanActivate() As Boolean
		If ItemType = ExplorerBarItemTypeEnum.LinkLabel OrElse ItemType = ExplorerBarItemTypeEnum.CheckBox OrElse ItemType = ExplorerBarItemTypeEnum.RadioButton Then
			Return m_Enabled
		End If
		Return False
	End Function

	''' <summary>
	''' ItemType is set first because its setter resets Enabled to True and applies separator rules
	''' that the Image and Text setters also check, so the other values are copied afterwards.
	''' Focus, mouse and layout state are not copied.
	''' </summary>
	Public Function Clone() As Object Implements ICloneable.Clone
		Dim item As ExplorerBarItem = New ExplorerBarItem
		item.ItemType = Me.m_ItemType

		' The hosted control and Tag are shared by reference with the clone. Font and image are
		' copied by their setters.
		item.Control = Me.m_Control
		item.Tag = Me.Tag
		item.ToolTipText = Me.m_ToolTipText

		item.Bold = Me.m_Bold

		If (Not Me.m_Font Is Nothing) Then
			item.Font = Me.m_Font
		End If

		item.Key = Me.m_Key

		If (Not Me.m_Image Is Nothing) Then
			item.Image = Me.m_Image
		End If

		' ImageSize is read-only, so the field is written directly.
		item.m_ImageSize = New Size(Me.m_ImageSize.Width, Me.m_ImageSize.Height)
		item.Text = Me.m_Text

		item.ForeColor = Me.m_ForeColor
		item.HighlightColor = Me.m_HighlightColor
		' The clone has no bar yet, so a checked radio button here does not uncheck its siblings;
		' that grouping rule only runs once a bar is attached.
		item.Checked = Me.m_Checked
		item.Enabled = Me.m_Enabled

		' Assigning the item to the bar
		item.SetExplorerBar(Me.mv_ExplorerBar)

		Return item
	End Function

	''' <summary>
	''' The stored mnemonic is lower case, so the caller must pass a lower-case character. With Text
	''' "&amp;Save" the mnemonic is 's': ContainsMnemonic("s"c) is True and ContainsMnemonic("S"c)
	''' is False. Control items never match.
	''' </summary>
	Public Function ContainsMnemonic(ByVal CharCode As Char) As Boolean
		If (ItemType = ExplorerBarItemTypeEnum.Control) Then
			Return False
		End If

		Return (CharCode = mv_MnemonicChar)
	End Function

	''' <summary>
	''' Paints the checkbox or radio glyph at ImageSize, vertically centred and aligned to the left
	''' edge, or the right edge for right-to-left. It returns the width used so the caller can move
	''' the text past it, and 0 when the glyph is wider than the row. Example: row Top 100, Height
	''' 24 and a 16-pixel glyph give iconTop 100 + 8 = 108.
	''' </summary>
	Private Function DrawCheckBoxOrRadioButton(ByVal Params As DrawParams, ByVal rItemClient As Rectangle) As Integer
		Dim state As ButtonState
		If (m_Checked) Then
			state = ButtonState.Checked
		Else
			state = ButtonState.Normal
		End If

		If (Not Me.Enabled) Then
			' Inactive is OR-ed onto the checked or normal state, so a disabled glyph is drawn
			' greyed while still showing its check.
			state = state Or ButtonState.Inactive
		End If

		Dim iconTop As Integer = (rItemClient.Top + (rItemClient.Height - m_ImageSize.Height) \ 2)
		Dim rCheckBox As Rectangle
		If (Params.RightToLeft) Then
			rCheckBox = New Rectangle((rItemClient.Right - m_ImageSize.Width), iconTop, Me.m_ImageSize.Width, Me.m_ImageSize.Height)
		Else
			rCheckBox = New Rectangle(rItemClient.Left, iconTop, Me.m_ImageSize.Width, Me.m_ImageSize.Height)
		End If

		' can't fit contents in
		If (rItemClient.Width < rCheckBox.Width) Then
			Return 0
		End If

		If (Me.m_ItemType = ExplorerBarItemTypeEnum.CheckBox) Then
			ControlPaint.DrawCheckBox(Params.Graphics, rCheckBox, state)
		ElseIf (Me.m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
			ControlPaint.DrawRadioButton(Params.Graphics, rCheckBox, state)
		End If

		Return rCheckBox.Width
	End Function

	''' <summary>
	''' Same placement as the checkbox glyph, with the image scaled into an ImageSize rectangle. It
	''' returns 0 when there is no image or the row is too narrow, so the text then starts at the
	''' row edge.
	''' </summary>
	Private Function DrawIcon(ByVal Params As DrawParams, ByVal rItemClient As Rectangle) As Integer
		If (Not Me.m_Image Is Nothing) Then
			Dim iconTop As Integer = (rItemClient.Top + (rItemClient.Height - m_ImageSize.Height) \ 2)
			Dim rIcon As Rectangle
			If (Params.RightToLeft) Then
				rIcon = New Rectangle((rItemClient.Right - m_ImageSize.Width), iconTop, Me.m_ImageSize.Width, Me.m_ImageSize.Height)
			Else
				rIcon = New Rectangle(rItemClient.Left, iconTop, Me.m_ImageSize.Width, Me.m_ImageSize.Height)
			End If

			' can't fit contents in
			If (rItemClient.Width < rIcon.Width) Then
				Return 0
			End If

			Params.Graphics.DrawImage(Me.m_Image, rIcon)

			Return rIcon.Width
		End If

		Return 0
	End Function

	Public Function ExplorerBar() As Brarevia.NetExplorerBar.ExplorerBar
		Return Me.mv_ExplorerBar
	End Function

	''' <summary>
	''' Padding used both when measuring and when drawing: 2 pixels for separators, 4 for everything
	''' else. Measurement and painting stay consistent only while both use this value.
	''' </summary>
	Private Function GetHorizontalTextBorderMargin() As Integer
		If (Me.m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
			Return 2
		Else
			Return 4
		End If
	End Function

	''' <summary>
	''' Always measures with a single-line format, whatever MultiLine returns. The StringFormat is
	''' created here, so it is disposed here too.
	''' </summary>
	Private Function GetRequiredHeight(ByVal Graphics As Graphics, ByVal text As String, ByVal Font As Font, ByVal TextWidth As Integer) As Single
		Dim textSize As SizeF
		Dim measureFormat As StringFormat = Me.GetStringFormat(False, False)
		Try
			textSize = Graphics.MeasureString(text, Font, TextWidth, measureFormat)
		Finally
			If (Not measureFormat Is Nothing) Then
				measureFormat.Dispose()
			End If
		End Try

		Return textSize.Height
	End Function

	''' <summary>
	''' Horizontal inset applied to both sides of the row: the bar's item margin plus its group
	''' margin when the item belongs to a group, or 0 when detached. Example: item margin 8 and
	''' group margin 10 give 18, so a 200-pixel-wide bar leaves 200 - 36 = 164 for the row.
	''' </summary>
	Private Function GetStartMargin() As Integer
		If (Me.mv_ExplorerBar Is Nothing) Then
			Return 0
		End If
		Dim iMargin As Integer = Me.mv_ExplorerBar.ItemsHorizontalMargin
		Dim itemGroup As ExplorerBarGroup = Me.Group
		If (Not itemGroup Is Nothing) Then
			iMargin += Me.mv_ExplorerBar.GroupsHorizontalMargin
		End If
		Return iMargin
	End Function

	''' <summary>
	''' Returns a new StringFormat that the caller must dispose. HotkeyPrefix.Show hides the
	''' ampersand and underlines the mnemonic, NoWrap is added for single-line layout, and long text
	''' is trimmed with an ellipsis.
	''' </summary>
	Private Function GetStringFormat(ByVal MultiLine As Boolean, ByVal RightToLeft As Boolean) As StringFormat
		Dim format As StringFormat = New StringFormat(StringFormat.GenericTypographic)
		format.Alignment = StringAlignment.Near
		format.LineAlignment = StringAlignment.Center
		format.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
		format.Trimming = StringTrimming.EllipsisCharacter

		format.FormatFlags = StringFormatFlags.FitBlackBox Or StringFormatFlags.LineLimit Or StringFormatFlags.NoClip

		If (Not MultiLine) Then
			format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
		End If

		If (RightToLeft) Then
			format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionRightToLeft
		End If

		Return format
	End Function

	Public Function Group() As Brarevia.NetExplorerBar.ExplorerBarGroup
		If (Not Me.mv_ExplorerBar Is Nothing) Then
			Return Me.mv_ExplorerBar.GetGroupFromItem(Me)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Vertical bounds use the stored Top and whichever height matches the current scroll bar
	''' state. Horizontal bounds run from the start margin to the client width minus that margin,
	''' less the scroll bar width when it is visible. Both ends are inclusive. Example: width 200,
	''' margin 18 and a 17-pixel scroll bar accept X from 18 to 165.
	''' </summary>
	Friend Function HitTest(ByVal Point As Point) As Boolean
		If (Me.mv_ExplorerBar Is Nothing) Then
			Return False
		End If

		Dim hit As Boolean = False
		Dim itemHeight As Integer = 0

		Dim startMargin As Integer = Me.GetStartMargin
		Dim RightBoundary As Integer = (mv_ExplorerBar.ClientRectangle.Width - startMargin)
		If (Me.mv_ExplorerBar.VerticalScrollBar.Visible) Then
			itemHeight = mv_HeightWithScroll
			RightBoundary = (RightBoundary - Me.mv_ExplorerBar.VerticalScrollBar.Width)
		Else
			itemHeight = mv_HeightWithoutScroll
		End If

		If (Point.Y >= Me.mv_Top) AndAlso (Point.Y <= (Me.mv_Top + itemHeight)) AndAlso (Point.X >= startMargin) AndAlso (Point.X <= RightBoundary) Then
			hit = True
		End If

		Return hit
	End Function

	''' <summary>
	''' Reserves ImageSize even without an Image, because the glyph is always drawn at that size.
	''' </summary>
	Private Function MeasureIconCheckBoxRadioButton(ByVal mParams As MeasureItemParams) As Size
		Return New Size(Me.m_ImageSize.Width, Me.m_ImageSize.Height)
	End Function

	Private Function MeasureIconSimple(ByVal mParams As MeasureItemParams) As Size
		If (Not Me.Image Is Nothing) Then
			Return New Size(Me.m_ImageSize.Width, Me.m_ImageSize.Height)
		Else
			Return New Size(0, 0)
		End If
	End Function

	''' <summary>
	''' Falls back to multi-line text when no bar is attached.
	''' </summary>
	Private Function MultiLine() As Boolean
		If Not mv_ExplorerBar Is Nothing Then
			Return mv_ExplorerBar.MultiLine
		Else
			Return True
		End If
	End Function

	Friend Property Top() As Integer
		Get
			Return Me.mv_Top
		End Get
		Set(ByVal Value As Integer)
			Me.mv_Top = Value
		End Set
	End Property

	''' <summary>
	''' Only the first ampersand counts, and an ampersand in the last position gives no mnemonic.
	''' Example: "Save &amp;As" gives 'a', while "Total&amp;" gives Chr(0).
	''' </summary>
	Private Sub ParseText()
		Dim ampersandPos As Integer = Me.m_Text.IndexOf("&"c)
		If (ampersandPos > -1) AndAlso (ampersandPos < (Me.m_Text.Length - 1)) Then
			Me.mv_MnemonicChar = Me.m_Text.Substring((ampersandPos + 1), 1).ToLower.ToCharArray()(0)
		Else
			Me.mv_MnemonicChar = Chr(0)
		End If
	End Sub

	''' <summary>
	''' Places the hosted control at the item's Top and inset by the start margin on both sides. It
	''' then forces the control visible, which also makes CanFocus True for control items.
	''' </summary>
	Private Sub PositionControlItem(ByVal Params As DrawParams)
		If (Not m_Control Is Nothing) Then
			Dim startMargin As Integer = GetStartMargin()
			m_Control.Top = Me.Top
			m_Control.Left = GetStartMargin()

			If (Params.ScrollShowing) Then
				m_Control.Width = Params.WidthWithScroll - (startMargin * 2)
			Else
				m_Control.Width = Params.WidthWithoutScroll - (startMargin * 2)
			End If

			m_Control.Visible = True
		End If
	End Sub

	''' <summary>
	''' Must follow MeasureItem, because painting reads the stored heights, and it must run for
	''' every item because HitTest relies on the Top set here.
	''' </summary>
	Friend Sub Arrange(ByVal Params As DrawParams)
		Top = Params.Top

		If (Me.m_ItemType = ExplorerBarItemTypeEnum.Control) Then
			Me.PositionControlItem(Params)
		Else
			Me.DrawStandardItem(Params)
		End If
	End Sub

	''' <summary>
	''' Paints in layers: hot background and border when hovered and activatable, then the glyph or
	''' icon, then a separator line or the text with an optional focus rectangle.
	''' </summary>
	Private Sub DrawStandardItem(ByVal Params As DrawParams)
		If (Me.mv_ExplorerBar Is Nothing) Then
			Return
		End If

		Dim itemGroup As Brarevia.NetExplorerBar.ExplorerBarGroup
		Dim itemRect As Rectangle
		Dim iCanvasLeftRight As Integer

		itemGroup = Me.Group
		iCanvasLeftRight = GetStartMargin()

		' The width and height pair must match the current scroll bar state, or the painted row
		' would disagree with what HitTest accepts.
		If (Params.ScrollShowing) Then
			itemRect = New Rectangle(iCanvasLeftRight, Params.Top, (Params.WidthWithScroll - (iCanvasLeftRight * 2)), Me.HeightWithScroll)
		Else
			itemRect = New Rectangle(iCanvasLeftRight, Params.Top, (Params.WidthWithoutScroll - (iCanvasLeftRight * 2)), Me.HeightWithoutScroll)
		End If

		' Focus/highlight
		If (Me.mv_MouseOver AndAlso Me.CanActivate()) Then
			' Draw hot background
			Dim rHot As Rectangle = New Rectangle(itemRect.Left, (itemRect.Top - 1), (itemRect.Width), (itemRect.Height + 2))

			' When the bar's item margin is larger than the text margin, the hot area is widened
			' into that margin on both sides. Example: item margin 8 and text margin 4 shift X
			' left by 4 and add 8 to the width.
			If (Me.GetHorizontalTextBorderMargin < mv_ExplorerBar.ItemsHorizontalMargin) Then
				rHot.X = (rHot.X - (mv_ExplorerBar.ItemsHorizontalMargin - Me.GetHorizontalTextBorderMargin))
				rHot.Width = (rHot.Width + ((mv_ExplorerBar.ItemsHorizontalMargin - Me.GetHorizontalTextBorderMargin) * 2))
			End If

			Dim hotBrush As SolidBrush = Nothing
			Try
				hotBrush = New SolidBrush(Me.GetHighlightColor(itemGroup))
				Params.Graphics.FillRectangle(hotBrush, rHot.Left, rHot.Top, rHot.Width, rHot.Height)
			Finally
				If hotBrush Is Nothing Then
				Else
					hotBrush.Dispose()
				End If
			End Try

			Dim borderPen As Pen = New Pen(Me.GetBorderColor(itemGroup))
			Try
				' GDI+ outlines extend one pixel past the given width and height, so 1 is
				' subtracted to keep the border inside rHot.
				Params.Graphics.DrawRectangle(borderPen, rHot.Left, rHot.Top, (rHot.Width - 1), (rHot.Height - 1))
			Finally
				If borderPen Is Nothing Then
				Else
					borderPen.Dispose()
				End If
			End Try
		End If

		Dim iconWidth As Integer = 0

		' Checkbox/radio button
		If (Me.m_ItemType = ExplorerBarItemTypeEnum.CheckBox OrElse Me.m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
			iconWidth = Me.DrawCheckBoxOrRadioButton(Params, itemRect)
		Else
			iconWidth = Me.DrawIcon(Params, itemRect)
		End If

		' Move canvas past the icon/checkbox/radio button
		If (Not Params.RightToLeft) Then
			' The integer division binds before the addition, so the shift is iconWidth plus half
			' the margin; a 16-pixel icon with margin 4 moves X by 18. In right-to-left layout the
			' icon sits at the right edge, so only the width shrinks below.
			itemRect.X = (itemRect.X + (iconWidth + Me.GetHorizontalTextBorderMargin \ 2))
		End If


		itemRect.Width = (itemRect.Width - (iconWidth + Me.GetHorizontalTextBorderMargin \ 2))

		If (Me.m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
			Dim sepPen As Pen = New Pen(Me.GetBorderColor(itemGroup))
			Try
				' Centres the line in the row. A separator measured at 3 pixels high gets sepY = Y
				' + 1.
				Dim sepY As Integer = (itemRect.Y + ((itemRect.Height - 1) \ 2))
				Params.Graphics.DrawLine(sepPen, itemRect.X, sepY, itemRect.Right, sepY)
			Finally
				If sepPen Is Nothing Then
				Else
					sepPen.Dispose()
				End If
			End Try
		ElseIf (Not Me.m_Text Is Nothing AndAlso Me.m_Text.Length > 0) Then
			' Uses the item's font, or the bar's default when it has none. A bold copy is created
			' only when the style actually changes, and only that local copy is disposed
			' afterwards; the item's own font and the default are left alone.
			Dim drawingFont As Font = Me.Font
			Dim disposeFont As Boolean = False
			If (drawingFont Is Nothing) Then
				drawingFont = Params.DefaultFont
			End If

			Dim textStyle As FontStyle = drawingFont.Style
			If (Me.m_Bold) Then
				textStyle = (textStyle Or FontStyle.Bold)
			End If

			If (textStyle <> drawingFont.Style) Then
				drawingFont = New Font(drawingFont.FontFamily.Name, drawingFont.Size, textStyle)
				disposeFont = True
			End If


			Dim textFormat As StringFormat = Me.GetStringFormat(Me.MultiLine, Params.RightToLeft)
			Try
				Dim textBrush As Brush = Nothing
				Try
					textBrush = New SolidBrush(Me.ForeColor)

					' The text rectangle gives up twice the text margin from the width left after
					' the icon.
					Dim textRect As Rectangle = New Rectangle(itemRect.Left, itemRect.Top, (itemRect.Width - (Me.GetHorizontalTextBorderMargin * 2)), itemRect.Height)

					' measure the string for the purpose of the focus rectangle
					Dim textSize As SizeF = Params.Graphics.MeasureString(Me.m_Text, drawingFont, textRect.Width, textFormat)

					Dim actualHeight As Single = Me.GetRequiredHeight(Params.Graphics, Me.m_Text, drawingFont, textRect.Width)

					' Rows with no room left are skipped, because drawing into a zero or negative
					' rectangle has nothing to show.
					If (textRect.Width > 0) Then
						If (textRect.Height > 0) Then
							Params.Graphics.DrawString(Me.m_Text, drawingFont, textBrush, textRect, textFormat)

							' The focus rectangle appears only when the item is focused and the
							' bar reports keyboard focus, so mouse-only interaction shows no
							' dotted outline.
							If (Me.Focused AndAlso mv_ExplorerBar.IsKeyboardFocusActive()) Then
								Dim rect As Rectangle = New Rectangle(textRect.Location, textSize.ToSize)
								ControlPaint.DrawFocusRectangle(Params.Graphics, rect)
							End If
						End If
					End If
				Finally
					If textBrush Is Nothing Then
					Else
						textBrush.Dispose()
					End If
				End Try
			Finally
				If textFormat Is Nothing Then
				Else
					textFormat.Dispose()
				End If
			End Try

			If (disposeFont) Then
				drawingFont.Dispose()
			End If

			drawingFont = Nothing
		End If
	End Sub

	Public Sub EnsureVisible()
		If (Not Me.mv_ExplorerBar Is Nothing) Then
			Me.mv_ExplorerBar.ScrollItemIntoView(Me)
		End If
	End Sub

	''' <summary>
	''' A change to the hosted control's font or size changes its measured height, so the whole bar
	''' is laid out again.
	''' </summary>
	Private Sub OnControlFontChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Control.FontChanged
		If (Not Me.mv_ExplorerBar Is Nothing) Then
			Me.mv_ExplorerBar.RecalculateLayout()
		End If
	End Sub

	Private Sub OnControlResized(ByVal sender As Object, ByVal e As EventArgs) Handles m_Control.Resize
		If (Not Me.mv_ExplorerBar Is Nothing) Then
			Me.mv_ExplorerBar.RecalculateLayout()
		End If
	End Sub

	''' <summary>
	''' With a control, the height is the control's height plus the text margin (4 for this type),
	''' so a 21-pixel control gives 25, and the width fills the inset row for each scroll bar state.
	''' Without a control, the row falls back to ImageSize.
	''' </summary>
	Private Sub MeasureControlItem(ByVal mParams As MeasureItemParams)
		Dim itemHeightWithoutScroll As Integer = m_ImageSize.Height
		Dim itemHeightWithScroll As Integer = m_ImageSize.Height
		Dim itemWidthWithoutScroll As Integer = m_ImageSize.Width
		Dim itemWidthWithScroll As Integer = m_ImageSize.Width
		Dim canvasLeftRight As Integer = GetStartMargin()

		If (Not Me.m_Control Is Nothing) Then
			itemHeightWithoutScroll = (Me.m_Control.Height + Me.GetHorizontalTextBorderMargin)
			itemHeightWithScroll = (Me.m_Control.Height + Me.GetHorizontalTextBorderMargin)

			itemWidthWithoutScroll = (mParams.WidthWithoutScroll - (canvasLeftRight * 2))
			itemWidthWithScroll = (mParams.WidthWithScroll - (canvasLeftRight * 2))
		End If

		HeightWithScroll = itemHeightWithScroll
		HeightWithoutScroll = itemHeightWithoutScroll
		WidthWithScroll = itemWidthWithScroll
		WidthWithoutScroll = itemWidthWithoutScroll
	End Sub

	Friend Sub MeasureItem(ByVal mParams As MeasureItemParams)
		If (m_ItemType = ExplorerBarItemTypeEnum.Control) Then
			MeasureControlItem(mParams)
		Else
			MeasureStandardItem(mParams)
		End If
	End Sub

	''' <summary>
	''' The height is never less than the icon height and grows to the text height plus margin. The
	''' text is measured twice, at the full canvas width and again narrowed by the scroll bar width,
	''' because wrapping can add lines when the scroll bar takes space.
	''' </summary>
	Private Sub MeasureStandardItem(ByVal mParams As MeasureItemParams)
		Dim itemHeightWithScroll As Integer = 0
		Dim itemHeightWithoutScroll As Integer = 0

		Dim itemWidthWithScroll As Integer = 0
		Dim itemWidthWithoutScroll As Integer = 0

		' how much space is available for contents
		Dim iCanvasWidth As Integer = (mParams.WidthWithoutScroll - (Me.GetStartMargin() * 2))

		Dim iconSize As Size
		If (m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
			iconSize = New Size(0, 0)
		ElseIf (m_ItemType = ExplorerBarItemTypeEnum.CheckBox OrElse m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
			iconSize = Me.MeasureIconCheckBoxRadioButton(mParams)
		Else
			iconSize = Me.MeasureIconSimple(mParams)
		End If

		itemHeightWithScroll = iconSize.Height
		itemHeightWithoutScroll = iconSize.Height

		itemWidthWithScroll = (iconSize.Width + Me.GetHorizontalTextBorderMargin)
		itemWidthWithoutScroll = (iconSize.Width + Me.GetHorizontalTextBorderMargin)

		' The icon and twice the text margin are also reserved. Example: canvas 164 with a
		' 16-pixel icon leaves 164 - 24 = 140 for text.
		iCanvasWidth -= (iconSize.Width + (Me.GetHorizontalTextBorderMargin * 2))

		' When so little space remains, the text is not measured and the row keeps only the icon
		' size.
		If iCanvasWidth <= iconSize.Width + Me.GetHorizontalTextBorderMargin Then
			' there is
			' not enough room for the text
		Else
			If Me.m_ItemType = ExplorerBarItemTypeEnum.Separator Then
				' A separator is a thin row, 2 + 1 = 3 pixels high, with no content width.
				itemHeightWithScroll = (Me.GetHorizontalTextBorderMargin + 1)
				itemHeightWithoutScroll = (Me.GetHorizontalTextBorderMargin + 1)

				itemWidthWithScroll = 0
				itemWidthWithoutScroll = 0

				itemWidthWithScroll = 0
			Else
				Dim finalFont As Font = Me.Font
				Dim disposeFont As Boolean = False
				If finalFont Is Nothing Then
					finalFont = mParams.DefaultFont
				End If
				' Bold is applied through a temporary font, which is disposed after measuring, so
				' measurement matches the bold text that DrawStandardItem paints.
				If m_Bold AndAlso (finalFont.Style And FontStyle.Bold) <> FontStyle.Bold Then
					finalFont = New Font(finalFont.FontFamily.Name, finalFont.Size, finalFont.Style Or FontStyle.Bold)
					disposeFont = True
				End If
				Dim fmt As StringFormat = Me.GetStringFormat(Me.MultiLine, False)
				Try

					' Determine preferred height
					Dim textSize As SizeF = mParams.Graphics.MeasureString(Me.m_Text, finalFont, iCanvasWidth, fmt)
					' Example: a measured text height of 15.2 gives CInt 15 + 4 = 19, which
					' exceeds a 16-pixel icon, so both heights become 19.
					If (CInt(textSize.Height) + Me.GetHorizontalTextBorderMargin) > itemHeightWithoutScroll Then
						itemHeightWithoutScroll = CInt(textSize.Height) + Me.GetHorizontalTextBorderMargin
						itemHeightWithScroll = itemHeightWithoutScroll
					End If
					itemWidthWithoutScroll = CInt(textSize.Width)

					' Check if reducing available width by scroll effect height changes calculation
					textSize = mParams.Graphics.MeasureString(Me.m_Text, finalFont, (iCanvasWidth - (mParams.WidthWithoutScroll - mParams.WidthWithScroll)), fmt)
					If (CInt(textSize.Height) + Me.GetHorizontalTextBorderMargin) > itemHeightWithScroll Then
						itemHeightWithScroll = (CInt(textSize.Height) + Me.GetHorizontalTextBorderMargin)
					End If
					itemWidthWithScroll = CInt(textSize.Width)
				Finally
					If fmt Is Nothing Then
					Else
						fmt.Dispose()
					End If
				End Try

				If disposeFont Then
					finalFont.Dispose()
				End If

				finalFont = Nothing
			End If
		End If

		HeightWithScroll = itemHeightWithScroll
		HeightWithoutScroll = itemHeightWithoutScroll
		WidthWithScroll = itemWidthWithScroll
		WidthWithoutScroll = itemWidthWithoutScroll
	End Sub

	Friend Sub RequestRedraw()
		If (Not Me.mv_ExplorerBar Is Nothing) Then
			Me.mv_ExplorerBar.HandleItemRedraw(Me)
		End If
	End Sub

	''' <summary>
	''' A checkbox toggles on each click, while a radio button is only ever turned on, so clicking a
	''' checked radio keeps it checked. Click is raised after the state change, so handlers see the
	''' new value.
	''' </summary>
	Friend Sub OnItemClick(ByVal e As ItemClickEventArgs)
		If (m_ItemType = ExplorerBarItemTypeEnum.CheckBox) Then
			Checked = Not Checked
		ElseIf (m_ItemType = ExplorerBarItemTypeEnum.RadioButton) Then
			If (Checked = False) Then
				Checked = True
			End If
		End If

		RaiseEvent Click(Me, e)
	End Sub

	''' <summary>
	''' Layout changes go through RecalculateLayoutIfReady, whereas control size and font changes
	''' call RecalculateLayout directly.
	''' </summary>
	Friend Sub RequestLayout()
		If (Not mv_ExplorerBar Is Nothing) Then
			mv_ExplorerBar.RecalculateLayoutIfReady()
		End If
	End Sub

	''' <summary>
	''' Image and font are clones owned by the item, so they are disposed. The control and tag
	''' belong to the caller, so their references are only dropped.
	''' </summary>
	Private Sub DisposeGraphicsItems()
		' Releasing the associated object
		If (Not m_Tag Is Nothing) Then
			m_Tag = Nothing
		End If

		' Releasing objects used for drawing
		If (Not m_Control Is Nothing) Then
			Me.m_Control = Nothing
		End If

		If (Not m_Image Is Nothing) Then
			Me.m_Image.Dispose()
			Me.m_Image = Nothing
		End If

		If (Not m_Font Is Nothing) Then
			Me.m_Font.Dispose()
			Me.m_Font = Nothing
		End If

		If Not mv_ExplorerBar Is Nothing Then
			mv_ExplorerBar = Nothing
		End If
	End Sub

	''' <summary>
	''' The old bar clears its references to this item before the field changes. The new bar then
	''' remeasures the item's group and is handed the hosted control with Nothing as the previous
	''' one. Passing Nothing only detaches the item.
	''' </summary>
	Friend Sub SetExplorerBar(ByVal ExplorerBarControl As Brarevia.NetExplorerBar.ExplorerBar)
		If Not Me.mv_ExplorerBar Is Nothing Then
			Me.mv_ExplorerBar.ClearItemReferences(Me)
		End If
		Me.mv_ExplorerBar = ExplorerBarControl
		If Not Me.mv_ExplorerBar Is Nothing Then
			Me.mv_ExplorerBar.RemeasureItemGroup(Me)
			Me.mv_ExplorerBar.ReplaceItemPanel(Me, Nothing, Me.m_Control)
		End If
	End Sub

	<Category("ExplorerBar"), DefaultValue(False), Description("Gets/sets whether the font for this item should be boldened.")> Public Property Bold() As Boolean
		Get
			Return Me.m_Bold
		End Get
		Set(ByVal Value As Boolean)
			' Bold text changes the measured size, so a full layout is requested rather than a
			' repaint.
			If Me.m_Bold = Value Then
			Else
				Me.m_Bold = Value
				Me.RequestLayout()
			End If
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(False), Description("Gets/sets whether this item is checked.")> Public Property [Checked]() As Boolean
		Get
			Return Me.m_Checked
		End Get
		Set(ByVal Value As Boolean)
			If Me.m_Checked = Value Then
			Else
				' Turning a radio button on inside a group turns off every other radio button in
				' that group before this one is set. The siblings' setters receive False, so the
				' loop does not cascade. Nothing is unchecked when the item is detached or
				' ungrouped.
				If Me.m_ItemType = ExplorerBarItemTypeEnum.RadioButton AndAlso Value AndAlso (Not mv_ExplorerBar Is Nothing) Then
					Dim ParentGroup As ExplorerBarGroup = Me.Group
					If ParentGroup Is Nothing Then
					Else
						For Each item As ExplorerBarItem In ParentGroup.Items
							If item.ItemType = ExplorerBarItemTypeEnum.RadioButton AndAlso item IsNot Me Then
								item.Checked = False
							End If
						Next
					End If
				End If

				Me.m_Checked = Value
				Me.RequestRedraw()
			End If
		End Set
	End Property

	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("ExplorerBar"), Description("Gets/sets the control associated with this item."), DefaultValue(GetType(Control), Nothing)> Public Property Control() As Control
		Get
			Return Me.m_Control
		End Get
		Set(ByVal Value As Control)
			' Change is decided by reference identity, so assigning the control already held does
			' nothing. When detached, only the field changes, and SetExplorerBar later hands the
			' control to the bar.
			Dim Change As Boolean = False

			If Me.m_Control Is Nothing Then
				If Value Is Nothing Then
				Else
					Change = True
				End If

			ElseIf Value Is Nothing Then
				Change = True

			Else
				Change = (Not Me.m_Control Is Value)
			End If

			If Change Then
				Dim existingControl As Control = Me.m_Control
				Me.m_Control = Value

				If Not mv_ExplorerBar Is Nothing Then
					mv_ExplorerBar.ReplaceItemPanel(Me, existingControl, Me.m_Control)
				End If
			End If
		End Set
	End Property

	<Description("Gets the default item foreground color.")> Public Shared ReadOnly Property DefaultForeColor() As Color
		Get
			Return Color.FromKnownColor(KnownColor.ControlText)
		End Get
	End Property

	<Description("Gets the default item highlight color.")> Public Shared ReadOnly Property DefaultHighlightColor() As Color
		Get
			Return Color.FromKnownColor(KnownColor.Window)
		End Get
	End Property

	<Category("ExplorerBar"), DefaultValue(True), Description("Gets/sets whether this item is enabled.")> Public Property Enabled() As Boolean
		Get
			Return Me.m_Enabled
		End Get
		Set(ByVal Value As Boolean)
			' There is no equality check here, so every assignment repaints.
			Me.m_Enabled = Value
			Me.RequestRedraw()
		End Set
	End Property

	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("ExplorerBar"), Description("Gets/sets whether this item has the focus"), DefaultValue(False)> Public Overridable Property Focused() As Boolean
		Get
			Return Me.mv_Focused
		End Get
		Set(ByVal Value As Boolean)
			' Gaining focus registers the item as the bar's selected element and scrolls it into
			' view; losing focus only repaints.
			Me.mv_Focused = Value

			If (Me.mv_Focused) Then
				If (Not Me.mv_ExplorerBar Is Nothing AndAlso Me.mv_Focused) Then
					Me.mv_ExplorerBar.SetSelectedElement(Me)
				End If

				Me.EnsureVisible()
			End If

			Me.RequestRedraw()

			' A control item gaining focus hands real keyboard focus to its hosted control.
			If Me.mv_Focused AndAlso (Me.m_ItemType = ExplorerBarItemTypeEnum.Control) AndAlso (Not Me.m_Control Is Nothing) AndAlso (Me.m_Control.CanFocus) Then
				Me.m_Control.Focus()
			End If
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(GetType(Font), Nothing), Description("Gets/sets the Font for this item.  This can be set to Nothing to use the default font.")> Public Property Font() As Font
		Get
			Return Me.m_Font
		End Get
		Set(ByVal Value As Font)
			' The item owns its font. The previous one is disposed and a clone of the caller's
			' font is kept, so the caller still owns what it passed in. The stored font assigned
			' again is kept.
			If (Not Me.m_Font Is Nothing) AndAlso Not Me.m_Font Is Value Then
				Me.m_Font.Dispose()
				Me.m_Font = Nothing
			End If

			If (Not Value Is Nothing) AndAlso Not Me.m_Font Is Value Then
				Me.m_Font = CType(Value.Clone, Font)
			End If
			Me.RequestLayout()
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(GetType(Color), "ControlText"), Description("Gets/sets the foreground colour for this item.")> Public Property ForeColor() As Color
		Get
			Return Me.m_ForeColor
		End Get
		Set(ByVal Value As Color)
			If Not Me.m_ForeColor.Equals(Value) Then
				Me.m_ForeColor = Value
				Me.RequestRedraw()
			End If
		End Set
	End Property

	Friend Property HeightWithoutScroll() As Integer
		Get
			Return Me.mv_HeightWithoutScroll
		End Get
		Set(ByVal Value As Integer)
			Me.mv_HeightWithoutScroll = Value
		End Set
	End Property

	Friend Property HeightWithScroll() As Integer
		Get
			Return Me.mv_HeightWithScroll
		End Get
		Set(ByVal Value As Integer)
			Me.mv_HeightWithScroll = Value
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(GetType(Color), "Window"), Description("Gets/sets the hot background colour for this item.")> Public Property HighlightColor() As Color
		Get
			Return Me.m_HighlightColor
		End Get
		Set(ByVal Value As Color)
			If Not Me.m_HighlightColor.Equals(Value) Then
				Me.m_HighlightColor = Value
				Me.RequestRedraw()
			End If
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(GetType(Image), Nothing), Description("Gets/sets the 0-based index of the icon to use for this item, if any. If no icon is needed then the index should be set to -1.")> Public Property Image() As Image
		Get
			Return Me.m_Image
		End Get
		Set(ByVal Value As Image)
			If (Not Me.m_Image Is Nothing) AndAlso Not Me.m_Image Is Value Then
				Me.m_Image.Dispose()
				Me.m_Image = Nothing
			End If

			' Separators never hold an image. The previous image is disposed unless it is assigned
			' again.
			If (Not Value Is Nothing) AndAlso (Me.m_ItemType <> ExplorerBarItemTypeEnum.Separator) AndAlso Not Me.m_Image Is Value Then
				' A clone is stored, so disposing on replacement or in DisposeGraphicsItems never
				' touches the caller's image.
				Me.m_Image = CType(Value.Clone, Image)
			End If

			Me.RequestLayout()
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(GetType(Size), "16,16"), Description("Gets/Seta the size of item image. Image of item  will be scaled to this size.")> Public ReadOnly Property ImageSize() As Size
		Get
			Return m_ImageSize
		End Get
	End Property

	<Category("ExplorerBar"), DefaultValue(GetType(ExplorerBarItemTypeEnum), "Label"), Description("Gets/sets the item type.")> Public Property ItemType() As ExplorerBarItemTypeEnum
		Get
			Return Me.m_ItemType
		End Get
		Set(ByVal Value As ExplorerBarItemTypeEnum)
			' Every type change resets Enabled to True. Radio buttons reach the Else branch, but
			' CanFocus handles them by Enabled instead of fIsFocusable.
			If Me.m_ItemType = Value Then
			Else
				Me.m_ItemType = Value

				If (Me.m_ItemType = ExplorerBarItemTypeEnum.CheckBox) Then
					Me.m_Enabled = True

					fIsFocusable = True
				ElseIf (Me.m_ItemType = ExplorerBarItemTypeEnum.LinkLabel) Then
					Me.m_Enabled = True
					fIsFocusable = True
				ElseIf (Me.m_ItemType = ExplorerBarItemTypeEnum.Label) Then
					Me.m_Enabled = True
					fIsFocusable = False
				ElseIf (Me.m_ItemType = ExplorerBarItemTypeEnum.Control) Then
					Me.m_Enabled = True
					fIsFocusable = False
				ElseIf (Me.m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
					Me.m_Enabled = True
					fIsFocusable = False
					' The type is already Separator at this point, so the Text setter takes its
					' separator branch and stores an empty string.
					Me.Image = Nothing
					Me.Text = ""
				Else
					Me.m_Enabled = True
					fIsFocusable = False
				End If

				Me.RequestLayout()
			End If
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(""), Description("Gets/sets a user-defined string value which can be used to look up the item in the collection which owns it.")> Public Property Key() As String
		Get
			Return Me.m_Key
		End Get
		Set(ByVal Value As String)
			Me.m_Key = Value
		End Set
	End Property

	Friend Property MouseDown() As Boolean
		Get
			Return Me.mv_MouseDown
		End Get
		Set(ByVal Value As Boolean)
			If Me.mv_MouseDown = Value Then
			Else
				Me.mv_MouseDown = Value

				' A press also focuses the item and registers it as the bar's pressed element. A
				' release only repaints.
				If (Me.mv_MouseDown) Then
					Me.Focused = Me.mv_MouseDown
				End If

				If (Not mv_ExplorerBar Is Nothing) Then
					If (Me.mv_MouseDown) Then
						mv_ExplorerBar.SetPressedElement(Me)
					End If
				End If

				Me.RequestRedraw()
			End If
		End Set
	End Property

	Friend Property MouseOver() As Boolean
		Get
			Return Me.mv_MouseOver
		End Get
		Set(ByVal Value As Boolean)
			If Me.mv_MouseOver <> Value Then
				Me.mv_MouseOver = Value

				If (Not mv_ExplorerBar Is Nothing) Then
					' Only entering the item is reported to the bar as hovering; leaving just
					' repaints.
					If (Me.mv_MouseOver) Then
						mv_ExplorerBar.SetHoveredElement(Me)
					End If
				End If

				Me.RequestRedraw()
			End If
		End Set
	End Property

	<Category("ExplorerBar"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), Description("Gets/sets a custom object to be associated with this Item."), DefaultValue(CType(Nothing, String))> Public Property Tag() As Object
		Get
			Return Me.m_Tag
		End Get
		Set(ByVal Value As Object)
			Me.m_Tag = Value
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(""), Description("Gets/sets the text to display for this item, if any.")> Public Property Text() As String
		Get
			Return Me.m_Text
		End Get
		Set(ByVal Value As String)
			' Nothing is normalised to an empty string. Assigning "-" turns the item into a
			' separator, so the item type changes and an empty text is stored with a forced
			' layout. ParseText runs on every change, so the mnemonic follows the text.
			Dim newText As String = If(Value, "")
			Dim change As Boolean = (Not Me.m_Text.Equals(newText))
			If (Me.m_ItemType = ExplorerBarItemTypeEnum.Separator) Then
				newText = ""
				change = (Not Me.m_Text.Equals(newText))
			ElseIf newText.Equals("-") Then
				Me.ItemType = ExplorerBarItemTypeEnum.Separator
				newText = ""
				change = True
			End If

			If change Then
				Me.m_Text = newText
				ParseText()
				Me.RequestLayout()
			End If
		End Set
	End Property

	<Category("ExplorerBar"), DefaultValue(""), Description("Gets/sets the tooltip text to be shown when the mouse hovers over this item.")> Public Property ToolTipText() As String
		Get
			Return Me.m_ToolTipText
		End Get
		Set(ByVal Value As String)
			Me.m_ToolTipText = Value
		End Set
	End Property

	Friend Property WidthWithoutScroll() As Integer
		Get
			Return Me.mv_WidthWithoutScroll
		End Get
		Set(ByVal Value As Integer)
			Me.mv_WidthWithoutScroll = Value
		End Set
	End Property

	Friend Property WidthWithScroll() As Integer
		Get
			Return Me.mv_WidthWithScroll
		End Get
		Set(ByVal Value As Integer)
			Me.mv_WidthWithScroll = Value
		End Set
	End Property

	Private Sub OnDisposeEvent(ByVal sender As Object, ByVal e As System.EventArgs)
		' Releasing objects used for drawing, etc.
		DisposeGraphicsItems()
	End Sub

	''' <summary>
	''' Uses the group's border colour, or the system Highlight colour when the item has no group.
	''' </summary>
	Private Function GetBorderColor(ByVal itemGroup As ExplorerBarGroup) As Color
		If (Not itemGroup Is Nothing) Then
			Return itemGroup.BorderColor
		Else
			Return Color.FromKnownColor(KnownColor.Highlight)
		End If
	End Function

	''' <summary>
	''' Blends 70/255 of the border colour with 185/255 of HighlightColor per channel and forces
	''' full opacity. Example: border (0,0,255) over white gives R = G = 0 + 185 = 185 and B = 70 +
	''' 185 = 255, a pale blue.
	''' </summary>
	Private Function GetHighlightColor(ByVal itemGroup As ExplorerBarGroup) As Color
		Dim border As Color = Me.GetBorderColor(itemGroup)
		Dim backColor As Color = Me.HighlightColor

		Const borderWeight As Integer = 70

		' blend the two together

		Dim r As Byte = CByte(CSng((border.R * borderWeight) / 255 + backColor.R * CSng((255 - borderWeight) / 255)))
		Dim b As Byte = CByte(CSng((border.B * borderWeight) / 255 + backColor.B * CSng((255 - borderWeight) / 255)))
		Dim g As Byte = CByte(CSng((border.G * borderWeight) / 255 + backColor.G * CSng((255 - borderWeight) / 255)))

		Return Color.FromArgb(255, r, g, b)
	End Function

End Class
End Namespace
