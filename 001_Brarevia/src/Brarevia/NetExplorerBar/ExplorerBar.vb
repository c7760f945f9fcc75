Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports ExplorerBarHost

Namespace Brarevia.NetExplorerBar
<ToolboxBitmap(GetType(ExplorerBar), "ExplorerBar.bmp"), DefaultProperty("Groups"), DefaultEvent("Click")> _
Public Class ExplorerBar

#Region " Member variables and initialization"

    Public Event GroupClick As GroupClickEventHandler
    Public Event ItemClick As ItemClickEventHandler

    Private _animateGroups As Boolean = True
    Private _buffer As Bitmap = Nothing
    Private _dgb As Boolean = True
    ''' <summary>
    ''' Two maps kept in step. _groupCacheScroolar maps a host control to its hidden panel, and
    ''' _groupCacheParent maps that panel back to its owner, either this control or an item. Each
    ''' entry is added and removed in both maps together.
    ''' </summary>
    Private _groupCacheParent As Hashtable = New Hashtable
    Private _groupCacheScroolar As Hashtable = New Hashtable
    Private _keyItem As Object = Nothing
    Private _focusSource As FocusSource = FocusSource.None
    Private _autoScroller As App.Toggles.ExplorerBarMessageFilter
    Private _lgColor As Color = Color.FromKnownColor(KnownColor.ControlLightLight)
    Private _lgEnable As Boolean = False
    Private _lgMode As LinearGradientMode = LinearGradientMode.Horizontal
    Private _mainContainer As ExplorerBarGroups = Nothing
    ''' <summary>
    ''' These initial values must match the DefaultValue attributes on their properties, or the
    ''' designer will serialize or reset them wrongly.
    ''' </summary>
    Private _mg2 As Integer = 4
    Private _mg3 As Integer = 4
    Private _mg4 As Integer = 8
    Private _mg5 As Integer = 0
    Private _ms As Point
    Private _mSel As Object = Nothing
    Private _mUnder As Object = Nothing
    Private _multiline As Boolean = True
    Private _scrollBarTooltipText As String = ""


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

        ' AllPaintingInWmPaint with OptimizedDoubleBuffer removes background-erase flicker.
        ' ResizeRedraw repaints the whole control on every resize.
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
        _mainContainer = New ExplorerBarGroups(Me)

        ' The panel is a child control placed fully outside the client area at twice its own size.
        ' It is never seen but stays part of the control tree.
        Dim sc As New ExplorerBarPanel(Me)
        sc.Left = -(sc.Width * 2)
        sc.Top = -(sc.Height * 2)
        Me.Controls.Add(sc)
        ' The control itself is registered as the owner. HandleHostClick ignores panels whose
        ' owner is Me.
        _groupCacheScroolar.Add(Me, sc)
        _groupCacheParent.Add(sc, Me)
    End Sub

#End Region

#Region " Win32 API methods"

    <DllImport("user32", EntryPoint:="GetAsyncKeyState")> _
    Private Shared Function GetAsyncKeyState(ByVal vKey As System.Int32) As System.Int32
    End Function

#End Region

    ''' <summary>
    ''' Tab entry point for a host panel. When a keyboard target exists, navigation continues from
    ''' it.
    ''' </summary>
    Private Function FirstItem(ByVal panel As ExplorerBarPanel, ByVal CheckFocus As Boolean) As Object
        Dim xo As Object = Nothing
        If _keyItem Is Nothing Then
            Dim oeg As Object = _groupCacheParent.Item(panel)
            If TypeOf oeg Is ExplorerBarItem Then
                Dim foc As Object = oeg
                xo = Me.FirstItem(foc, CheckFocus)
            Else
                xo = Me.FirstItem(CheckFocus)
            End If
        Else
            xo = Me.FirstItem(_keyItem, CheckFocus)
        End If
        Return xo
    End Function

    ''' <summary>
    ''' Start point for Tab navigation when nothing has keyboard focus. Backward (CheckFocus True)
    ''' gives the last group's last item if that group is expanded, otherwise the last group itself.
    ''' Forward gives the first group. With no groups, both return Nothing.
    ''' </summary>
    Private Function FirstItem(ByVal CheckFocus As Boolean) As Object
        Dim xo As Object = Nothing
        If CheckFocus Then
            Dim t As Integer = _mainContainer.Count - 1
            Do While t >= 0
                If _mainContainer.Item(t).Expanded Then
                    xo = _mainContainer.Item(t).Items.GetLastItem()
                End If
                If xo Is Nothing Then xo = _mainContainer.Item(t)
                t = t - 1
                ' The loop stops after the last group, because xo always falls back to that group.
                If Not xo Is Nothing Then Exit Do
            Loop
        Else
            Dim t As Integer = 0
            Do While xo Is Nothing AndAlso t < _mainContainer.Count
                xo = _mainContainer.Item(t)
                t = t + 1
            Loop
        End If
        Return xo
    End Function

    ''' <summary>
    ''' Finds the Tab neighbour of an item or a group. CheckFocus True means backward, as with
    ''' Shift+Tab. Any other object type returns Nothing.
    ''' </summary>
    Private Function FirstItem(ByVal ee As Object, ByVal CheckFocus As Boolean) As Object
        Dim xo As Object = Nothing
        If TypeOf (ee) Is ExplorerBarItem Then
            Dim f As Boolean
            Dim p As ExplorerBarGroup
            Dim eei As ExplorerBarItem = ee
            p = eei.Group()
            f = False
            ' ContainerOK accepts every group. So from an item, backward returns the item's own
            ' group and forward returns the next group, or Nothing after the last one.
            If CheckFocus Then
                Do While xo Is Nothing AndAlso f = False
                    xo = p
                    If Not Me.ContainerOK(xo) Then
                        xo = p.Items.GetLastItem()
                        If xo Is Nothing Then
                            p = _mainContainer.GetPreviousGroup(p)
                            f = (p Is Nothing)
                        Else
                            f = True
                        End If
                    Else
                        f = True
                    End If
                Loop
            Else
                Do While xo Is Nothing AndAlso f = False
                    xo = _mainContainer.GetNextGroup(p)
                    If Not xo Is Nothing Then
                        If Not Me.ContainerOK(xo) Then
                            p = xo
                            xo = Nothing
                            xo = p.Items.GetFirstItem()
                            If xo Is Nothing Then
                                p = _mainContainer.GetNextGroup(p)
                                f = (p Is Nothing)
                            Else
                                f = True
                            End If
                        Else
                            f = True
                        End If
                    Else
                        f = True
                    End If
                Loop
            End If
        ElseIf TypeOf (ee) Is ExplorerBarGroup Then
            ' From a group, backward returns the previous group's last item if that group is
            ' expanded, otherwise the previous group. Forward returns this group's first item if
            ' it is expanded, otherwise the next group. At either end the result is Nothing.
            Dim et As ExplorerBarGroup = ee
            If CheckFocus Then
                et = _mainContainer.GetPreviousGroup(et)
                If Not et Is Nothing Then
                    If et.Expanded Then xo = et.Items.GetLastItem()
                    If xo Is Nothing Then xo = et
                End If
            Else
                If et.Expanded Then xo = et.Items.GetFirstItem()
                If xo Is Nothing Then xo = _mainContainer.GetNextGroup(et)
            End If
        End If
        Return xo
    End Function

    Friend Function GroupFromItem(ByVal ei As ExplorerBarItem) As ExplorerBarGroup
        Return _mainContainer.FindGroupByItem(ei)
    End Function

    Private Function GroupFromControl(ByVal panel As ExplorerBarPanel) As Object
        Dim xo As Object = _groupCacheScroolar.Item(panel)
        If Me.IsGroupOrGroupItem(xo) Then Return xo
        Return Nothing
    End Function

    ''' <summary>
    ''' Arrow-key neighbour. Up (CheckFocus True) inside an expanded group moves to the previous
    ''' item, and from the first item it moves to the group title. Down moves to the next item, then
    ''' to the next group.
    ''' </summary>
    Private Function NextAfterItem(ByVal ee As Object, ByVal CheckFocus As Boolean) As Object
        Dim x As Object = Nothing
        ' With no keyboard target yet, both directions start at the first group.
        If _keyItem Is Nothing Then
            x = Me.FirstItem(False)
        ElseIf TypeOf (ee) Is ExplorerBarItem Then
            Dim xo As ExplorerBarGroup
            Dim eei As ExplorerBarItem = ee
            xo = eei.Group()
            If CheckFocus Then
                If xo.Expanded Then x = xo.Items.GetPreviousItem(eei)
                If x Is Nothing Then x = xo
            Else
                If xo.Expanded Then x = eei.Group().Items.GetNextItem(eei)
                If x Is Nothing Then x = _mainContainer.GetNextGroup(xo)
            End If
        Else
            x = Me.FirstItem(ee, CheckFocus)
        End If
        Return x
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
    ''' Decides what counts as clickable: every group, and only toggle or link items.
    ''' </summary>
    Private Function ContainerOK(ByVal target As Object) As Boolean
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
    ''' Mouse hit test. For a group only its title counts; for an item, its own bounds.
    ''' </summary>
    Private Function ContainerOK(ByVal target As Object, ByVal pt As Point) As Boolean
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

    Private Function GroupFromPoint(ByVal pt As Point) As ExplorerBarGroup
        Dim eg As ExplorerBarGroup
        Dim result As ExplorerBarGroup = Nothing
        For Each eg In _mainContainer
            If eg.IsPointInTitle(pt) Then
                result = eg
                Exit For
            End If
        Next
        Return result
    End Function

    Private Function ItemFromPoint(ByVal pt As Point) As ExplorerBarItem
        Dim result As ExplorerBarItem = Nothing
        For Each eg As ExplorerBarGroup In _mainContainer
            For Each ei As ExplorerBarItem In eg.Items
                ' Items in collapsed groups are skipped even though they are still in the
                ' collection.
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
    ''' Tab and Shift+Tab move the keyboard target. Any other key clicks the current target if it is
    ''' clickable. Returns True only when the key was handled.
    ''' </summary>
    Friend Function ProcessNavigationKey(ByVal panel As ExplorerBarPanel, ByVal vKeys As System.Windows.Forms.Keys) As Boolean
        _focusSource = FocusSource.Keyboard
        Dim dKO As Boolean = False
        If vKeys = Keys.Tab OrElse vKeys = (Keys.Tab Or Keys.Shift) Then
            Dim oe As Object = Me.FirstItem(panel, (vKeys And Keys.Shift) = Keys.Shift)
            If Not oe Is Nothing Then
                Me.CheckItemFocus(oe, True)
                dKO = True
            ElseIf Not _keyItem Is Nothing Then
                Me.CheckItemFocus(_keyItem, False)
            End If
            If _focusSource <> FocusSource.Keyboard Then
                _focusSource = FocusSource.Keyboard
                Invalidate()
            End If
        Else
            If Not _keyItem Is Nothing AndAlso Me.ContainerOK(_keyItem) Then
                Me.PerformItemClick()
                dKO = True
            End If
        End If
        Return dKO
    End Function

    ''' <summary>
    ''' Tab, Return and the arrow keys are claimed as input keys, so the control receives them in
    ''' KeyDown instead of the form using them to move focus.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim ScholNothing As Boolean = False
        Select Case keyData
            Case Keys.Tab, Keys.Return, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                ScholNothing = True
            Case Else
                ScholNothing = MyBase.IsInputKey(keyData)
        End Select
        Return ScholNothing
    End Function

    ''' <summary>
    ''' GetAsyncKeyState sets its high bit while the key is down; its low bit, set when the key
    ''' was pressed since the previous query, does not count.
    ''' </summary>
    Private Function IsKeyPressed(ByVal vKey As System.Windows.Forms.Keys) As Boolean
        Return (GetAsyncKeyState(CInt(vKey)) And &H8000) <> 0
    End Function

    ''' <summary>
    ''' Both the full client width and the width beside the scrollbar are passed, so measuring does
    ''' not depend on whether the scrollbar is shown.
    ''' </summary>
    Private Function CreateMeasureParams(ByVal g As System.Drawing.Graphics) As MeasureItemParams
        Dim t As Integer = Me.Size.Width
        Dim d As Integer = Me.Size.Width - VScrollBar.Width
        Return New MeasureItemParams(g, Me.Font, t, d, _dgb)
    End Function


    Friend ReadOnly Property HoveredItem() As Object
        Get
            Return _mUnder
        End Get
    End Property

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
    ''' Within each group, the group title is checked before its items. A match focuses the element
    ''' and raises its click with no button and the current cursor position.
    ''' </summary>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Dim xx As Boolean = False
        For Each eb As ExplorerBarGroup In _mainContainer
            If eb.ContainsMnemonic(charCode) Then
                eb.Focused = True
                Using e As New GroupClickEventArgs(eb, MouseButtons.None, Me.PointToClient(Cursor.Position))
                    Call OnGroupClick(e)
                End Using
                xx = True
                Exit For
            End If
            For Each it As ExplorerBarItem In eb.Items
                If it.ContainsMnemonic(charCode) Then
                    it.Focused = True
                    Using e As New ItemClickEventArgs(it, MouseButtons.None, Me.PointToClient(Cursor.Position))
                        Call OnItemClick(e)
                    End Using
                    xx = True
                    Exit For
                End If
            Next
            If xx Then Exit For
        Next

        If xx Then
            Return True
        End If

        Return MyBase.ProcessMnemonic(charCode)
    End Function

    ''' <summary>
    ''' Returns True only when focus came from the keyboard.
    ''' </summary>
    Friend Function IsMouseFocus() As Boolean
        Return _focusSource = FocusSource.Keyboard
    End Function


    Private Sub PerformItemClick()
        Dim pt As Point = Me.PointToClient(Cursor.Position)
        Call PerformItemClick(MouseButtons.None, pt)
    End Sub

    ''' <summary>
    ''' Groups toggle only on a left click or a keyboard click (None). Other buttons still raise
    ''' GroupClick without toggling. Items raise ItemClick only when they are toggle or link items.
    ''' </summary>
    Private Sub PerformItemClick(ByVal b As System.Windows.Forms.MouseButtons, ByVal ps As Point)
        If Not _keyItem Is Nothing Then
            If Me.ContainerOK(_keyItem) Then
                If TypeOf _keyItem Is ExplorerBarGroup Then
                    If b = MouseButtons.None OrElse b = MouseButtons.Left Then
                        If Me.ContainerOK((_keyItem)) Then
                            Dim ei As ExplorerBarGroup = _keyItem
                            Call Me.AnimateGroupToggle(ei)
                        End If
                    End If
                    Using Ew As New GroupClickEventArgs(_keyItem, b, ps)
                        Call OnGroupClick(Ew)
                    End Using
                Else
                    Using ee As New ItemClickEventArgs(_keyItem, b, ps)
                        Call OnItemClick(ee)
                    End Using
                End If
            End If
        End If
    End Sub

    <Description("Gets the default gradient color.")> _
    Public Shared ReadOnly Property DefaultGradientColor() As Color
        Get
            Return Color.FromKnownColor(KnownColor.ControlLightLight)
        End Get
    End Property

    ''' <summary>
    ''' Drawn only when there is no BackgroundImage. r must have nonzero width and height, because
    ''' LinearGradientBrush rejects an empty rectangle.
    ''' </summary>
    Private Sub PaintCommonBackground(ByVal g As System.Drawing.Graphics, ByVal r As System.Drawing.Rectangle)
        If Me.BackgroundImage Is Nothing AndAlso r.Width > 0 Then
            Dim s As Color = Me.BackColor
            ' With the gradient off, both colours equal BackColor, so the brush paints a solid
            ' fill.
            Dim sp As Color = IIf(_lgEnable, _lgColor, Me.BackColor)
            Using wFrom As New LinearGradientBrush(r, s, sp, _lgMode)
                g.FillRectangle(wFrom, r)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Draws a rounded outline one pixel outside a transparent fill. Example: width 200 and margin
    ''' 4 give a fill over x 4 to 195 and an outline from x 3 to x 196, with 2-pixel corners.
    ''' </summary>
    Private Sub PaintGroupBorder(ByVal g As Graphics, ByVal r As Rectangle, ByVal top As Integer, ByVal height As Integer, ByVal mrg As Integer)
        Dim hh As Integer = height
        If hh > r.Height Then hh = r.Height
        Dim t As New Rectangle(mrg, top, r.Width - mrg * 2, height)
        Using eee As Brush = New SolidBrush(Color.Transparent)
            g.FillRectangle(eee, t)
        End Using
        Dim ww As Integer = mrg - 1
        Dim top1 As Integer = top - 1
        Dim hh1 As Integer = ww + r.Width - mrg * 2 + 1
        Dim h2 As Integer = top1 + height + 1
        Using gPanel As New GraphicsPath
            gPanel.AddLine(ww, top1 + 2, ww + 2, top1)
            gPanel.AddLine(ww + 2, top1, hh1 - 2, top1)
            gPanel.AddLine(hh1 - 2, top1, hh1, top1 + 2)
            gPanel.AddLine(hh1, top1 + 2, hh1, h2 - 2)
            gPanel.AddLine(hh1, h2 - 2, hh1 - 2, h2)
            gPanel.AddLine(hh1 - 2, h2, ww + 2, h2)
            gPanel.AddLine(ww + 2, h2, ww, h2 - 2)
            gPanel.CloseFigure()
            g.DrawPath(Pens.White, gPanel)
        End Using
    End Sub


    Private Sub ReloadAllGroupsBackgroundImage()
        For Each ei As ExplorerBarGroup In _mainContainer
            If Not ei.BackgroundImage Is Nothing Then
                Call ProcessGroupBackgroundImage(ei)
            End If
        Next
        Invalidate()
    End Sub

    Private Sub CheckItemFocus(ByVal target As Object, ByVal value As Boolean)
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup Then
                Dim eie As ExplorerBarGroup = target
                eie.Focused = value
            ElseIf TypeOf target Is ExplorerBarItem Then
                Dim eie As ExplorerBarItem = target
                eie.Focused = value
            End If
        End If
    End Sub

    Private Sub CheckItemMouseDown(ByVal target As Object, ByVal value As Boolean)
        If Not (target Is Nothing) Then
            If TypeOf target Is ExplorerBarGroup Then
                Dim eie As ExplorerBarGroup = target
                eie.MouseDown = value
            ElseIf TypeOf target Is ExplorerBarItem Then
                Dim eie As ExplorerBarItem = target
                eie.MouseDown = value
            End If
        End If
    End Sub

    Private Sub CheckItemMouseOver(ByVal target As Object, ByVal value As Boolean)
        If Not target Is Nothing Then
            If TypeOf target Is ExplorerBarGroup Then
                Dim eie As ExplorerBarGroup = target
                eie.MouseOver = value
            ElseIf TypeOf target Is ExplorerBarItem Then
                Dim eie As ExplorerBarItem = target
                eie.MouseOver = value
            End If
        End If
    End Sub


    ''' <summary>
    ''' Animates an expand or collapse in place. so is the starting height and py the target height,
    ''' both taken for the current scrollbar state. The loop repaints synchronously on the UI
    ''' thread, so input waits until the animation ends.
    ''' </summary>
    Friend Sub AnimateGroupToggle(ByVal group As ExplorerBarGroup)
        If Me.Disposing Then Exit Sub
        Dim sbv As Boolean = VScrollBar.Visible
        Dim fy As Double = 0
        Dim so As Integer = 0
        Dim py As Integer = 0
        ' The full height is always read while the group is still expanded. When collapsing, both
        ' heights are read before the flag is cleared; when expanding, the collapsed height is
        ' read first and the full height after the flag is set.
        If group.Expanded Then
            If sbv Then
                so = group.GetHeightWithScroll()
            Else
                so = group.GetHeightWithoutScroll()
            End If
            If sbv Then
                py = group.GetCollapsedHeightWithScroll()
            Else
                py = group.GetCollapsedHeight()
            End If
            group.SetExpandedState(False)
        Else
            If sbv Then
                so = group.GetCollapsedHeightWithScroll()
            Else
                so = group.GetCollapsedHeight()
            End If
            group.SetExpandedState(True)
            If sbv Then
                py = group.GetHeightWithScroll()
            Else
                py = group.GetHeightWithoutScroll()
            End If
        End If
        ' fy is +1 when growing, -1 when shrinking and 0 when both heights match. At 0 the step
        ' stays 0 and the loop never runs, because s already equals py.
        fy = Math.Sign(py - so)

        ' The virtual size is updated to the final height before any frame is drawn, so the
        ' scrollbar is already correct during the animation.
        CalculateVirtualSize()
        If group.AnimateGroup Then
            If _animateGroups Then
                If Not (_buffer Is Nothing) Then
                    _buffer.Dispose()
                    _buffer = Nothing
                End If
                ' The frame buffer is as tall as the larger of the two heights. OnPaint receives
                ' it through DrawParams. Outside an animation it is Nothing.
                If (so > py) Then
                    _buffer = New Bitmap(ClientRectangle.Width, so, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Else
                    _buffer = New Bitmap(Me.ClientRectangle.Width, py, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                End If
                group.SetAnimationState(fy > 0, fy < 0)

                Dim f, c, s As Integer
                s = so
                c = CInt(fy)
                ' The first step is one pixel per two items, and never less than 1. For example, 6
                ' items give a first step of 3 and 0 or 1 items give 1.
                c = c * Math.Max(1, group.Items.Count \ 2)
                f = 255
                ' Worked example for expanding from 20 to 100 with 6 items: s goes 23, 27, 32, and
                ' so on. Alpha goes 255*3\80 = 9, then 255*7\80 = 22. The offset s - py climbs
                ' from -77 toward 0.
                Do While s <> py
                    s = s + c
                    If (fy > 0) Then
                        f = 255 * (s - so) \ (py - so)
                        group.SetPositionAndAlpha(s - py, f)
                    Else
                        ' When collapsing, alpha falls toward 0 and the offset s - so falls from 0
                        ' to -(so - py).
                        f = 255 * (s - py) \ (so - py)
                        group.SetPositionAndAlpha(s - so, f)
                    End If
                    ' Update forces the paint now instead of waiting for the message loop, so
                    ' every frame becomes visible.
                    Invalidate()
                    Update()
                    ' The step grows by the rounded value of fy, and fy is multiplied by 1.25 each
                    ' frame, so the motion speeds up.
                    c = c + CInt(fy)
                    'Acceleration of animation.
                    fy = fy * 1.25
                    ' The step is clipped so that s lands exactly on py. Without this, the s <> py
                    ' test could be stepped over and the loop would never end.
                    If fy > 0 Then
                        If s + c > py Then
                            c = py - s
                        End If
                    Else
                        If s + c < py Then
                            c = py - s
                        End If
                    End If
                    'End of animation acceleration.
                Loop
                ' Clears the animation flags before the buffer is released, so the final paint
                ' draws the group normally.
                group.SetAnimationState(False, False)
                _buffer.Dispose()
                _buffer = Nothing
            End If
        End If
        Invalidate()
        Update()
    End Sub

    ''' <summary>
    ''' Returns Nothing while disposing, off the UI thread, or before the handle exists. Callers
    ''' must check for Nothing.
    ''' </summary>
    Private Function NewGraphics() As Graphics
        If Not Me.Disposing AndAlso Not Me.InvokeRequired AndAlso Me.IsHandleCreated Then
            Return Graphics.FromHwnd(Me.Handle)
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Releases the maps, the group collection, the buffer and the auto-scroller. Every field it
    ''' touches is left Nothing.
    ''' </summary>
    Private Sub CleanResource()
        If Not (_groupCacheParent Is Nothing) Then
            _groupCacheParent.Clear()
            _groupCacheParent = Nothing
        End If
        If Not (_groupCacheScroolar Is Nothing) Then
            _groupCacheScroolar.Clear()
            _groupCacheScroolar = Nothing
        End If
        If Not (_keyItem Is Nothing) Then _keyItem = Nothing
        If Not (_mUnder Is Nothing) Then _mUnder = Nothing
        If Not (_mSel Is Nothing) Then _mSel = Nothing
        If Not (_mainContainer Is Nothing) Then
            _mainContainer.Dispose()
            _mainContainer = Nothing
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

        ' Integer.MinValue marks a group with no position yet; such groups are left where they
        ' are. Group.Top is compared in content coordinates.
        If sb <> 0 AndAlso group.Top <> Integer.MinValue Then
            If group.Top < VScrollBar.Position Then
                VScrollBar.Position = group.Top - _mg3
                Invalidate()
            ElseIf group.Top + group.GetHeightWithScroll() > Me.ClientRectangle.Height + VScrollBar.Position Then
                ' Example: Top 300, height 150, client 208, position 50. Since 450 > 258 and 150 <
                ' 208, the position becomes 450 - 208 = 242. A group taller than the view is
                ' aligned at its top instead.
                If group.GetHeightWithScroll() < Me.ClientRectangle.Height Then
                    VScrollBar.Position = (group.Top + group.GetHeightWithScroll()) - Me.ClientRectangle.Height
                    Invalidate()
                Else
                    VScrollBar.Position = group.Top - _mg3
                    Invalidate()
                End If
            End If
        End If
    End Sub

    Friend Sub ScrollItemIntoView(ByVal item As ExplorerBarItem)
        ' Questo metodo dovr? contrallare che l'oggetto sia visibile 
        ' nella sua interezza allora non fa nello caso no compir un scroll della 
        ' scrollbar verticale.
        If Me.Disposing Then Exit Sub

        Dim sbv As Boolean = VScrollBar.Visible
        Dim sb As Integer = 0
        If sbv AndAlso Not item Is Nothing Then sb = sb Or 1

        ' Item.Top is relative to the viewport. For example, Top -30 at position 100 scrolls to
        ' 70.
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
    ''' Called when a hidden host panel is clicked. Shift, read from the live keyboard state,
    ''' chooses backward movement. A group or item owner restarts navigation from the first or last
    ''' element.
    ''' </summary>
    Friend Sub HandleHostClick(ByVal panel As ExplorerBarPanel)
        If Me.Disposing Then Exit Sub
        Dim nextTarget As Object = Nothing
        Dim z As Object = _groupCacheParent.Item(panel)
        If Not z Is Nothing Then
            If Not z Is Me Then
                If Me.IsGroupOrGroupItem(z) Then
                    If Not _keyItem Is Nothing Then
                        ' The old target loses its focus flag before the new one is chosen, so two
                        ' elements are never focused at once.
                        Call CheckItemFocus(_keyItem, False)
                        _keyItem = Nothing
                    End If
                    nextTarget = Me.FirstItem(Me.IsKeyPressed(Keys.ShiftKey))
                Else
                    nextTarget = Me.NextAfterItem(z, Me.IsKeyPressed(Keys.ShiftKey))
                End If
                If Not nextTarget Is Nothing Then
                    _keyItem = nextTarget
                    Call CheckItemFocus(_keyItem, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the keyboard target with Up and Down. Other keys are ignored.
    ''' </summary>
    Friend Sub HandleHostKeyDown(ByVal sender As Object, ByVal ee As System.Windows.Forms.KeyEventArgs)
        Dim eo As Object = Nothing
        Select Case ee.KeyCode
            Case Keys.Up
                eo = Me.NextAfterItem(_keyItem, True)
            Case Keys.Down
                eo = Me.NextAfterItem(_keyItem, False)
        End Select
        If Not eo Is Nothing Then
            Call CheckItemFocus(eo, True)
        End If
    End Sub

    Friend Sub ProcessGroupBackgroundImage(ByVal group As ExplorerBarGroup)
        If Me.Disposing Then Exit Sub
        Dim bg As System.Drawing.Bitmap = Nothing
        If Not group.BackgroundImage Is Nothing Then
            ' Decompressione del immagine di sfondo del gruppo.
            bg = CType((group.BackgroundImage.Clone()), System.Drawing.Bitmap)
            If group.BackgroundImageTransparent Then
                ' The colour of the top-left pixel becomes transparent wherever it appears.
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
    ''' Drops hover, pressed and keyboard references to a group being removed, so later mouse or key
    ''' events do not touch it.
    ''' </summary>
    Friend Sub ClearGroupReferences(ByVal group As ExplorerBarGroup)
        If Me.Disposing Then Exit Sub
        If _mUnder Is group Then
            _mUnder = Nothing
        End If
        If _mSel Is group Then
            _mSel = Nothing
        End If
        If _keyItem Is group Then
            _keyItem = Nothing
        End If
        RecalculateLayout()
    End Sub

    ''' <summary>
    ''' Without a Graphics, measuring is skipped but the virtual size is still recalculated from the
    ''' previous measurements.
    ''' </summary>
    Friend Sub RecalculateLayout()
        If Not _mainContainer Is Nothing Then
            Using rc As System.Drawing.Graphics = NewGraphics()
                If Not rc Is Nothing Then
                    Using pr As MeasureItemParams = CreateMeasureParams(rc)
                        For Each ce As ExplorerBarGroup In _mainContainer
                            ce.Measure(pr)
                        Next
                    End Using
                End If
            End Using
        End If
        CalculateVirtualSize()
    End Sub

    ''' <summary>
    ''' Re-measures only the group that owns the item. Does nothing when the item belongs to no
    ''' group or no Graphics is available.
    ''' </summary>
    Friend Sub UpdateItemLayout(ByVal item As ExplorerBarItem)
        Using rc As System.Drawing.Graphics = NewGraphics()
            If Not rc Is Nothing Then
                Dim gg As ExplorerBarGroup = _mainContainer.FindGroupByItem(item)
                If Not gg Is Nothing Then
                    Using pr As MeasureItemParams = CreateMeasureParams(rc)
                        gg.Measure(pr)
                    End Using
                    CalculateVirtualSize()
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The previous target loses its focus flag only when it differs from the new one, so setting
    ''' the same target again keeps its flag.
    ''' </summary>
    Friend Sub SetSelectedTarget(ByVal target As Object)
        If Not Me.Disposing Then
            If Not _keyItem Is Nothing Then
                If _keyItem IsNot target Then
                    Me.CheckItemFocus(_keyItem, False)
                End If
            End If
            _keyItem = target
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the pressed flag.
    ''' </summary>
    Friend Sub SetPressedTarget(ByVal target As Object)
        If Not Me.Disposing Then
            If (Not _mSel Is Nothing) AndAlso (_mSel IsNot target) Then
                Me.CheckItemMouseDown(_mSel, False)
            End If
            _mSel = target
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the hover flag.
    ''' </summary>
    Friend Sub SetHoveredTarget(ByVal target As Object)
        If Me.Disposing Then Exit Sub
        If Not _mUnder Is Nothing Then
            If _mUnder IsNot target Then
                Me.CheckItemMouseOver(_mUnder, False)
            End If
        End If
        _mUnder = target
    End Sub

    Friend Sub InvalidateItem(ByVal item As ExplorerBarItem)
        If Me.Disposing Then Exit Sub
        Invalidate()
    End Sub

    Friend Sub ClearItemReferences(ByVal item As ExplorerBarItem)
        If Me.Disposing Then Exit Sub

        If _mUnder Is item Then
            _mUnder = Nothing
        End If
        If _mSel Is item Then
            _mSel = Nothing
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

    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        ' The scrollbar colour is derived from BackColor, so it follows every BackColor change.
        VScrollBar.BackColor = ControlPaint.Light(ControlPaint.LightLight(Me.BackColor))
        Invalidate()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        License.ReviewLicense()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        ' A font change is handled like a resize so that all groups are measured again.
        Call OnSizeChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Focus events carry no key information, so the live Tab and Shift state is read to tell
        ' keyboard focus from mouse focus.
        If Me.IsKeyPressed(Keys.Tab) Then
            _focusSource = FocusSource.Keyboard
        Else
            _focusSource = FocusSource.None
        End If
        If _mainContainer.Count > 0 Then
            ' Si conincide la creazione del control
            ' con un Tab verso indietro allora lo stato
            ' viene impostato sul ultimo item attivato
            ' altrimenti verr? impostato il primo item
            ' dal alto verso il basso.
            If Me.IsKeyPressed(Keys.ShiftKey) Then
                ' Shift+Tab entry focuses the last group; any other entry focuses the first. With
                ' no groups, nothing is focused.
                _mainContainer.Item(_mainContainer.Count - 1).Focused = True
            Else
                _mainContainer.Item(0).Focused = True
            End If
        End If
    End Sub

    Protected Overridable Overloads Sub OnGroupClick(ByVal e As GroupClickEventArgs)
        ' The group's own handler runs before the control's GroupClick event.
        e.Group.OnClick(e)
        RaiseEvent GroupClick(Me, e)
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        ' Measuring needs a window handle, so the layout is rebuilt once the handle exists.
        OnSizeChanged(EventArgs.Empty)
        Call ReloadAllGroupsBackgroundImage()
    End Sub

    Protected Overridable Overloads Sub OnItemClick(ByVal e As ItemClickEventArgs)
        e.Item.RaiseClick(e)
        RaiseEvent ItemClick(Me, e)
    End Sub

#Region " Keyboard and mouse management method"

    ''' <summary>
    ''' Moves an item's hidden panel from oldHost to newHost. The old panel is removed from the
    ''' control and disposed, and oldHost is hidden. A fresh panel is created only when newHost is
    ''' not already a child.
    ''' </summary>
    Friend Sub ReplaceItemHost(ByVal item As ExplorerBarItem, ByVal oldHost As System.Windows.Forms.Control, ByVal newHost As System.Windows.Forms.Control)
        Dim vv As ExplorerBarPanel = Nothing
        If Not oldHost Is Nothing Then
            If _groupCacheScroolar.ContainsKey(oldHost) Then
                vv = CType(_groupCacheScroolar.Item(oldHost), ExplorerBarPanel)
                _groupCacheParent.Remove(vv)
                Controls.Remove(vv)
                _groupCacheScroolar.Remove(oldHost)
                vv.Dispose()
                vv = Nothing
            End If
            oldHost.Visible = False
        End If

        If Not newHost Is Nothing Then
            If Not Me.Controls.Contains(newHost) Then
                Controls.Add(newHost)
                vv = New ExplorerBarPanel(Me)
                ' Same off-screen placement as in the constructor.
                vv.Left = -(vv.Width * 2)
                vv.Top = -(vv.Height * 2)
                _groupCacheScroolar.Add(newHost, vv)
                _groupCacheParent.Add(vv, item)
                Controls.Add(vv)
            End If
        End If
    End Sub


    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        Dim slMouse As New Point(e.X, e.Y)
        ' Group titles are hit-tested before items.
        Dim e1 As ExplorerBarGroup = Me.GroupFromPoint(slMouse)
        If Not e1 Is Nothing Then
            e1.MouseOver = True
            e1.MouseDown = True
        Else
            Dim ei As ExplorerBarItem = Me.ItemFromPoint(slMouse)
            If Not ei Is Nothing Then
                ei.MouseOver = True
                ei.MouseDown = True
            ElseIf Not (_mUnder Is Nothing) Then
                If TypeOf _mUnder Is ExplorerBarGroup Then
                    CType(_mUnder, ExplorerBarGroup).MouseOver = False
                ElseIf TypeOf _mUnder Is ExplorerBarItem Then
                    CType(_mUnder, ExplorerBarItem).MouseOver = False
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        If Not (_mUnder Is Nothing) Then
            If TypeOf _mUnder Is ExplorerBarGroup Then
                CType(_mUnder, ExplorerBarGroup).MouseOver = False
            ElseIf TypeOf _mUnder Is ExplorerBarItem Then
                CType(_mUnder, ExplorerBarItem).MouseOver = False
            End If
            _mUnder = Nothing
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Hover tracking runs only while no button is held.
        If e.Button = MouseButtons.None Then
            ' Skips hit testing when the screen cursor has not moved since the last event.
            If Cursor.Position <> _ms Then
                Dim slMouse As New Point(e.X, e.Y)
                Dim ee As ExplorerBarGroup = Me.GroupFromPoint(slMouse)
                If Not (ee Is Nothing) Then
                    ee.MouseOver = True
                    Me.SetToolTip(ee.ToolTipText)
                Else
                    Dim eu As ExplorerBarItem = Me.ItemFromPoint(slMouse)
                    If Not eu Is Nothing Then
                        eu.MouseOver = True
                        Me.SetToolTip(eu.ToolTipText)
                    Else
                        Call SetHoveredTarget(Nothing)
                        Me.SetToolTip("")
                    End If
                End If
            End If
            ' The hand cursor shows only over clickable elements.
            If Not _mUnder Is Nothing AndAlso Me.ContainerOK(_mUnder) Then
                Cursor = Cursors.Hand
            Else
                Cursor = Cursors.Default
            End If
            _ms = Cursor.Position
        End If
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If VScrollBar.Visible Then
            Dim newvalue As Integer = 0
            ' Each wheel event scrolls one LargeChange, whatever the Delta size. A positive Delta
            ' scrolls up.
            If e.Delta > 0 Then
                newvalue = VScrollBar.LargeChange
            Else
                newvalue = VScrollBar.LargeChange * (-1)
            End If
            If newvalue <> 0 Then
                ' The position is clamped to Minimum and Maximum.
                Dim i As Integer = VScrollBar.Position - newvalue
                If i < VScrollBar.Minimum Then
                    i = VScrollBar.Minimum
                ElseIf i >= VScrollBar.Maximum Then
                    i = VScrollBar.Maximum
                End If
                VScrollBar.Position = i
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        Dim slMouse As New Point(e.X, e.Y)
        Dim f As Boolean = False
        If Not _mSel Is Nothing Then
            ' The click fires only if the button is released over the same element that was
            ' pressed. Otherwise the plain control Click is raised.
            If Me.ContainerOK(_mSel, slMouse) Then
                Call CheckItemFocus(_mSel, True)
                Call PerformItemClick(e.Button, slMouse)
                f = True
            End If
        End If
        If Not f Then
            MyBase.OnClick(EventArgs.Empty)
        End If
        ' Pressed state is cleared on every release, whether or not a click happened.
        If Not (_mSel Is Nothing) Then
            Call CheckItemMouseDown(_mSel, False)
            _mSel = Nothing
        End If
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim sf As Boolean
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Dim w As Rectangle = Me.ClientRectangle
        If VScrollBar.Visible Then w.Width = w.Width - VScrollBar.Width
        Call PaintCommonBackground(e.Graphics, w)
        Dim ww As Integer = w.Width
        Dim lft As Integer = 0
        sf = False
        If VScrollBar.Visible Then
            lft = ww
            ww = ww + VScrollBar.Width
            sf = True
        Else
            lft = ww - VScrollBar.Width
        End If
        ' Groups are laid out in content coordinates, shifted up by the scroll position.
        Dim top As Integer = _mg3 - VScrollBar.Position
        Using pvt As New DrawParams(e.Graphics, Me.Font, ww, lft, sf, _dgb, Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes, top, _buffer, Me.ShowFocusCues, Me.ShowKeyboardCues)
            Dim f, c As Integer
            c = 0
            top = pvt.Top
            ' Without group backgrounds, one rounded border is drawn around the total height of
            ' all groups and their margins.
            If Not _dgb Then
                For Each eb As ExplorerBarGroup In _mainContainer
                    If pvt.ScrollShowing Then
                        c = c + eb.GetHeightWithScroll()
                    Else
                        c = c + eb.GetHeightWithoutScroll()
                    End If
                    c = c + _mg3
                Next
                Call PaintGroupBorder(e.Graphics, w, pvt.Top, c, _mg2)
            End If
            top = pvt.Top
            For f = 0 To _mainContainer.Count - 1
                Dim vg As ExplorerBarGroup = _mainContainer.Item(f)
                If pvt.ScrollShowing Then
                    c = vg.GetHeightWithScroll()
                Else
                    c = vg.GetHeightWithoutScroll()
                End If
                ' Groups entirely outside the viewport are not drawn, and their items are marked
                ' not visible.
                If top < w.Height AndAlso top + c >= 0 Then
                    vg.Draw(pvt)
                Else
                    vg.SetItemsVisible(False)
                End If
                top = top + c
                top = top + _mg3
                pvt.Top = top
            Next
        End Using
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        Call RecalculateLayout()
        MyBase.OnSizeChanged(e)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Call RecalculateLayout()
        MyBase.OnVisibleChanged(e)
    End Sub

#End Region

    Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
        MyBase.OnSystemColorsChanged(e)
        Call ReloadAllGroupsBackgroundImage()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Computes the scroll range. Both totals start from one margin above the groups plus one
    ''' margin per group, and one more when group backgrounds are off. Visibility is decided from
    ''' heights without the scrollbar; the range uses heights with the scrollbar.
    ''' </summary>
    Private Sub CalculateVirtualSize()
        Dim sh As Integer
        Dim fi As Integer = _mg3
        If Not _mainContainer Is Nothing AndAlso _mainContainer.Count > 0 Then
            fi = fi + _mainContainer.Count * _mg3
        End If
        If Not _dgb Then
            fi = fi + _mg3
        End If
        sh = fi
        If Not _mainContainer Is Nothing AndAlso _mainContainer.Count > 0 Then
            Dim ex As ExplorerBarGroup
            For Each ex In _mainContainer
                If ex.Expanded Then
                    fi = fi + ex.GetHeightWithScroll()
                    sh = sh + ex.GetHeightWithoutScroll()
                Else
                    fi = fi + ex.GetCollapsedHeightWithScroll()
                    sh = sh + ex.GetCollapsedHeight()
                End If
            Next
        End If

        If sh > ClientRectangle.Height Then
            VScrollBar.Visible = True
            ' Worked example: 3 groups, margin 4, each 100 high, client height 208. fi = 16 + 300
            ' = 316, so Maximum = 108.
            VScrollBar.Maximum = fi - ClientRectangle.Height
            Dim t As Double = fi / ClientRectangle.Height
            If t > 0 Then
                ' Continuing the example: t = 316/208 ≈ 1.52, so LargeChange = CInt(108/1.52) = 71
                ' and SmallChange is capped at 24.
                Dim jjk As Double = VScrollBar.Maximum / t

                VScrollBar.LargeChange = CInt(jjk)
            Else
                VScrollBar.LargeChange = 1
            End If
            If VScrollBar.LargeChange > 24 Then
                VScrollBar.SmallChange = 24
            Else
                VScrollBar.SmallChange = VScrollBar.LargeChange
            End If
        Else
            ' Resetting to 0 before hiding keeps content from staying shifted once no scrolling is
            ' needed.
            VScrollBar.Position = 0
            VScrollBar.Visible = False
        End If

        Call Invalidate()
        Update()
    End Sub

#Region " Properties method"

    Private Sub SetToolTip(ByVal t As String)
        If Not ToolTipComponent Is Nothing Then ToolTipComponent.SetToolTip(Me, t)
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

    <Description("Gets/Sets if background title's group must be drawn. If False only Text and Button of groups will be displayed."), DefaultValue(True), Category("ExplorerBar")> _
    Public Property DrawGroupsBackground() As Boolean
        Get
            Return _dgb
        End Get
        Set(ByVal Value As Boolean)
            ' Group background images are processed again because their appearance depends on this
            ' flag.
            _dgb = Value
            ReloadAllGroupsBackgroundImage()
            RecalculateLayout()
        End Set
    End Property

    <Description("Gets/sets the gradient background colour. Used only if GradientEnabled property is sets to True."), Category("ExplorerBar"), DefaultValue(GetType(System.Drawing.Color), "ControlLightLight")> _
    Public Property GradientColor() As Color
        Get
            Return _lgColor
        End Get
        Set(ByVal Value As Color)
            If Not _lgColor.Equals(Value) Then
                _lgColor = Value
                Invalidate()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(False), Description("Enable/Disable use of background gradient colours.")> _
    Public Property GradientEnabled() As Boolean
        Get
            Return _lgEnable
        End Get
        Set(ByVal newValue As Boolean)
            If _lgEnable <> newValue Then
                _lgEnable = newValue
                VScrollBar.GradientEnabled = newValue
                Invalidate()
            End If
        End Set
    End Property

    <Description("Gets/sets the gradient mode used to draw control background. Used only if GradientEnabled property is sets to True."), DefaultValue(GetType(LinearGradientMode), "Horizontal"), Category("ExplorerBar")> _
    Public Property GradientMode() As LinearGradientMode
        Get
            Return _lgMode
        End Get
        Set(ByVal newValue As LinearGradientMode)
            If _lgMode <> newValue Then
                _lgMode = newValue
                Invalidate()
            End If
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Category("ExplorerBar"), Description("Gets the collection of groups associated with this control.")> _
    Public ReadOnly Property Groups() As ExplorerBarGroups
        Get
            Return _mainContainer
        End Get
    End Property

    <Category("ExplorerBar"), DefaultValue(4), Description("Gets/Seta the margin between control border and groups.")> _
    Public Property GroupsHorizontalMargin() As Integer
        Get
            Return _mg2
        End Get
        Set(ByVal Value As Integer)
            If _mg2 <> Value Then
                _mg2 = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(4), Description("Gets/Seta the vertical margin between control border and groups.")> _
    Public Property GroupsVerticalMargin() As Integer
        Get
            Return _mg3
        End Get
        Set(ByVal Value As Integer)
            If _mg3 <> Value Then
                _mg3 = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(8), Description("Gets/Sets the internal margin from border of group where item will start to draw.")> _
    Public Property ItemsHorizontalMargin() As Integer
        Get
            Return _mg4
        End Get
        Set(ByVal Value As Integer)
            If _mg4 <> Value Then
                _mg4 = Value
                Call RequestLayoutUpdate()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(0), Description("Gets/Sets the vertical spacing between each item of groups")> _
    Public Property ItemsVerticalMargin() As Integer
        Get
            Return _mg5
        End Get
        Set(ByVal Value As Integer)
            If _mg5 <> Value Then
                _mg5 = Value
                Call RecalculateLayout()
            End If
        End Set
    End Property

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

    <Description("Return True if vertical scrollbar is visible."), DefaultValue(19), Category("NetExplorerBar"), Browsable(False)> _
    Public ReadOnly Property ScrollBarVisible() As Boolean
        Get
            Return VScrollBar.Visible
        End Get
    End Property

    <Description("Gets/Sets the text of tooltip associate with the control."), DefaultValue(""), Category("ExplorerBar")> _
    Public Property ToolTipText() As String
        Get
            Return _scrollBarTooltipText
        End Get
        Set(ByVal Value As String)
            _scrollBarTooltipText = Value
        End Set
    End Property

#End Region

#Region " Event handler method"

    Private Sub ParentStructureChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Call CleanResource()
    End Sub

    Private Sub VScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar.Scroll
        Call RecalculateLayout()
    End Sub

#End Region

#Region " Common property/events/method that can not be used because not relevant for the current control"

    ''' <summary>
    ''' Inherited members that do not apply here are hidden from the designer and from IntelliSense.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event AutoSizeChanged As AutoSizeChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Sub OnAutoSizeChanged(ByVal e As EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetAutoSizeMode() As AutoSizeMode
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetAutoSizeMode(ByVal mode As AutoSizeMode)
    End Sub


    ''' <summary>
    ''' The setter is empty, so assignments through this property are ignored.
    ''' </summary>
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
