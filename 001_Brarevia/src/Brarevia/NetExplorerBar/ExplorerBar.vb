' Implements a Windows Forms container control that paints a vertical stack of collapsible groups
' holding items, with its own vertical scrollbar in place of the built-in autoscroll. Layout
' starts in RecalculateLayout, which measures the groups for both the with-scrollbar and the
' without-scrollbar width. CalculateVirtualSize then sets the scrollbar range, and OnPaint walks
' the groups from top to bottom, offset by the scroll position. Mouse handlers hit-test group
' titles before items and set MouseOver and MouseDown flags, while Friend setters record the
' hovered, pressed and keyboard-selected element in fields shared by painting, clicking and
' navigation. Keyboard navigation goes through off-screen panels kept in two paired maps,
' expanding and collapsing can be animated frame by frame, and many inherited members are shadowed
' by inert versions hidden from the designer.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports ExplorerBarHost

Namespace Brarevia.NetExplorerBar
''' <summary>
''' The default event is the control's Click, which OnMouseUp passes to the base OnClick when the
''' button is released away from the pressed group or item; element clicks go to GroupClick and
''' ItemClick instead.
''' </summary>
<ToolboxBitmap(GetType(ExplorerBar), "ExplorerBar.bmp"), DefaultProperty("Groups"), DefaultEvent("Click")> _
Public Class ExplorerBar

#Region " Member variables and initialization"

    ''' <summary>
    ''' GroupClick and ItemClick are raised by OnGroupClick and OnItemClick after the group or item
    ''' has run its own click handling, whether the click came from the mouse, from keyboard
    ''' activation or from a mnemonic.
    ''' </summary>
    Public Event GroupClick As GroupClickEventHandler
    Public Event ItemClick As ItemClickEventHandler

    ''' <summary>
    ''' AnimateGroupToggle plays frames only when _animateGroups and the group's own AnimateGroup
    ''' are both True; otherwise the toggle appears in a single repaint.
    ''' </summary>
    Private _animateGroups As Boolean = True
    ''' <summary>
    ''' _buffer exists only while an animation runs: AnimateGroupToggle creates it, OnPaint receives
    ''' it through DrawParams, and it is disposed afterwards, so at other times OnPaint passes
    ''' Nothing.
    ''' </summary>
    Private _buffer As Bitmap = Nothing
    ''' <summary>
    ''' _drawGroupsBackground also changes layout: when it is False, CalculateVirtualSize adds one
    ''' extra vertical margin and OnPaint draws one white border around all the groups.
    ''' </summary>
    Private _drawGroupsBackground As Boolean = True
    ''' <summary>
    ''' Two maps kept in step. _hostPanels maps a host control to its hidden panel, and
    ''' _panelOwners maps that panel back to its owner, either this control or an item. Each
    ''' entry is added and removed in both maps together.
    ''' </summary>
    Private _panelOwners As Hashtable = New Hashtable
    Private _hostPanels As Hashtable = New Hashtable
    ''' <summary>
    ''' _keyItem is the group or item that carries the keyboard cue and the one PerformItemClick
    ''' activates. Nothing means no element has it, and Tab and arrow navigation then start from the
    ''' first or last group.
    ''' </summary>
    Private _keyItem As Object = Nothing
    ''' <summary>
    ''' ProcessNavigationKey sets this to Keyboard, and so does OnGotFocus when Tab is held;
    ''' OnGotFocus resets it to None otherwise.
    ''' </summary>
    Private _focusSource As FocusSource = FocusSource.None
    ''' <summary>
    ''' The message filter is built in the constructor around this control and disposed in
    ''' CleanResource.
    ''' </summary>
    Private _autoScroller As App.Toggles.ExplorerBarMessageFilter
    Private _gradientColor As Color = Color.FromKnownColor(KnownColor.ControlLightLight)
    Private _gradientEnabled As Boolean = False
    Private _gradientMode As LinearGradientMode = LinearGradientMode.Horizontal
    Private _groups As ExplorerBarGroups = Nothing
    ''' <summary>
    ''' The group margins are in pixels. The vertical one is the gap above the first group and after
    ''' each group in OnPaint and CalculateVirtualSize, and the horizontal one is the side inset of
    ''' the border drawn by PaintGroupBorder.
    ''' </summary>
    Private _groupsHorizontalMargin As Integer = 4
    Private _groupsVerticalMargin As Integer = 4
    Private _itemsHorizontalMargin As Integer = 8
    Private _itemsVerticalMargin As Integer = 0
    ''' <summary>
    ''' Holds Cursor.Position, in screen coordinates, from the last mouse move with no button held.
    ''' OnMouseMove repeats hit-testing only when the cursor has moved on screen since then.
    ''' </summary>
    Private _lastCursorPosition As Point
    ''' <summary>
    ''' _pressedElement and _hoveredElement hold the group or item under a press or under the cursor
    ''' and are set through SetPressedTarget and SetHoveredTarget. OnMouseUp clears _pressedElement
    ''' after every release.
    ''' </summary>
    Private _pressedElement As Object = Nothing
    Private _hoveredElement As Object = Nothing
    Private _multiline As Boolean = True
    Private _toolTipText As String = ""


    ''' <summary>
    ''' Designer overload: it runs the parameterless constructor, then adds the control to the
    ''' container so that disposing the container disposes it too. A Nothing container is skipped.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()
        If Not (container Is Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        ' UserPaint with AllPaintingInWmPaint and OptimizedDoubleBuffer makes OnPaint draw the
        ' whole surface through an off-screen buffer. ResizeRedraw repaints on every resize, and
        ' SupportsTransparentBackColor lets BackColor carry an alpha value.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.ContainerControl, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        ' this call is required by the Windows Form Designer.
        InitializeComponent()

        _autoScroller = New App.Toggles.ExplorerBarMessageFilter(Me)

        ' Add any initialization after the InitializeComponent() call
        _groups = New ExplorerBarGroups(Me)

        ' The control's own focus panel is moved off-screen by twice its size, so it can hold
        ' focus without being seen: a 10 by 10 panel sits from -20 to -10 on both axes. It is
        ' added to Controls and then paired in both maps.
        Dim panel As New ExplorerBarPanel(Me)
        panel.Left = -(panel.Width * 2)
        panel.Top = -(panel.Height * 2)
        Me.Controls.Add(panel)
        ' The control itself is registered as the owner. HandleHostFocus ignores panels whose
        ' owner is Me.
        _hostPanels.Add(Me, panel)
        _panelOwners.Add(panel, Me)
    End Sub

#End Region

#Region " Win32 API methods"

    ''' <summary>
    ''' Backs IsKeyPressed, which reads the live state of Tab and Shift at the moment focus arrives
    ''' rather than the key of the current message.
    ''' </summary>
    <DllImport("user32", EntryPoint:="GetAsyncKeyState")> _
    Private Shared Function GetAsyncKeyState(ByVal vKey As System.Int32) As System.Int32
    End Function

#End Region

    ''' <summary>
    ''' Resolves the Tab destination. When a keyboard element exists, the move is relative to it.
    ''' Otherwise the panel's owner decides: an item owner moves relative to that item, while the
    ''' control's own panel, or a panel with no entry, starts from the first group going forward or
    ''' from the end going backward.
    ''' </summary>
    Private Function GetTabTarget(ByVal panel As ExplorerBarPanel, ByVal backward As Boolean) As Object
        Dim result As Object = Nothing
        If _keyItem Is Nothing Then
            Dim owner As Object = _panelOwners.Item(panel)
            If TypeOf owner Is ExplorerBarItem Then
                result = Me.GetTabNeighbour(owner, backward)
            Else
                result = Me.GetTabStart(backward)
            End If
        Else
            result = Me.GetTabNeighbour(_keyItem, backward)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Start point for Tab navigation when nothing has keyboard focus. Backward
    ''' gives the last group's last item if that group is expanded, otherwise the last group itself.
    ''' Forward gives the first group. With no groups, both return Nothing.
    ''' </summary>
    Private Function GetTabStart(ByVal backward As Boolean) As Object
        Dim result As Object = Nothing
        If backward Then
            Dim t As Integer = _groups.Count - 1
            Do While t >= 0
                If _groups.Item(t).Expanded Then
                    result = _groups.Item(t).Items.FindLastFocusable()
                End If
                If result Is Nothing Then result = _groups.Item(t)
                t = t - 1
                ' The loop stops after the last group, because result always falls back to that group.
                If Not result Is Nothing Then Exit Do
            Loop
        Else
            Dim t As Integer = 0
            ' When groups are present, this loop stops after one pass at group 0. With no groups
            ' it does not run, and the result stays Nothing.
            Do While result Is Nothing AndAlso t < _groups.Count
                result = _groups.Item(t)
                t = t + 1
            Loop
        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds the Tab neighbour of an item or a group, going backward (as with Shift+Tab) when
    ''' backward is True. Any other object type returns Nothing.
    ''' </summary>
    Private Function GetTabNeighbour(ByVal target As Object, ByVal backward As Boolean) As Object
        Dim result As Object = Nothing
        If TypeOf (target) Is ExplorerBarItem Then
            Dim done As Boolean
            Dim group As ExplorerBarGroup
            Dim item As ExplorerBarItem = target
            group = item.Group()
            done = False
            ' CanHaveAFocus accepts every group. So from an item, backward returns the item's own
            ' group and forward returns the next group, or Nothing after the last one.
            If backward Then
                Do While result Is Nothing AndAlso done = False
                    result = group
                    If Not Me.CanHaveAFocus(result) Then
                        result = group.Items.FindLastFocusable()
                        If result Is Nothing Then
                            group = _groups.GetPreviousGroup(group)
                            done = (group Is Nothing)
                        Else
                            done = True
                        End If
                    Else
                        done = True
                    End If
                Loop
            Else
                Do While result Is Nothing AndAlso done = False
                    result = _groups.GetNextGroup(group)
                    If Not result Is Nothing Then
                        If Not Me.CanHaveAFocus(result) Then
                            group = result
                            result = Nothing
                            result = group.Items.FindFirstFocusable()
                            If result Is Nothing Then
                                group = _groups.GetNextGroup(group)
                                done = (group Is Nothing)
                            Else
                                done = True
                            End If
                        Else
                            done = True
                        End If
                    Else
                        done = True
                    End If
                Loop
            End If
        ElseIf TypeOf (target) Is ExplorerBarGroup Then
            ' From a group, forward enters that group's first focusable item if the group is
            ' expanded, and backward enters the previous group's last focusable item. With groups
            ' A (expanded, focusable items a1 and a2) and B: forward from A gives a1, backward
            ' from B gives a2, and backward from A gives Nothing.
            Dim group As ExplorerBarGroup = target
            If backward Then
                group = _groups.GetPreviousGroup(group)
                If Not group Is Nothing Then
                    If group.Expanded Then result = group.Items.FindLastFocusable()
                    If result Is Nothing Then result = group
                End If
            Else
                If group.Expanded Then result = group.Items.FindFirstFocusable()
                If result Is Nothing Then result = _groups.GetNextGroup(group)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Delegates to the groups collection's search for the group that contains the item.
    ''' </summary>
    Friend Function GroupFromItem(ByVal ei As ExplorerBarItem) As ExplorerBarGroup
        Return _groups.FindGroupByItem(ei)
    End Function

    Private Function GetLinkedElement(ByVal panel As ExplorerBarPanel) As Object
        Dim element As Object = _hostPanels.Item(panel)
        If Me.IsGroupOrGroupItem(element) Then Return element
        Return Nothing
    End Function

    ''' <summary>
    ''' Arrow-key neighbour. Up (up True) inside an expanded group moves to the previous
    ''' item, and from the first item it moves to the group title. Down moves to the next item, then
    ''' to the next group.
    ''' </summary>
    Private Function GetAdjacentItem(ByVal target As Object, ByVal up As Boolean) As Object
        Dim result As Object = Nothing
        ' Without a keyboard element, Up and Down both go to the first group, whatever target is.
        If _keyItem Is Nothing Then
            result = Me.GetTabStart(False)
        ElseIf TypeOf (target) Is ExplorerBarItem Then
            Dim group As ExplorerBarGroup
            Dim item As ExplorerBarItem = target
            group = item.Group()
            ' When the group is collapsed, the item lookups are skipped, so Up returns the group
            ' itself and Down returns the next group.
            If up Then
                If group.Expanded Then result = group.Items.GetPreviousItem(item)
                If result Is Nothing Then result = group
            Else
                If group.Expanded Then result = item.Group().Items.GetNextItem(item)
                If result Is Nothing Then result = _groups.GetNextGroup(group)
            End If
        Else
            ' Groups and any other target fall back to the Tab rules, with up meaning backward.
            result = Me.GetTabNeighbour(target, up)
        End If
        Return result
    End Function

    Private Function IsGroupOrGroupItem(ByVal target As Object) As Boolean
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup OrElse TypeOf target Is ExplorerBarItem Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Decides what may take keyboard focus and be activated: every group, but only items for which
    ''' IsToggleOrLinkItem is True. Nothing and other objects give False. It gates activation in
    ''' ProcessNavigationKey and PerformItemClick and the hand cursor in OnMouseMove.
    ''' </summary>
    Private Function CanHaveAFocus(ByVal target As Object) As Boolean
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup Then
                Return True
            End If
            If TypeOf target Is ExplorerBarItem Then
                Return CType(target, ExplorerBarItem).IsToggleOrLinkItem()
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The hit area depends on the type: a group counts only its title, an item its own bounds.
    ''' OnMouseUp uses this to confirm that the button was released over the element that was
    ''' pressed.
    ''' </summary>
    Private Function HitTestElement(ByVal target As Object, ByVal pt As Point) As Boolean
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup Then
                Return CType(target, ExplorerBarGroup).IsPointInTitle(pt)
            End If
            If TypeOf target Is ExplorerBarItem Then
                Return CType(target, ExplorerBarItem).ContainsPoint(pt)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the first group, in collection order, whose title contains the point, or Nothing.
    ''' Group bodies are not tested here.
    ''' </summary>
    Private Function GroupFromPoint(ByVal pt As Point) As ExplorerBarGroup
        Dim eg As ExplorerBarGroup
        Dim result As ExplorerBarGroup = Nothing
        For Each eg In _groups
            If eg.IsPointInTitle(pt) Then
                result = eg
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Only items of expanded groups can be hit, so a point over a collapsed group's hidden items
    ''' finds nothing. The inner Exit For ends only the item loop, and the check after it stops the
    ''' group loop at the first match.
    ''' </summary>
    Private Function ItemFromPoint(ByVal pt As Point) As ExplorerBarItem
        Dim result As ExplorerBarItem = Nothing
        For Each eg As ExplorerBarGroup In _groups
            For Each ei As ExplorerBarItem In eg.Items
                If eg.Expanded AndAlso ei.ContainsPoint(pt) Then
                    result = ei
                    Exit For
                End If
            Next
            If Not result Is Nothing Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Entry point for keys forwarded with a focus panel. Tab and Shift+Tab move the focus cue to
    ''' the computed target and report the key handled. With no target, the cue is removed from the
    ''' keyboard element and False is returned, leaving the key to the caller. _keyItem itself is
    ''' not assigned here.
    ''' </summary>
    Friend Function ProcessNavigationKey(ByVal panel As ExplorerBarPanel, ByVal vKeys As System.Windows.Forms.Keys) As Boolean
        _focusSource = FocusSource.Keyboard
        Dim handled As Boolean = False
        ' The comparison is exact, so Tab combined with Ctrl or Alt does not count as Tab and
        ' falls through to the activation branch below.
        If vKeys = Keys.Tab OrElse vKeys = (Keys.Tab Or Keys.Shift) Then
            Dim target As Object = Me.GetTabTarget(panel, (vKeys And Keys.Shift) = Keys.Shift)
            If Not target Is Nothing Then
                Me.ShowFocusFor(target, True)
                handled = True
            ElseIf Not _keyItem Is Nothing Then
                Me.ShowFocusFor(_keyItem, False)
            End If
            If _focusSource <> FocusSource.Keyboard Then
                _focusSource = FocusSource.Keyboard
                Invalidate()
            End If
        Else
            ' Any non-Tab key that reaches this method activates the keyboard element, provided
            ' that element can take focus. Otherwise nothing happens and False is returned.
            If Not _keyItem Is Nothing AndAlso Me.CanHaveAFocus(_keyItem) Then
                Me.PerformItemClick()
                handled = True
            End If
        End If
        Return handled
    End Function

    ''' <summary>
    ''' Tab, Return and the four arrows are claimed as input keys so they reach this control's key
    ''' handling instead of dialog navigation. keyData includes modifiers, so Shift+Tab does not
    ''' match here and is left to the base rule.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim result As Boolean = False
        Select Case keyData
            Case Keys.Tab, Keys.Return, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                result = True
            Case Else
                result = MyBase.IsInputKey(keyData)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' GetAsyncKeyState sets its high bit while the key is down; its low bit, set when the key
    ''' was pressed since the previous query, does not count.
    ''' </summary>
    Private Function IsKeyPressed(ByVal vKey As System.Windows.Forms.Keys) As Boolean
        Return (GetAsyncKeyState(CInt(vKey)) And &H8000) <> 0
    End Function

    ''' <summary>
    ''' Both candidate widths are passed so a group can be measured for either scrollbar state in
    ''' one pass. With a 200-pixel-wide control and a 19-pixel bar, the widths are 200 without the
    ''' bar and 181 with it.
    ''' </summary>
    Private Function CreateMeasureParams(ByVal g As System.Drawing.Graphics) As MeasureItemParams
        Dim widthWithoutScroll As Integer = Me.Size.Width
        Dim widthWithScroll As Integer = Me.Size.Width - VScrollBar.Width
        Return New MeasureItemParams(g, Me.Font, widthWithoutScroll, widthWithScroll, _drawGroupsBackground)
    End Function


    Friend ReadOnly Property HoveredElement() As Object
        Get
            Return _hoveredElement
        End Get
    End Property

    ''' <summary>
    ''' Changing Multiline relayouts the groups; setting the same value does nothing.
    ''' </summary>
    <Category("ExplorerBar"), DefaultValue(True), Description("Enable/Disable text multiline drawing of items on groups.")> _
    Public Property Multiline() As Boolean
        Get
            Return _multiline
        End Get
        Set(ByVal Value As Boolean)
            If Not Value.Equals(_multiline) Then
                _multiline = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Groups are scanned in order, and within a group the title is tested before the items,
    ''' including items of collapsed groups. The first match receives Focused and a click event with
    ''' no button and the cursor's current client position. A mnemonic raises the group click
    ''' without expanding or collapsing the group. With no match, the base mnemonic handling runs.
    ''' </summary>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Dim handled As Boolean = False
        For Each group As ExplorerBarGroup In _groups
            If group.ContainsMnemonic(charCode) Then
                group.Focused = True
                Using e As New GroupClickEventArgs(group, MouseButtons.None, Me.PointToClient(Cursor.Position))
                    Call OnGroupClick(e)
                End Using
                handled = True
                Exit For
            End If
            For Each item As ExplorerBarItem In group.Items
                If item.ContainsMnemonic(charCode) Then
                    item.Focused = True
                    Using e As New ItemClickEventArgs(item, MouseButtons.None, Me.PointToClient(Cursor.Position))
                        Call OnItemClick(e)
                    End Using
                    handled = True
                    Exit For
                End If
            Next
            If handled Then Exit For
        Next

        If handled Then
            Return True
        End If

        Return MyBase.ProcessMnemonic(charCode)
    End Function

    ''' <summary>
    ''' Reports whether the last focus change was recorded as keyboard-driven.
    ''' </summary>
    Friend Function IsKeyboardFocusActive() As Boolean
        Return _focusSource = FocusSource.Keyboard
    End Function


    ''' <summary>
    ''' Keyboard activation uses no mouse button and the current cursor position in client
    ''' coordinates.
    ''' </summary>
    Private Sub PerformItemClick()
        Dim pt As Point = Me.PointToClient(Cursor.Position)
        Call PerformItemClick(MouseButtons.None, pt)
    End Sub

    ''' <summary>
    ''' Acts on _keyItem, not on a hit-tested element. A group is toggled with animation for no
    ''' button or the left button, and its group click is raised for any button, so a right click
    ''' raises GroupClick without toggling. An item raises ItemClick. Items that cannot take focus
    ''' raise nothing.
    ''' </summary>
    Private Sub PerformItemClick(ByVal button As System.Windows.Forms.MouseButtons, ByVal clickPoint As Point)
        If Not _keyItem Is Nothing Then
            If Me.CanHaveAFocus(_keyItem) Then
                If TypeOf _keyItem Is ExplorerBarGroup Then
                    If button = MouseButtons.None OrElse button = MouseButtons.Left Then
                        If Me.CanHaveAFocus((_keyItem)) Then
                            Dim group As ExplorerBarGroup = _keyItem
                            Call Me.AnimateGroupToggle(group)
                        End If
                    End If
                    Using args As New GroupClickEventArgs(_keyItem, button, clickPoint)
                        Call OnGroupClick(args)
                    End Using
                Else
                    Using args As New ItemClickEventArgs(_keyItem, button, clickPoint)
                        Call OnItemClick(args)
                    End Using
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the same value as the initial _gradientColor and the DefaultValue of GradientColor.
    ''' </summary>
    <Description("Gets the default gradient color.")> _
    Public Shared ReadOnly Property DefaultGradientColor() As Color
        Get
            Return Color.FromKnownColor(KnownColor.ControlLightLight)
        End Get
    End Property

    ''' <summary>
    ''' With no BackgroundImage, fills the rectangle with a linear gradient from BackColor to
    ''' GradientColor. When gradients are off, both ends are BackColor, giving a flat fill through
    ''' the same brush. The width check keeps an empty rectangle away from LinearGradientBrush,
    ''' which rejects one.
    ''' </summary>
    Private Sub PaintCommonBackground(ByVal g As System.Drawing.Graphics, ByVal r As System.Drawing.Rectangle)
        If Me.BackgroundImage Is Nothing AndAlso r.Width > 0 Then
            Dim startColor As Color = Me.BackColor
            Dim endColor As Color = IIf(_gradientEnabled, _gradientColor, Me.BackColor)
            Using brush As New LinearGradientBrush(r, startColor, endColor, _gradientMode)
                g.FillRectangle(brush, r)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Draws a white outline one pixel outside the fill area, with each corner cut by 2 pixels.
    ''' With sideMargin 4, top 4, a 200-wide rectangle and height 100, the outline runs from x 3 to
    ''' 196 and from y 3 to 104.
    ''' </summary>
    Private Sub PaintGroupBorder(ByVal g As Graphics, ByVal r As Rectangle, ByVal top As Integer, ByVal height As Integer, ByVal sideMargin As Integer)
        Dim visibleHeight As Integer = height
        If visibleHeight > r.Height Then visibleHeight = r.Height
        Dim fill As New Rectangle(sideMargin, top, r.Width - sideMargin * 2, height)
        Using brush As Brush = New SolidBrush(Color.Transparent)
            g.FillRectangle(brush, fill)
        End Using
        Dim lineLeft As Integer = sideMargin - 1
        Dim lineTop As Integer = top - 1
        Dim lineRight As Integer = lineLeft + r.Width - sideMargin * 2 + 1
        Dim lineBottom As Integer = lineTop + height + 1
        Using path As New GraphicsPath
            path.AddLine(lineLeft, lineTop + 2, lineLeft + 2, lineTop)
            path.AddLine(lineLeft + 2, lineTop, lineRight - 2, lineTop)
            path.AddLine(lineRight - 2, lineTop, lineRight, lineTop + 2)
            path.AddLine(lineRight, lineTop + 2, lineRight, lineBottom - 2)
            path.AddLine(lineRight, lineBottom - 2, lineRight - 2, lineBottom)
            path.AddLine(lineRight - 2, lineBottom, lineLeft + 2, lineBottom)
            path.AddLine(lineLeft + 2, lineBottom, lineLeft, lineBottom - 2)
            path.CloseFigure()
            g.DrawPath(Pens.White, path)
        End Using
    End Sub


    ''' <summary>
    ''' Rebuilds the processed background of each group that has a source image, then repaints. It
    ''' is called on handle creation, on system colour changes and when DrawGroupsBackground is set.
    ''' </summary>
    Private Sub ReloadAllGroupsBackgroundImage()
        For Each group As ExplorerBarGroup In _groups
            If Not group.BackgroundImage Is Nothing Then
                Call ProcessGroupBackgroundImage(group)
            End If
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' ShowFocusFor, ShowMouseDownFor and ShowMouseOverFor set one state flag on a group or an item
    ''' and ignore Nothing or any other object. They change flags only, not the tracking fields of
    ''' this class.
    ''' </summary>
    Private Sub ShowFocusFor(ByVal target As Object, ByVal value As Boolean)
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup Then
                Dim group As ExplorerBarGroup = target
                group.Focused = value
            ElseIf TypeOf target Is ExplorerBarItem Then
                Dim item As ExplorerBarItem = target
                item.Focused = value
            End If
        End If
    End Sub

    Private Sub ShowMouseDownFor(ByVal target As Object, ByVal value As Boolean)
        If Not (target Is Nothing) Then
            If TypeOf target Is ExplorerBarGroup Then
                Dim group As ExplorerBarGroup = target
                group.MouseDown = value
            ElseIf TypeOf target Is ExplorerBarItem Then
                Dim item As ExplorerBarItem = target
                item.MouseDown = value
            End If
        End If
    End Sub

    Private Sub ShowMouseOverFor(ByVal target As Object, ByVal value As Boolean)
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup Then
                Dim group As ExplorerBarGroup = target
                group.MouseOver = value
            ElseIf TypeOf target Is ExplorerBarItem Then
                Dim item As ExplorerBarItem = target
                item.MouseOver = value
            End If
        End If
    End Sub


    ''' <summary>
    ''' Animates an expand or collapse in place. startHeight is the starting height and endHeight
    ''' the target height, both taken for the current scrollbar state. The loop repaints
    ''' synchronously on the UI thread, so input waits until the animation ends.
    ''' </summary>
    Friend Sub AnimateGroupToggle(ByVal group As ExplorerBarGroup)
        ' While the control is being disposed, no toggle, animation or repaint is attempted.
        If Me.Disposing Then Exit Sub
        ' The heights are taken for the scrollbar state before the toggle, even if the new state
        ' later changes the bar's visibility.
        Dim scrollBarShown As Boolean = VScrollBar.Visible
        Dim acceleration As Double = 0
        Dim startHeight As Integer = 0
        Dim endHeight As Integer = 0
        If group.Expanded Then
            If scrollBarShown Then
                startHeight = group.GetHeightWithScroll()
            Else
                startHeight = group.GetHeightWithoutScroll()
            End If
            If scrollBarShown Then
                endHeight = group.GetCollapsedHeightWithScroll()
            Else
                endHeight = group.GetCollapsedHeight()
            End If
            group.SetExpandedState(False)
        Else
            If scrollBarShown Then
                startHeight = group.GetCollapsedHeightWithScroll()
            Else
                startHeight = group.GetCollapsedHeight()
            End If
            group.SetExpandedState(True)
            If scrollBarShown Then
                endHeight = group.GetHeightWithScroll()
            Else
                endHeight = group.GetHeightWithoutScroll()
            End If
        End If
        ' acceleration is +1 when growing, -1 when shrinking and 0 when both heights match. At 0
        ' the step stays 0 and the loop never runs, because currentHeight already equals endHeight.
        acceleration = Math.Sign(endHeight - startHeight)

        ' CalculateVirtualSize runs after the state flip, so the scroll range and bar visibility
        ' already reflect the new state before the first frame.
        CalculateVirtualSize()
        ' Without both flags, the toggle has already been applied, and only the final repaint
        ' below runs.
        If group.AnimateGroup Then
            If _animateGroups Then
                If Not (_buffer Is Nothing) Then
                    _buffer.Dispose()
                    _buffer = Nothing
                End If
                ' The buffer is as wide as the client area and as tall as the larger of the two
                ' heights, so every frame fits. Any buffer left from an earlier run is disposed
                ' first.
                If (startHeight > endHeight) Then
                    _buffer = New Bitmap(ClientRectangle.Width, startHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Else
                    _buffer = New Bitmap(Me.ClientRectangle.Width, endHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                End If
                ' The first flag marks expanding and the second collapsing; both are cleared after
                ' the loop.
                group.SetAnimationState(acceleration > 0, acceleration < 0)

                Dim alpha, stepSize, currentHeight As Integer
                currentHeight = startHeight
                stepSize = CInt(acceleration)
                ' The first step grows with the item count and takes the sign of the direction: 1
                ' for up to 3 items, 3 for 6 items, 10 for 20 items.
                stepSize = stepSize * Math.Max(1, group.Items.Count \ 2)
                alpha = 255
                ' Worked example for expanding from 20 to 100 with 6 items: currentHeight goes 23, 27,
                ' 32, and so on. Alpha goes 255*3\80 = 9, then 255*7\80 = 22. The offset
                ' currentHeight - endHeight climbs from -77 toward 0.
                Do While currentHeight <> endHeight
                    currentHeight = currentHeight + stepSize
                    If (acceleration > 0) Then
                        alpha = 255 * (currentHeight - startHeight) \ (endHeight - startHeight)
                        group.SetPositionAndAlpha(currentHeight - endHeight, alpha)
                    Else
                        ' When collapsing, alpha falls toward 0 and the offset
                        ' currentHeight - startHeight falls from 0 to -(startHeight - endHeight).
                        alpha = 255 * (currentHeight - endHeight) \ (startHeight - endHeight)
                        group.SetPositionAndAlpha(currentHeight - startHeight, alpha)
                    End If
                    Invalidate()
                    Update()
                    ' The step grows by the rounded value of acceleration, and acceleration is
                    ' multiplied by 1.25 each frame, so the motion speeds up.
                    stepSize = stepSize + CInt(acceleration)
                    'Acceleration of animation.
                    acceleration = acceleration * 1.25
                    ' The step is clipped so that currentHeight lands exactly on endHeight. Without
                    ' this, the currentHeight <> endHeight test could be stepped over and the loop
                    ' would never end.
                    If acceleration > 0 Then
                        If currentHeight + stepSize > endHeight Then
                            stepSize = endHeight - currentHeight
                        End If
                    Else
                        If currentHeight + stepSize < endHeight Then
                            stepSize = endHeight - currentHeight
                        End If
                    End If
                    'End of animation acceleration.
                Loop
                ' Clearing the animation state and disposing the buffer returns painting to
                ' normal, and OnPaint then receives Nothing for the buffer.
                group.SetAnimationState(False, False)
                _buffer.Dispose()
                _buffer = Nothing
            End If
        End If
        ' This repaint runs in every case and is the only visible update when animation is off.
        Invalidate()
        Update()
    End Sub

    ''' <summary>
    ''' Returns Nothing while disposing, when called from a thread other than the one owning the
    ''' handle, or before the handle exists; callers then skip measuring. A Using block on Nothing
    ''' is allowed and disposes nothing.
    ''' </summary>
    Private Function NewGraphics() As Graphics
        If Not Me.Disposing AndAlso Not Me.InvokeRequired AndAlso Me.IsHandleCreated Then
            Return Graphics.FromHwnd(Me.Handle)
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Runs from the Disposed handler. It drops both panel maps, the tracked elements, the groups
    ''' collection, the animation buffer and the message filter, leaving those fields Nothing.
    ''' RecalculateLayout and CalculateVirtualSize test _groups for that case.
    ''' </summary>
    Private Sub CleanResource()
        If Not (_panelOwners Is Nothing) Then
            _panelOwners.Clear()
            _panelOwners = Nothing
        End If
        If Not (_hostPanels Is Nothing) Then
            _hostPanels.Clear()
            _hostPanels = Nothing
        End If
        If Not (_keyItem Is Nothing) Then _keyItem = Nothing
        If Not (_hoveredElement Is Nothing) Then _hoveredElement = Nothing
        If Not (_pressedElement Is Nothing) Then _pressedElement = Nothing
        If Not (_groups Is Nothing) Then
            _groups.Dispose()
            _groups = Nothing
        End If
        If Not (_buffer Is Nothing) Then
            _buffer.Dispose()
            _buffer = Nothing
        End If
        If Not (_autoScroller Is Nothing) Then
            _autoScroller.Dispose()
            _autoScroller = Nothing
        End If
    End Sub

    ''' <summary>
    ''' group.Top is compared with the scroll position, so it is a content coordinate, and
    ''' Integer.MinValue means the group has no position yet. sb is 0 when the bar is hidden or
    ''' group is Nothing, and AndAlso then keeps group.Top from being read. Example: client height
    ''' 200, position 50, group top 300 and height 80. 380 exceeds 250 and the group fits, so the
    ''' position becomes 180.
    ''' </summary>
    Friend Sub ScrollGroupIntoView(ByVal group As ExplorerBarGroup)
        ' Questo metodo dovr? contrallore se il gruppo ? visibile 
        ' nella sua interezza allora non fa nello caso no compir un scroll 
        ' della scrollbar verticale.
        If Me.Disposing Then Exit Sub

        Dim sb As Integer
        If VScrollBar.Visible AndAlso Not group Is Nothing Then
            sb = 1
        Else
            sb = 0
        End If

        If sb <> 0 AndAlso group.Top <> Integer.MinValue Then
            If group.Top < VScrollBar.Position Then
                VScrollBar.Position = group.Top - _groupsVerticalMargin
                Invalidate()
            ElseIf group.Top + group.GetHeightWithScroll() > Me.ClientRectangle.Height + VScrollBar.Position Then
                If group.GetHeightWithScroll() < Me.ClientRectangle.Height Then
                    VScrollBar.Position = (group.Top + group.GetHeightWithScroll()) - Me.ClientRectangle.Height
                    Invalidate()
                Else
                    VScrollBar.Position = group.Top - _groupsVerticalMargin
                    Invalidate()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Here item.Top is compared with 0 and the client height, so it is relative to the visible
    ''' area, and the position moves by the overshoot. Example: client height 200, item top 190 and
    ''' height 30 raise the position by 20, while an item at -15 lowers it by 15.
    ''' </summary>
    Friend Sub ScrollItemIntoView(ByVal item As ExplorerBarItem)
        ' Questo metodo dovr? contrallare che l'oggetto sia visibile 
        ' nella sua interezza allora non fa nello caso no compir un scroll della 
        ' scrollbar verticale.
        If Me.Disposing Then Exit Sub

        Dim scrollBarShown As Boolean = VScrollBar.Visible
        Dim sb As Integer = 0
        If scrollBarShown AndAlso Not item Is Nothing Then sb = sb Or 1

        If sb <> 0 AndAlso item.Top <> Integer.MinValue Then
            If item.Top < 0 Then
                VScrollBar.Position = VScrollBar.Position + item.Top
                Invalidate()
            ElseIf item.Top + item.HeightWithScroll > Me.ClientRectangle.Height Then
                VScrollBar.Position = VScrollBar.Position + ((item.Top + item.HeightWithScroll) - Me.ClientRectangle.Height)
                Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called when a hidden host panel gets focus. Shift, read from the live keyboard state,
    ''' chooses backward movement. A group or item owner restarts navigation from the first or last
    ''' element.
    ''' </summary>
    Friend Sub HandleHostFocus(ByVal panel As ExplorerBarPanel)
        If Me.Disposing Then Exit Sub
        Dim nextTarget As Object = Nothing
        Dim owner As Object = _panelOwners.Item(panel)
        If Not owner Is Nothing Then
            ' Focus reaching the control's own panel changes nothing here.
            If Not owner Is Me Then
                If Me.IsGroupOrGroupItem(owner) Then
                    ' The old keyboard element loses its cue and is forgotten before navigation
                    ' restarts.
                    If Not _keyItem Is Nothing Then
                        Call ShowFocusFor(_keyItem, False)
                        _keyItem = Nothing
                    End If
                    nextTarget = Me.GetTabStart(Me.IsKeyPressed(Keys.ShiftKey))
                Else
                    nextTarget = Me.GetAdjacentItem(owner, Me.IsKeyPressed(Keys.ShiftKey))
                End If
                ' This path stores the new target in _keyItem, unlike ProcessNavigationKey.
                If Not nextTarget Is Nothing Then
                    _keyItem = nextTarget
                    Call ShowFocusFor(_keyItem, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only Up and Down are handled. The target gets the focus cue, while _keyItem is left as it is
    ''' here.
    ''' </summary>
    Friend Sub HandleHostKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim target As Object = Nothing
        Select Case e.KeyCode
            Case Keys.Up
                target = Me.GetAdjacentItem(_keyItem, True)
            Case Keys.Down
                target = Me.GetAdjacentItem(_keyItem, False)
        End Select
        If Not target Is Nothing Then
            Call ShowFocusFor(target, True)
        End If
    End Sub

    ''' <summary>
    ''' Works on a clone so MakeTransparent does not alter the group's own image. When
    ''' BackgroundImageTransparent is set, the colour of the top-left pixel becomes transparent
    ''' throughout the copy. A group without a source image gets Nothing as its processed image.
    ''' </summary>
    Friend Sub ProcessGroupBackgroundImage(ByVal group As ExplorerBarGroup)
        If Me.Disposing Then Exit Sub
        Dim bg As System.Drawing.Bitmap = Nothing
        If Not group.BackgroundImage Is Nothing Then
            ' Decompressione del immagine di sfondo del gruppo.
            bg = CType((group.BackgroundImage.Clone()), System.Drawing.Bitmap)
            If group.BackgroundImageTransparent Then
                bg.MakeTransparent(bg.GetPixel(0, 0))
            End If
        End If
        group.ProcessedBackgroundImage = bg
        Call Invalidate()
    End Sub

    Friend Sub RequestRedraw()
        If Me.Disposing Then Exit Sub
        Invalidate()
    End Sub

    ''' <summary>
    ''' Drops any hovered, pressed or keyboard reference to the group so later mouse and key
    ''' handling cannot reach it through those fields, then recomputes the layout.
    ''' </summary>
    Friend Sub ClearGroupReferences(ByVal group As ExplorerBarGroup)
        If Me.Disposing Then Exit Sub
        If _hoveredElement Is group Then
            _hoveredElement = Nothing
        End If
        If _pressedElement Is group Then
            _pressedElement = Nothing
        End If
        If _keyItem Is group Then
            _keyItem = Nothing
        End If
        RecalculateLayout()
    End Sub

    ''' <summary>
    ''' Measures the groups with one shared parameter object, then recomputes the virtual height.
    ''' Without a Graphics, measuring is skipped, but CalculateVirtualSize still runs on the
    ''' previous measurements.
    ''' </summary>
    Friend Sub RecalculateLayout()
        If Not _groups Is Nothing Then
            Using g As System.Drawing.Graphics = NewGraphics()
                If Not g Is Nothing Then
                    Using measureParams As MeasureItemParams = CreateMeasureParams(g)
                        For Each group As ExplorerBarGroup In _groups
                            group.Measure(measureParams)
                        Next
                    End Using
                End If
            End Using
        End If
        CalculateVirtualSize()
    End Sub

    ''' <summary>
    ''' Remeasures only the group that holds the item. If no Graphics is available or no group holds
    ''' the item, nothing is done, not even the virtual-size update.
    ''' </summary>
    Friend Sub UpdateItemLayout(ByVal item As ExplorerBarItem)
        Using g As System.Drawing.Graphics = NewGraphics()
            If Not g Is Nothing Then
                Dim group As ExplorerBarGroup = _groups.FindGroupByItem(item)
                If Not group Is Nothing Then
                    Using measureParams As MeasureItemParams = CreateMeasureParams(g)
                        group.Measure(measureParams)
                    End Using
                    CalculateVirtualSize()
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' SetSelectedTarget, SetPressedTarget and SetHoveredTarget follow one pattern. The previous
    ''' element loses its flag unless it is the new target, and the field takes the new target,
    ''' which may be Nothing. They do not set the flag on the new target, and all three do nothing
    ''' while disposing.
    ''' </summary>
    Friend Sub SetSelectedTarget(ByVal target As Object)
        If Not Me.Disposing Then
            If Not _keyItem Is Nothing Then
                If _keyItem IsNot target Then
                    Me.ShowFocusFor(_keyItem, False)
                End If
            End If
            _keyItem = target
        End If
    End Sub

    Friend Sub SetPressedTarget(ByVal target As Object)
        If Not Me.Disposing Then
            If (Not _pressedElement Is Nothing) AndAlso (_pressedElement IsNot target) Then
                Me.ShowMouseDownFor(_pressedElement, False)
            End If
            _pressedElement = target
        End If
    End Sub

    Friend Sub SetHoveredTarget(ByVal target As Object)
        If Me.Disposing Then Exit Sub
        If Not _hoveredElement Is Nothing Then
            If _hoveredElement IsNot target Then
                Me.ShowMouseOverFor(_hoveredElement, False)
            End If
        End If
        _hoveredElement = target
    End Sub

    ''' <summary>
    ''' The whole control is invalidated; the item argument does not narrow the area.
    ''' </summary>
    Friend Sub InvalidateItem(ByVal item As ExplorerBarItem)
        If Me.Disposing Then Exit Sub
        Invalidate()
    End Sub

    ''' <summary>
    ''' Same clean-up as ClearGroupReferences, applied to an item.
    ''' </summary>
    Friend Sub ClearItemReferences(ByVal item As ExplorerBarItem)
        If Me.Disposing Then Exit Sub

        If _hoveredElement Is item Then
            _hoveredElement = Nothing
        End If
        If _pressedElement Is item Then
            _pressedElement = Nothing
        End If
        If _keyItem Is item Then
            _keyItem = Nothing
        End If
        RecalculateLayout()
    End Sub

    Friend Sub RequestLayoutUpdate()
        If Me.Disposing Then Exit Sub
        RecalculateLayout()
    End Sub

    ''' <summary>
    ''' The scrollbar colour follows BackColor, lightened twice.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        VScrollBar.BackColor = ControlPaint.Light(ControlPaint.LightLight(Me.BackColor))
        Invalidate()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        License.ReviewLicense()
    End Sub

    ''' <summary>
    ''' Routes through OnSizeChanged so the groups are remeasured with the new font.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        Call OnSizeChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' When Tab is held as focus arrives, the arrival is marked as keyboard-driven. With groups
    ''' present, holding Shift focuses the last group and otherwise the first; with no groups, no
    ''' cue is shown.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        If Me.IsKeyPressed(Keys.Tab) Then
            _focusSource = FocusSource.Keyboard
        Else
            _focusSource = FocusSource.None
        End If
        If _groups.Count > 0 Then
            ' Si conincide la creazione del control
            ' con un Tab verso indietro allora lo stato
            ' viene impostato sul ultimo item attivato
            ' altrimenti verr? impostato il primo item
            ' dal alto verso il basso.
            If Me.IsKeyPressed(Keys.ShiftKey) Then
                _groups.Item(_groups.Count - 1).Focused = True
            Else
                _groups.Item(0).Focused = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The group's own OnClick runs before GroupClick subscribers. An override must call this
    ''' method to keep both.
    ''' </summary>
    Protected Overridable Overloads Sub OnGroupClick(ByVal e As GroupClickEventArgs)
        e.Group.OnClick(e)
        RaiseEvent GroupClick(Me, e)
    End Sub

    ''' <summary>
    ''' Before the handle exists, NewGraphics gives Nothing and measuring is skipped. The first full
    ''' measure therefore happens here through OnSizeChanged, followed by processing of the group
    ''' background images.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(EventArgs.Empty)
        Call ReloadAllGroupsBackgroundImage()
    End Sub

    ''' <summary>
    ''' Same order for items: the item's RaiseClick runs first, then ItemClick.
    ''' </summary>
    Protected Overridable Overloads Sub OnItemClick(ByVal e As ItemClickEventArgs)
        e.Item.RaiseClick(e)
        RaiseEvent ItemClick(Me, e)
    End Sub

#Region " Keyboard and mouse management method"

    ''' <summary>
    ''' Keeps the host and panel maps in step when an item's hosted control changes. The old host's
    ''' panel leaves both maps and Controls and is disposed, and the old host is hidden but stays in
    ''' Controls. A new host that is not yet a child is added with a fresh off-screen panel owned by
    ''' the item; a host already in Controls gets no panel.
    ''' </summary>
    Friend Sub ReplaceItemHost(ByVal item As ExplorerBarItem, ByVal oldHost As System.Windows.Forms.Control, ByVal newHost As System.Windows.Forms.Control)
        Dim panel As ExplorerBarPanel = Nothing
        If Not oldHost Is Nothing Then
            If _hostPanels.ContainsKey(oldHost) Then
                panel = CType(_hostPanels.Item(oldHost), ExplorerBarPanel)
                _panelOwners.Remove(panel)
                Controls.Remove(panel)
                _hostPanels.Remove(oldHost)
                panel.Dispose()
                panel = Nothing
            End If
            oldHost.Visible = False
        End If

        If Not newHost Is Nothing Then
            If Not Me.Controls.Contains(newHost) Then
                Controls.Add(newHost)
                panel = New ExplorerBarPanel(Me)
                panel.Left = -(panel.Width * 2)
                panel.Top = -(panel.Height * 2)
                _hostPanels.Add(newHost, panel)
                _panelOwners.Add(panel, item)
                Controls.Add(panel)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Group titles are tested before items. The hit element gets MouseOver and MouseDown. On empty
    ''' space, the hover flag of the last hovered element is cleared, though _hoveredElement keeps
    ''' its value here. _pressedElement is not assigned in this method.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        Dim mousePoint As New Point(e.X, e.Y)
        Dim group As ExplorerBarGroup = Me.GroupFromPoint(mousePoint)
        If Not group Is Nothing Then
            group.MouseOver = True
            group.MouseDown = True
        Else
            Dim item As ExplorerBarItem = Me.ItemFromPoint(mousePoint)
            If Not item Is Nothing Then
                item.MouseOver = True
                item.MouseDown = True
            ElseIf Not (_hoveredElement Is Nothing) Then
                If TypeOf _hoveredElement Is ExplorerBarGroup Then
                    CType(_hoveredElement, ExplorerBarGroup).MouseOver = False
                ElseIf TypeOf _hoveredElement Is ExplorerBarItem Then
                    CType(_hoveredElement, ExplorerBarItem).MouseOver = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaving the control clears the hover flag and forgets the hovered element.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        If Not (_hoveredElement Is Nothing) Then
            If TypeOf _hoveredElement Is ExplorerBarGroup Then
                CType(_hoveredElement, ExplorerBarGroup).MouseOver = False
            ElseIf TypeOf _hoveredElement Is ExplorerBarItem Then
                CType(_hoveredElement, ExplorerBarItem).MouseOver = False
            End If
            _hoveredElement = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Hover tracking runs only with no button held and only after the cursor has moved on screen.
    ''' Titles win over items, and the tooltip follows the element. Empty space clears the hovered
    ''' element and the tooltip. The cursor shape is then taken from _hoveredElement rather than
    ''' from the local hit result.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        If e.Button = MouseButtons.None Then
            If Cursor.Position <> _lastCursorPosition Then
                Dim mousePoint As New Point(e.X, e.Y)
                Dim group As ExplorerBarGroup = Me.GroupFromPoint(mousePoint)
                If Not (group Is Nothing) Then
                    group.MouseOver = True
                    Me.SetToolTip(group.ToolTipText)
                Else
                    Dim item As ExplorerBarItem = Me.ItemFromPoint(mousePoint)
                    If Not item Is Nothing Then
                        item.MouseOver = True
                        Me.SetToolTip(item.ToolTipText)
                    Else
                        Call SetHoveredTarget(Nothing)
                        Me.SetToolTip("")
                    End If
                End If
            End If
            If Not _hoveredElement Is Nothing AndAlso Me.CanHaveAFocus(_hoveredElement) Then
                Cursor = Cursors.Hand
            Else
                Cursor = Cursors.Default
            End If
            _lastCursorPosition = Cursor.Position
        End If
    End Sub

    ''' <summary>
    ''' Each wheel event scrolls by one LargeChange whatever the size of the delta, upward for a
    ''' positive delta, clamped to the range. Example: with LargeChange 71 at position 50, wheel up
    ''' gives 50 - 71 = -21, which is clamped to Minimum.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If VScrollBar.Visible Then
            Dim delta As Integer = 0
            If e.Delta > 0 Then
                delta = VScrollBar.LargeChange
            Else
                delta = VScrollBar.LargeChange * (-1)
            End If
            If delta <> 0 Then
                Dim position As Integer = VScrollBar.Position - delta
                If position < VScrollBar.Minimum Then
                    position = VScrollBar.Minimum
                ElseIf position >= VScrollBar.Maximum Then
                    position = VScrollBar.Maximum
                End If
                VScrollBar.Position = position
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click counts only when the button is released over the element that was pressed. That
    ''' element then gets the focus cue and PerformItemClick runs, acting on _keyItem rather than
    ''' _pressedElement. A release elsewhere calls the base OnClick. The pressed flag and field are
    ''' cleared after every release.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        Dim mousePoint As New Point(e.X, e.Y)
        Dim clicked As Boolean = False
        If Not _pressedElement Is Nothing Then
            If Me.HitTestElement(_pressedElement, mousePoint) Then
                Call ShowFocusFor(_pressedElement, True)
                Call PerformItemClick(e.Button, mousePoint)
                clicked = True
            End If
        End If
        If Not clicked Then
            MyBase.OnClick(EventArgs.Empty)
        End If
        If Not (_pressedElement Is Nothing) Then
            Call ShowMouseDownFor(_pressedElement, False)
            _pressedElement = Nothing
        End If
    End Sub


    ''' <summary>
    ''' The background covers the client area minus the scrollbar when the bar shows, and drawWidth
    ''' then goes back to the full width. scrollLeft is where the bar starts, so a 200-wide client
    ''' with a 19-pixel bar gives scrollLeft 181. Groups start at the vertical margin minus the
    ''' scroll position: margin 4 at position 30 puts the first group at -26.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim scrollShowing As Boolean
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Dim clientArea As Rectangle = Me.ClientRectangle
        If VScrollBar.Visible Then clientArea.Width = clientArea.Width - VScrollBar.Width
        Call PaintCommonBackground(e.Graphics, clientArea)
        Dim drawWidth As Integer = clientArea.Width
        Dim scrollLeft As Integer = 0
        scrollShowing = False
        If VScrollBar.Visible Then
            scrollLeft = drawWidth
            drawWidth = drawWidth + VScrollBar.Width
            scrollShowing = True
        Else
            scrollLeft = drawWidth - VScrollBar.Width
        End If
        Dim top As Integer = _groupsVerticalMargin - VScrollBar.Position
        Using paintParams As New DrawParams(e.Graphics, Me.Font, drawWidth, scrollLeft, scrollShowing, _drawGroupsBackground, Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes, top, _buffer, Me.ShowFocusCues, Me.ShowKeyboardCues)
            Dim index, groupHeight As Integer
            groupHeight = 0
            top = paintParams.Top
            ' With group backgrounds off, one border is drawn around the summed heights of all
            ' groups, each followed by a margin.
            If Not _drawGroupsBackground Then
                For Each group As ExplorerBarGroup In _groups
                    If paintParams.ScrollShowing Then
                        groupHeight = groupHeight + group.GetHeightWithScroll()
                    Else
                        groupHeight = groupHeight + group.GetHeightWithoutScroll()
                    End If
                    groupHeight = groupHeight + _groupsVerticalMargin
                Next
                Call PaintGroupBorder(e.Graphics, clientArea, paintParams.Top, groupHeight, _groupsHorizontalMargin)
            End If
            top = paintParams.Top
            For index = 0 To _groups.Count - 1
                Dim group As ExplorerBarGroup = _groups.Item(index)
                If paintParams.ScrollShowing Then
                    groupHeight = group.GetHeightWithScroll()
                Else
                    groupHeight = group.GetHeightWithoutScroll()
                End If
                ' A group is drawn only if it overlaps the client height: with client height 200,
                ' a group at top 190 is drawn and one at 210 is not. Groups outside that range get
                ' SetItemsVisible(False) instead.
                If top < clientArea.Height AndAlso top + groupHeight >= 0 Then
                    group.Draw(paintParams)
                Else
                    group.SetItemsVisible(False)
                End If
                top = top + groupHeight
                top = top + _groupsVerticalMargin
                ' paintParams.Top carries the next group's top into its Draw call.
                paintParams.Top = top
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The relayout runs before the base raises SizeChanged, so subscribers see the new scroll
    ''' range.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        Call RecalculateLayout()
        MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' Visibility changes also relayout before the base raises VisibleChanged.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Call RecalculateLayout()
        MyBase.OnVisibleChanged(e)
    End Sub

#End Region

    ''' <summary>
    ''' System colour changes reprocess the background images and repaint.
    ''' </summary>
    Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
        MyBase.OnSystemColorsChanged(e)
        Call ReloadAllGroupsBackgroundImage()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Builds two totals, one from the with-scrollbar heights and one from the without-scrollbar
    ''' heights, each with one margin above and one per group, plus one more when group backgrounds
    ''' are off. The bar appears when the without-scrollbar total exceeds the client height, since
    ''' that is the layout without a bar, and the range then uses the with-scrollbar total. When the
    ''' content fits, the position resets to 0 and the bar hides.
    ''' </summary>
    Private Sub CalculateVirtualSize()
        Dim heightWithoutScroll As Integer
        Dim heightWithScroll As Integer = _groupsVerticalMargin
        If Not _groups Is Nothing AndAlso _groups.Count > 0 Then
            heightWithScroll = heightWithScroll + _groups.Count * _groupsVerticalMargin
        End If
        If Not _drawGroupsBackground Then
            heightWithScroll = heightWithScroll + _groupsVerticalMargin
        End If
        heightWithoutScroll = heightWithScroll
        If Not _groups Is Nothing AndAlso _groups.Count > 0 Then
            Dim group As ExplorerBarGroup
            For Each group In _groups
                If group.Expanded Then
                    heightWithScroll = heightWithScroll + group.GetHeightWithScroll()
                    heightWithoutScroll = heightWithoutScroll + group.GetHeightWithoutScroll()
                Else
                    heightWithScroll = heightWithScroll + group.GetCollapsedHeightWithScroll()
                    heightWithoutScroll = heightWithoutScroll + group.GetCollapsedHeight()
                End If
            Next
        End If

        If heightWithoutScroll > ClientRectangle.Height Then
            VScrollBar.Visible = True
            ' Worked example: 3 groups, margin 4, each 100 high, client height 208.
            ' heightWithScroll = 16 + 300 = 316, so Maximum = 108.
            VScrollBar.Maximum = heightWithScroll - ClientRectangle.Height
            Dim ratio As Double = heightWithScroll / ClientRectangle.Height
            If ratio > 0 Then
                ' Continuing the example: ratio = 316/208 ≈ 1.52, so LargeChange = CInt(108/1.52) = 71
                ' and SmallChange is capped at 24.
                Dim largeChange As Double = VScrollBar.Maximum / ratio

                VScrollBar.LargeChange = CInt(largeChange)
            Else
                VScrollBar.LargeChange = 1
            End If
            If VScrollBar.LargeChange > 24 Then
                VScrollBar.SmallChange = 24
            Else
                VScrollBar.SmallChange = VScrollBar.LargeChange
            End If
        Else
            VScrollBar.Position = 0
            VScrollBar.Visible = False
        End If

        ' Invalidate followed by Update repaints synchronously, so the new layout is on screen
        ' when this returns.
        Call Invalidate()
        Update()
    End Sub

#Region " Properties method"

    ''' <summary>
    ''' ToolTipComponent may be Nothing, in which case the tooltip is not set.
    ''' </summary>
    Private Sub SetToolTip(ByVal tipText As String)
        If Not ToolTipComponent Is Nothing Then ToolTipComponent.SetToolTip(Me, tipText)
    End Sub

    <Description("Gets/sets whether groups state changes are animated or not."), DefaultValue(True), Category("ExplorerBar")> _
    Public Property AnimateGroups() As Boolean
        Get
            Return _animateGroups
        End Get
        Set(ByVal Value As Boolean)
            _animateGroups = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this reprocesses backgrounds and relayouts even when the value is unchanged, since
    ''' the flag alters the virtual height and the measure parameters.
    ''' </summary>
    <Description("Gets/Sets if background title's group must be drawn. If False only Text and Button of groups will be displayed."), DefaultValue(True), Category("ExplorerBar")> _
    Public Property DrawGroupsBackground() As Boolean
        Get
            Return _drawGroupsBackground
        End Get
        Set(ByVal Value As Boolean)
            _drawGroupsBackground = Value
            ReloadAllGroupsBackgroundImage()
            RecalculateLayout()
        End Set
    End Property

    ''' <summary>
    ''' The gradient properties repaint only on a real change; GradientEnabled also forwards the
    ''' flag to the scrollbar.
    ''' </summary>
    <Description("Gets/sets the gradient background colour. Used only if GradientEnabled property is sets to True."), Category("ExplorerBar"), DefaultValue(GetType(System.Drawing.Color), "ControlLightLight")> _
    Public Property GradientColor() As Color
        Get
            Return _gradientColor
        End Get
        Set(ByVal Value As Color)
            If Not _gradientColor.Equals(Value) Then
                _gradientColor = Value
                Invalidate()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(False), Description("Enable/Disable use of background gradient colours.")> _
    Public Property GradientEnabled() As Boolean
        Get
            Return _gradientEnabled
        End Get
        Set(ByVal newValue As Boolean)
            If _gradientEnabled <> newValue Then
                _gradientEnabled = newValue
                VScrollBar.GradientEnabled = newValue
                Invalidate()
            End If
        End Set
    End Property

    <Description("Gets/sets the gradient mode used to draw control background. Used only if GradientEnabled property is sets to True."), DefaultValue(GetType(LinearGradientMode), "Horizontal"), Category("ExplorerBar")> _
    Public Property GradientMode() As LinearGradientMode
        Get
            Return _gradientMode
        End Get
        Set(ByVal newValue As LinearGradientMode)
            If _gradientMode <> newValue Then
                _gradientMode = newValue
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Content serialization makes the designer write the groups into this existing collection
    ''' rather than assign a new one.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Category("ExplorerBar"), Description("Gets the collection of groups associated with this control.")> _
    Public ReadOnly Property Groups() As ExplorerBarGroups
        Get
            Return _groups
        End Get
    End Property

    ''' <summary>
    ''' The margin properties relayout only when the value changes. ItemsHorizontalMargin goes
    ''' through RequestLayoutUpdate, which skips the work during disposal.
    ''' </summary>
    <Category("ExplorerBar"), DefaultValue(4), Description("Gets/Seta the margin between control border and groups.")> _
    Public Property GroupsHorizontalMargin() As Integer
        Get
            Return _groupsHorizontalMargin
        End Get
        Set(ByVal Value As Integer)
            If _groupsHorizontalMargin <> Value Then
                _groupsHorizontalMargin = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(4), Description("Gets/Seta the vertical margin between control border and groups.")> _
    Public Property GroupsVerticalMargin() As Integer
        Get
            Return _groupsVerticalMargin
        End Get
        Set(ByVal Value As Integer)
            If _groupsVerticalMargin <> Value Then
                _groupsVerticalMargin = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(8), Description("Gets/Sets the internal margin from border of group where item will start to draw.")> _
    Public Property ItemsHorizontalMargin() As Integer
        Get
            Return _itemsHorizontalMargin
        End Get
        Set(ByVal Value As Integer)
            If _itemsHorizontalMargin <> Value Then
                _itemsHorizontalMargin = Value
                Call RequestLayoutUpdate()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(0), Description("Gets/Sets the vertical spacing between each item of groups")> _
    Public Property ItemsVerticalMargin() As Integer
        Get
            Return _itemsVerticalMargin
        End Get
        Set(ByVal Value As Integer)
            If _itemsVerticalMargin <> Value Then
                _itemsVerticalMargin = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes VScrollBar.HeightWidth directly and relayouts when the value changes.
    ''' </summary>
    <DefaultValue(19), Description("Gets or sets the width of vertical scrollbar."), Category("NetExplorerBar")> _
    Public Property ScrollBarWidth() As Short
        Get
            Return VScrollBar.HeightWidth
        End Get
        Set(ByVal Value As Short)
            If Value <> VScrollBar.HeightWidth Then
                VScrollBar.HeightWidth = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reflects the decision made by CalculateVirtualSize.
    ''' </summary>
    <Description("Return True if vertical scrollbar is visible."), DefaultValue(19), Category("NetExplorerBar"), Browsable(False)> _
    Public ReadOnly Property ScrollBarVisible() As Boolean
        Get
            Return VScrollBar.Visible
        End Get
    End Property

    <Description("Gets/Sets the text of tooltip associate with the control."), DefaultValue(""), Category("ExplorerBar")> _
    Public Property ToolTipText() As String
        Get
            Return _toolTipText
        End Get
        Set(ByVal Value As String)
            _toolTipText = Value
        End Set
    End Property

#End Region

#Region " Event handler method"

    ''' <summary>
    ''' Resources are released after Disposed is raised, through CleanResource.
    ''' </summary>
    Private Sub HandleDisposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Call CleanResource()
    End Sub

    ''' <summary>
    ''' Every scroll event triggers a full remeasure and repaint.
    ''' </summary>
    Private Sub VScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar.Scroll
        Call RecalculateLayout()
    End Sub

#End Region

#Region " Common property/events/method that can not be used because not relevant for the current control"

    ''' <summary>
    ''' The members in this region shadow inherited ones. Events are redeclared, On methods and
    ''' setters are empty, and getters pass through to the base. All are hidden from IntelliSense,
    ''' and the properties also from the property grid. Shadows hides by name only, so code that
    ''' holds the control as a base type still reaches the inherited members.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event AutoSizeChanged As AutoSizeChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnAutoSizeChanged(ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' With no Return statement, these functions give the type's default: the zero enum value here,
    ''' Point.Empty for ScrollToControl, and False for the Boolean ones.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetAutoSizeMode() As AutoSizeMode
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetAutoSizeMode(ByVal mode As AutoSizeMode)
    End Sub


    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoSizeMode() As AutoSizeMode
        Get
            Return MyBase.AutoSizeMode
        End Get
        Set(ByVal Value As AutoSizeMode)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Event BindingContextChanged As BindingContextChangedEventHandler


    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnBindingContextChanged(ByVal e As EventArgs)
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property BindingContext() As System.Windows.Forms.BindingContext
        Get
            Return MyBase.BindingContext
        End Get
        Set(ByVal Value As System.Windows.Forms.BindingContext)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property DataBindings() As System.Windows.Forms.ControlBindingsCollection
        Get
            Return MyBase.DataBindings
        End Get
        Set(ByVal Value As System.Windows.Forms.ControlBindingsCollection)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ResetBindings()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Event ForeColorChanged As AutoSizeChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnForeColorChanged(ByVal e As EventArgs)
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnMarginChanged(ByVal e As EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Protected Shadows ReadOnly Property DefaultMargin() As System.Windows.Forms.Padding
        Get
            Return MyBase.DefaultMargin
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property Margin() As System.Windows.Forms.Padding
        Get
            Return MyBase.Margin
        End Get
        Set(ByVal Value As System.Windows.Forms.Padding)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event PaddingChanged As PaddingChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnPaddingChanged(ByVal e As EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Protected Shadows ReadOnly Property DefaultPadding() As System.Windows.Forms.Padding
        Get
            Return MyBase.DefaultPadding
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property Padding() As System.Windows.Forms.Padding
        Get
            Return MyBase.Padding
        End Get
        Set(ByVal Value As System.Windows.Forms.Padding)
        End Set
    End Property

    ''' <summary>
    ''' These constants repeat the inherited scroll-state bit values under Shadows.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateAutoScrolling As Integer = 1

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateFullDrag As Integer = 16

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateHScrollVisible As Integer = 2

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateUserHasScrolled As Integer = 8

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Const ScrollStateVScrollVisible As Integer = 4

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Scroll As ScrollEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnScroll(ByVal se As System.Windows.Forms.ScrollEventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetScrollState(ByVal bit As Integer) As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ScrollControlIntoView(ByVal activeControl As System.Windows.Forms.Control)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function ScrollToControl(ByVal activeControl As System.Windows.Forms.Control) As System.Drawing.Point
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub SetAutoScrollMargin(ByVal x As Integer, ByVal y As Integer)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetScrollState(ByVal bit As Integer, ByVal value As Boolean)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property AutoScroll() As Boolean
        Get
            Return MyBase.AutoScroll
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property AutoScrollMargin() As System.Drawing.Size
        Get
            Return MyBase.AutoScrollMargin
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property AutoScrollMinSize() As System.Drawing.Size
        Get
            Return MyBase.AutoScrollMinSize
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoScrollOffset() As System.Drawing.Point
        Get
            Return MyBase.AutoScrollOffset
        End Get
        Set(ByVal Value As System.Drawing.Point)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoScrollPosition() As System.Drawing.Point
        Get
            Return MyBase.AutoScrollPosition
        End Get
        Set(ByVal Value As System.Drawing.Point)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows ReadOnly Property HorizontalScroll() As System.Windows.Forms.HScrollProperties
        Get
            Return MyBase.HorizontalScroll
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Protected Shadows Property HScroll() As Boolean
        Get
            Return MyBase.HScroll
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows ReadOnly Property VerticalScroll() As System.Windows.Forms.VScrollProperties
        Get
            Return MyBase.VerticalScroll
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Protected Shadows Property VScroll() As Boolean
        Get
            Return MyBase.VScroll
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Event AutoValidateChanged As AutoValidateChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnAutoValidateChanged(ByVal e As EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Event CausesValidationChanged As CausesValidationChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnCausesValidationChanged(ByVal e As EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Event Validated As ValidatedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Overloads Sub OnValidated(ByVal e As EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Event Validating As ValidatingEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Overloads Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
    End Sub

    ''' <summary>
    ''' Validate and ValidateChildren return False without validating anything.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Overloads Function Validate() As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Overloads Function Validate(ByVal checkAutoValidate As Boolean) As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Function ValidateChildren() As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Shadows Function ValidateChildren(ByVal validationConstraints As System.Windows.Forms.ValidationConstraints) As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property AutoValidate() As AutoValidate
        Get
            Return MyBase.AutoValidate
        End Get
        Set(ByVal Value As AutoValidate)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Delegate types used by the shadowing events above.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub AutoSizeChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub AutoValidateChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub BindingContextChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub CausesValidationChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub ForeColorChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub MargingChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub PaddingChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub ScrollEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub ValidatedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Delegate Sub ValidatingEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

#End Region

End Class
End Namespace
