Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports App.Toggles

Namespace Brarevia.NetExplorerBar
<DefaultProperty("Groups"), DefaultEvent("Click"), ToolboxBitmap(GetType(ExplorerBar), "ExplorerBar.bmp")> _
Partial Public Class ExplorerBar
    Inherits UserControl

    ''' <summary>
    ''' Raised by OnGroupClick after the group's own OnClick has run. This covers mouse clicks,
    ''' keyboard activation and mnemonics alike.
    ''' </summary>
    Public Event GroupClick As GroupClickEventHandler
    ''' <summary>
    ''' Raised by OnItemClick after the item's own OnItemClick has run, so item-level handling
    ''' happens before subscribers of the bar see the click.
    ''' </summary>
    Public Event ItemClick As ItemClickEventHandler

    ''' <summary>
    ''' Checked together with each group's AnimateGroup flag in AnimateGroupExpansion. When either
    ''' is False, the group changes state with a single repaint and no intermediate frames.
    ''' </summary>
    Private m_AnimateGroups As Boolean = True

    ''' <summary>
    ''' Holds a buffer only while AnimateGroupExpansion runs its loop. It is passed to DrawParams on
    ''' every paint, so paints outside an animation receive Nothing here.
    ''' </summary>
    Private m_oAnimBmp As Bitmap = Nothing

    ''' <summary>
    ''' When False, UpdateScrollBarState adds one extra vertical margin to the content height and
    ''' OnPaint draws one rounded frame around all groups. The flag is also passed to group
    ''' measuring and drawing.
    ''' </summary>
    Private m_bDrawGroupsBackground As Boolean = True

    ''' <summary>
    ''' Maps each ItemPanel to its owner. The owner is the bar itself for the panel made in the
    ''' constructor, or the ExplorerBarItem whose hosted control the panel accompanies. GetTabTarget
    ''' and ProcessPanelSelection read it.
    ''' </summary>
    Private m_PanelOwners As Hashtable = New Hashtable
    ''' <summary>
    ''' Reverse map from a host (the bar itself or an item's hosted control) to its ItemPanel.
    ''' ReplaceItemPanel uses it to find the panel to dispose, so entries here and in m_PanelOwners
    ''' must be added and removed together.
    ''' </summary>
    Private m_HostPanels As Hashtable = New Hashtable
    ''' <summary>
    ''' The group or item that currently holds the focus cue, or Nothing. SetSelectedElement
    ''' replaces it, and ClearGroupReferences and ClearItemReferences drop it when that element is
    ''' removed.
    ''' </summary>
    Private m_Focused As Object = Nothing

    ''' <summary>
    ''' Set to ToggleState.First whenever HandleTabNavigation runs, or when the Tab key is down as
    ''' the control gets focus; Second otherwise. IsKeyboardFocusActive reports whether it is First.
    ''' </summary>
    Private m_eFocusSource As ToggleState = ToggleState.Second
    ''' <summary>
    ''' Created in the constructor with a reference to this control and disposed in ClearObjects.
    ''' </summary>
    Private m_oMessageFilter As ExplorerBarMessageFilter

    ''' <summary>
    ''' Starts at the same value DefaultGradientColor returns. DrawBackground uses it only while
    ''' m_GradientEnabled is True.
    ''' </summary>
    Private m_GradientColor As Color = Color.FromKnownColor(KnownColor.ControlLightLight)
    Private m_GradientEnabled As Boolean = False
    Private m_GradientMode As LinearGradientMode = LinearGradientMode.Horizontal
    ''' <summary>
    ''' Owned by this control: created in the constructor, then disposed and set to Nothing in
    ''' ClearObjects. RecalculateLayout and UpdateScrollBarState check for Nothing before using it.
    ''' </summary>
    Private m_Groupes As ExplorerBarGroups = Nothing

    ''' <summary>
    ''' Horizontal inset of the frame that OnPaint draws with DrawGroupsFrame when group backgrounds
    ''' are off.
    ''' </summary>
    Private m_iGroupsHorizontalMargin As Integer = 4
    ''' <summary>
    ''' Vertical gap before the first group and after each group. OnPaint and UpdateScrollBarState
    ''' both add it, and the scroll range only matches what is drawn while both use the same value.
    ''' </summary>
    Private m_iGroupsVerticalMargin As Integer = 4
    Private m_iItemsHorizontalMargin As Integer = 8
    Private m_iItemsVerticalMargin As Integer = 0

    ''' <summary>
    ''' Screen coordinates of the cursor at the last button-less mouse move. OnMouseMove skips hit
    ''' testing when the cursor has not moved since then.
    ''' </summary>
    Private m_oLastCursorPosition As Point
    ''' <summary>
    ''' Element under the pointer at button-down, recorded through SetPressedElement. OnMouseUp
    ''' clicks it only if the release point still hits it, and then clears it.
    ''' </summary>
    Private m_oPressedElement As Object = Nothing
    ''' <summary>
    ''' Element carrying the hover highlight, recorded through SetHoveredElement. OnMouseMove uses
    ''' it to choose the cursor, and OnMouseLeave and OnMouseDown clear its highlight.
    ''' </summary>
    Private m_oHoveredElement As Object = Nothing
    ''' <summary>
    ''' Exposed through Multiline; a change to it triggers RecalculateLayout.
    ''' </summary>
    Private m_bMultiline As Boolean = True

    Private m_sToolTipText As String = ""

    ''' <summary>
    ''' These Shadows constants hide the inherited scroll-state constants from the editor. The bar
    ''' manages its own VerticalScrollBar instead of base auto-scrolling.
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

    ''' <summary>
    ''' Win32 call that reads the live state of a key. IsKeyPressed tests bit &amp;H8000 of the
    ''' result, which is set while the key is held down.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal iKey As Integer) As Integer

    ''' <summary>
    ''' Designer constructor: it runs the parameterless constructor first and then registers with
    ''' the container, so the container disposes the bar together with its other components.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'Set the ControlStyle
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' AllPaintingInWmPaint, UserPaint and OptimizedDoubleBuffer together let OnPaint draw
        ' everything into a buffer without a separate background erase, and ResizeRedraw repaints
        ' the whole client area on every resize.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.ContainerControl, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The message filter receives this control at creation, so it must be created after
        ' InitializeComponent and before any other use.
        m_oMessageFilter = New ExplorerBarMessageFilter(Me)

        m_Groupes = New ExplorerBarGroups(Me)

        'Set up custom controls 
        Dim oPanel As New ItemPanel(Me)
        ' Moves the panel to minus twice its own size on both axes, so it sits outside the client
        ' area and is not seen. For example, a 100x100 panel ends up at (-200,-200).
        oPanel.Left = -oPanel.Width * 2
        oPanel.Top = -oPanel.Height * 2
        Me.Controls.Add(oPanel)
        ' Registered in both maps with the bar itself as owner. ProcessPanelSelection recognises
        ' this owner and returns early.
        m_HostPanels.Add(Me, oPanel)
        m_PanelOwners.Add(oPanel, Me)
    End Sub

#Region " Tab key options."
    ''' <summary>
    ''' Picks the element that Tab or Shift+Tab should move to. With nothing focused, the owner of
    ''' the panel that received the key decides: a panel owned by an item continues from that item,
    ''' while the bar's own panel restarts from the first or last group.
    ''' </summary>
    Private Function GetTabTarget(ByVal oObj As ItemPanel, ByVal bShift As Boolean) As Object
        Dim oNext As Object = Nothing

        If m_Focused Is Nothing Then
            Dim o As Object = m_PanelOwners(oObj)
            If TypeOf o Is ExplorerBarItem Then
                oNext = GetTabNeighbour(o, bShift)
            Else
                oNext = GetTabStart(bShift)
            End If
        Else
            oNext = GetTabNeighbour(m_Focused, bShift)
        End If

        Return oNext
    End Function

    ''' <summary>
    ''' Starting point when focus enters the bar. Forward returns the first group. Backward starts
    ''' at the last group and returns its last visible item if it is expanded, otherwise the group
    ''' itself. An empty collection yields Nothing.
    ''' </summary>
    Private Function GetTabStart(ByVal bShift As Boolean) As Object
        Dim oNext As Object = Nothing

        If bShift = True Then
            For i As Integer = m_Groupes.Count - 1 To 0 Step -1
                If m_Groupes.Item(i).Expanded = True Then
                    oNext = m_Groupes.Item(i).Items.LastVisibleItem()
                End If
                If oNext Is Nothing Then
                    oNext = m_Groupes.Item(i)
                End If
                ' The loop stops at the first candidate found. A group from Item(i) fills oNext
                ' when no item does, so the search does not go past the first group that exists.
                If oNext IsNot Nothing Then Exit For
            Next
        Else
            For i As Integer = 0 To m_Groupes.Count - 1
                oNext = m_Groupes.Item(i)
                If oNext IsNot Nothing Then Exit For
            Next
        End If

        Return oNext
    End Function

    ''' <summary>
    ''' Returns the Tab-order neighbour, or Nothing at either end. From a group, Tab enters its
    ''' first visible item when it is expanded, and Shift+Tab enters the previous group's last
    ''' visible item when that group is expanded, otherwise the previous group itself.
    ''' </summary>
    Private Function GetTabNeighbour(ByVal oObj As Object, ByVal bShift As Boolean) As Object
        Dim oNext As Object = Nothing

        If TypeOf oObj Is ExplorerBarItem Then
            Dim bExit As Boolean
            Dim oGroup As ExplorerBarGroup
            Dim oItem As ExplorerBarItem = oObj

            oGroup = oItem.Group
            bExit = False
            If bShift = True Then
                ' CanHaveAFocus accepts any group, so for an item with a group this loop ends on
                ' its first pass. Shift+Tab from an item therefore lands on the item's own group.
                Do While bExit = False
                    oNext = oGroup
                    If CanHaveAFocus(oNext) = False Then
                        oNext = oGroup.Items.LastVisibleItem()
                        If oNext Is Nothing Then
                            oGroup = m_Groupes.GetPreviousGroup(oGroup)
                            bExit = (oGroup Is Nothing)
                        Else
                            bExit = True
                        End If
                    Else
                        bExit = True
                    End If
                Loop
            Else
                Do
                    ' Moving forward from an item goes to the next group rather than to the next
                    ' item in the same group. Nothing after the last group ends the loop with no
                    ' target.
                    oNext = m_Groupes.GetNextGroup(oGroup)
                    If oNext IsNot Nothing Then
                        ' We pass to a new Group
                        If CanHaveAFocus(oNext) = False Then
                            oGroup = oNext
                            oNext = Nothing
                            oNext = oGroup.Items.FirstVisibleItem()
                            If oNext Is Nothing Then
                                oGroup = m_Groupes.GetNextGroup(oGroup)
                                bExit = (oGroup Is Nothing)
                            Else
                                bExit = True
                            End If
                        Else
                            bExit = True
                        End If
                    Else
                        bExit = True
                    End If
                Loop Until bExit = True
            End If
        Else
            If TypeOf oObj Is ExplorerBarGroup Then
                Dim oGroup As ExplorerBarGroup = oObj
                If bShift = True Then
                    oGroup = m_Groupes.GetPreviousGroup(oGroup)
                    If oGroup IsNot Nothing Then
                        If oGroup.Expanded = True Then
                            oNext = oGroup.Items.LastVisibleItem()
                        End If
                        If oNext Is Nothing Then
                            oNext = oGroup
                        End If
                    End If
                Else
                    ' Example: Tab on an expanded group with visible items A and B returns A. On a
                    ' collapsed group, or one with no visible items, it returns the following
                    ' group, or Nothing after the last group.
                    If oGroup.Expanded = True Then
                        oNext = oGroup.Items.FirstVisibleItem()
                    End If
                    If oNext Is Nothing Then
                        oNext = m_Groupes.GetNextGroup(oGroup)
                    End If
                End If
            End If
        End If

        Return oNext
    End Function

    Friend Function FindGroupByItem(ByVal oItem As ExplorerBarItem) As ExplorerBarGroup
        Return m_Groupes.FindGroupByItem(oItem)
    End Function

    ''' <summary>
    ''' Looks up m_HostPanels with the panel as key. The result is returned only if it is a group or
    ''' item; anything else, including a missing key, gives Nothing.
    ''' </summary>
    Private Function GetLinkedElement(ByVal oPanel As ItemPanel) As Object
        Dim oObj As Object = m_HostPanels(oPanel)
        If IsExplorerElement(oObj) Then
            Return oObj
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Arrow-key navigation, which steps through items one at a time, unlike Tab. Up goes to the
    ''' previous visible item or, from the first one, to its group. Down goes to the next visible
    ''' item or, past the last, to the next group. With nothing focused, it starts at the first
    ''' group.
    ''' </summary>
    Private Function GetAdjacentItem(ByVal oObj As Object, ByVal bUp As Boolean) As Object
        Dim oNext As Object = Nothing

        If m_Focused Is Nothing Then
            oNext = GetTabStart(False)
        ElseIf TypeOf oObj Is ExplorerBarItem Then
            Dim oGroup As ExplorerBarGroup
            Dim oItem As ExplorerBarItem = oObj
            oGroup = oItem.Group
            If bUp = True Then
                ' Items of a collapsed group are not candidates, so Up from such an item goes
                ' straight to its group.
                If oGroup.Expanded = True Then
                    oNext = oGroup.Items.PreviousVisibleItem(oItem)
                End If
                If oNext Is Nothing Then
                    oNext = oGroup
                End If
            Else
                If oGroup.Expanded = True Then
                    oNext = oItem.Group.Items.NextVisibleItem(oItem)
                End If
                If oNext Is Nothing Then
                    oNext = m_Groupes.GetNextGroup(oGroup)
                End If
            End If
        Else
            ' Groups and other elements use the Tab neighbour, with bUp acting as the Shift flag.
            oNext = GetTabNeighbour(oObj, bUp)
        End If

        Return oNext
    End Function

    ''' <summary>
    ''' True only for a non-null group or item. The owner maps also hold the bar itself, which this
    ''' rejects.
    ''' </summary>
    Private Function IsExplorerElement(ByVal oObj As Object) As Boolean
        If oObj IsNot Nothing Then
            If (TypeOf oObj Is ExplorerBarGroup) OrElse (TypeOf oObj Is ExplorerBarItem) Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' A non-null group can always take focus, an item only when its CanActivate returns True, and
    ''' anything else, including Nothing, cannot.
    ''' </summary>
    Private Function CanHaveAFocus(ByVal oObj As Object) As Boolean
        If oObj IsNot Nothing Then
            If TypeOf oObj Is ExplorerBarGroup Then
                Return True
            End If
            If TypeOf oObj Is ExplorerBarItem Then
                Return CType(oObj, ExplorerBarItem).CanActivate()
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Groups are hit-tested on their title only, so a press in a group's item area never counts as
    ''' a hit on the group.
    ''' </summary>
    Private Function HitTestElement(ByVal oObj As Object, ByVal oPoint As Point) As Boolean
        If oObj IsNot Nothing Then
            If TypeOf oObj Is ExplorerBarGroup Then
                Return CType(oObj, ExplorerBarGroup).HitTestTitle(oPoint)
            End If
            If TypeOf oObj Is ExplorerBarItem Then
                Return CType(oObj, ExplorerBarItem).HitTest(oPoint)
            End If
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Returns the first group in collection order whose title contains the point, or Nothing.
    ''' </summary>
    Private Function FindGroupByPoint(ByVal oPoint As Point) As ExplorerBarGroup
        Dim oGroup As ExplorerBarGroup = Nothing
        Dim oTmp As ExplorerBarGroup

        For Each oTmp In m_Groupes
            If oTmp.HitTestTitle(oPoint) = True Then
                oGroup = oTmp
                Exit For
            End If
        Next

        Return oGroup
    End Function

    ''' <summary>
    ''' Only items of expanded groups are tested. The inner Exit For leaves the item loop, and the
    ''' check after it leaves the group loop, so the first hit in collection order wins.
    ''' </summary>
    Private Function FindItemByPoint(ByVal oPoint As Point) As ExplorerBarItem
        Dim oItem As ExplorerBarItem = Nothing

        For Each oGrp As ExplorerBarGroup In m_Groupes
            For Each oIt As ExplorerBarItem In oGrp.Items
                If oGrp.Expanded = True Then
                    If oIt.HitTest(oPoint) = True Then
                        oItem = oIt
                        Exit For
                    End If
                End If
            Next
            If oItem IsNot Nothing Then Exit For
        Next

        Return oItem
    End Function

#Region " Tab key/Mnemonic keys options."
    ''' <summary>
    ''' Returns True when the key was consumed. Tab and Shift+Tab move the focus cue to
    ''' GetTabTarget's result. Any other key sent here clicks the focused element if it can take
    ''' focus.
    ''' </summary>
    Friend Function HandleTabNavigation(ByVal oObj As ItemPanel, ByVal sKey As Keys) As Boolean
        'Manage the tab key selection
        Dim bProcessed As Boolean

        m_eFocusSource = ToggleState.First
        bProcessed = False
        If (sKey = Keys.Tab) OrElse (sKey = (Keys.Shift Or Keys.Tab)) Then
            ' sKey combines modifier flags with the key code, so Shift is detected by masking
            ' rather than by comparison.
            Dim oNext As Object = GetTabTarget(oObj, (sKey And Keys.Shift) = Keys.Shift)
            If oNext IsNot Nothing Then
                ShowFocusFor(oNext, True)
                bProcessed = True
            Else
                ' At the end of the Tab order, the cue is removed from the current element and
                ' False is returned, leaving the key to normal focus movement.
                If m_Focused IsNot Nothing Then
                    ShowFocusFor(m_Focused, False)
                End If
            End If
            If m_eFocusSource <> ToggleState.First Then
                m_eFocusSource = ToggleState.First
                Me.Invalidate()
            End If
        Else
            If m_Focused IsNot Nothing Then
                If CanHaveAFocus(m_Focused) = True Then
                    PerformFocusedClick()
                    bProcessed = True
                End If
            End If
        End If

        Return bProcessed
    End Function

    ''' <summary>
    ''' Returning True for Tab, the arrows and Enter makes WinForms deliver these keys to the
    ''' control's key handling instead of using them to move between controls.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim bOK As Boolean = False
        Select Case keyData
            Case Keys.Tab, Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Enter
                bOK = True
            Case Else
                bOK = MyBase.IsInputKey(keyData)
        End Select

        Return bOK
    End Function

    Private Function IsKeyPressed(ByVal sKey As Keys) As Boolean
        Dim i As Integer = GetAsyncKeyState(sKey)
        ' GetAsyncKeyState reads the key state at the moment of the call, not the state carried
        ' with the current message, so this reports whether the key is physically held right now.
        Return ((i And &H8000) <> 0)
    End Function

    ''' <summary>
    ''' Passes both the full width and the width left beside the scroll bar. This lets measuring
    ''' cover both layouts that GetHeightWithScroll and GetHeightWithoutScroll report.
    ''' </summary>
    Private Function CreateMeasureItemParams(ByVal oGraphics As Graphics) As MeasureItemParams
        Dim iWidth As Integer = Me.Size.Width
        Dim iWidthWithScroll As Integer = Me.Size.Width - VerticalScrollBar.Width
        Return New MeasureItemParams(oGraphics, Me.Font, iWidth, iWidthWithScroll, m_bDrawGroupsBackground)
    End Function

    Friend ReadOnly Property HoveredElement() As Object
        Get
            ' Friend read-only access to m_oHoveredElement.
            Return m_oHoveredElement
        End Get
    End Property

    <Description("Enable/Disable text multiline drawing of items on groups."), DefaultValue(True), Category("ExplorerBar")> _
    Public Property Multiline() As Boolean
        Get
            Return m_bMultiline
        End Get
        Set(ByVal value As Boolean)
            ' Layout is recalculated only on a real change, since re-measuring every group is not
            ' cheap.
            If Not value.Equals(m_bMultiline) Then
                m_bMultiline = value
                RecalculateLayout()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Groups are searched in order, and each group's own mnemonic is checked before its items, so
    ''' a group wins over its items and an earlier group over a later one. The match is focused and
    ''' clicked with MouseButtons.None at the current cursor position. Without a match, the base
    ''' class handles the character.
    ''' </summary>
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        Dim bHandled As Boolean = False
        Dim oGrp As ExplorerBarGroup, oIt As ExplorerBarItem
        Dim oGCA As GroupClickEventArgs
        Dim oICA As ItemClickEventArgs

        For Each oGrp In m_Groupes
            If oGrp.ContainsMnemonic(charCode) = True Then
                oGrp.Focused = True
                'Send message here
                oGCA = New GroupClickEventArgs(oGrp, MouseButtons.None, Me.PointToClient(System.Windows.Forms.Cursor.Position))
                Try
                    OnGroupClick(oGCA)
                Finally
                    ' The event args are disposed through IDisposable as soon as handlers return,
                    ' so handlers must not keep a reference to them.
                    If oGCA IsNot Nothing Then DirectCast(oGCA, IDisposable).Dispose()
                End Try

                bHandled = True
                Exit For
            Else
                For Each oIt In oGrp.Items
                    If oIt.ContainsMnemonic(charCode) = True Then
                        oIt.Focused = True
                        'Send message here
                        oICA = New ItemClickEventArgs(oIt, MouseButtons.None, Me.PointToClient(System.Windows.Forms.Cursor.Position))
                        Try
                            OnItemClick(oICA)
                        Finally
                            If oICA IsNot Nothing Then DirectCast(oICA, IDisposable).Dispose()
                        End Try
                        bHandled = True
                        Exit For
                    End If
                Next
                ' Stops the group loop once an item has matched; the inner Exit For only leaves
                ' the item loop.
                If bHandled = True Then Exit For
            End If
        Next

        If bHandled = True Then
            Return True
        Else
            Return MyBase.ProcessMnemonic(charCode)
        End If
    End Function

    Friend Function IsKeyboardFocusActive() As Boolean
        ' True only after Tab navigation or a Tab-driven focus entry, as recorded in
        ' m_eFocusSource.
        Return m_eFocusSource = ToggleState.First
    End Function
#End Region

#Region " General Events and Functions."
    ''' <summary>
    ''' Keyboard activation: no mouse button, with the screen cursor position converted to client
    ''' coordinates.
    ''' </summary>
    Private Sub PerformFocusedClick()
        Me.PerformFocusedClick(MouseButtons.None, Me.PointToClient(System.Windows.Forms.Cursor.Position))
    End Sub

    ''' <summary>
    ''' A group clicked with the left button or from the keyboard toggles its expansion, with
    ''' animation, before GroupClick is raised; other buttons only raise the event. Items only raise
    ''' ItemClick. Nothing happens when no element is focused or the focused item cannot activate.
    ''' </summary>
    Private Sub PerformFocusedClick(ByVal oButton As MouseButtons, ByVal oPoint As Point)
        If m_Focused IsNot Nothing Then
            If CanHaveAFocus(m_Focused) = True Then
                If TypeOf m_Focused Is ExplorerBarGroup Then
                    Dim oGrp As ExplorerBarGroup = m_Focused
                    If (oButton = MouseButtons.None) OrElse (oButton = MouseButtons.Left) Then
                        If CanHaveAFocus(m_Focused) = True Then
                            AnimateGroupExpansion(oGrp)
                        End If
                    End If

                    Dim oE As GroupClickEventArgs
                    oE = New GroupClickEventArgs(oGrp, oButton, oPoint)
                    Try
                        OnGroupClick(oE)
                    Finally
                        If oE IsNot Nothing Then DirectCast(oE, IDisposable).Dispose()
                    End Try
                Else
                    Dim oItem As ExplorerBarItem = m_Focused
                    Dim oE As ItemClickEventArgs

                    oE = New ItemClickEventArgs(oItem, oButton, oPoint)
                    Try
                        OnItemClick(oE)
                    Finally
                        If oE IsNot Nothing Then DirectCast(oE, IDisposable).Dispose()
                    End Try
                End If
            End If
        End If
    End Sub

    <Description("Gets the default gradient color.")> _
    Public Shared ReadOnly Property DefaultGradientColor() As Color
        Get
            ' Returns the same colour m_GradientColor starts with.
            Return Color.FromKnownColor(KnownColor.ControlLightLight)
        End Get
    End Property

    ''' <summary>
    ''' With the gradient disabled, both colours are BackColor, so the same brush gives a plain
    ''' fill. Painting is skipped when a BackgroundImage is set, and for zero width, from which a
    ''' LinearGradientBrush cannot be built.
    ''' </summary>
    Private Sub DrawBackground(ByVal oGraphics As Graphics, ByVal oRect As Rectangle)
        If Me.BackgroundImage Is Nothing AndAlso oRect.Width > 0 Then
            Dim oColor1 As Color = Me.BackColor
            Dim oColor2 As Color
            If m_GradientEnabled Then
                oColor2 = m_GradientColor
            Else
                oColor2 = Me.BackColor
            End If
            Using oBrush As New LinearGradientBrush(oRect, oColor1, oColor2, m_GradientMode)
                oGraphics.FillRectangle(oBrush, oRect)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Draws a white outline with corners cut by 2 pixels, one pixel outside the frame. Example:
    ''' margin 4, width 200, top 4 and height 100 give left 3, top 3, right 196 and bottom 104.
    ''' </summary>
    Private Sub DrawGroupsFrame(ByVal oGraphics As Graphics, ByVal oRect As Rectangle, ByVal iTop As Integer, ByVal iHeight As Integer, ByVal iMargin As Integer)
        Dim oFrame As New Rectangle(iMargin, iTop, oRect.Width - iMargin * 2, iHeight)
        Dim iBottom, iLeft, iRight, iTopLine As Integer
        Using oBrush As Brush = New SolidBrush(Color.Transparent)
            oGraphics.FillRectangle(oBrush, oFrame)
        End Using
        iLeft = iMargin - 1
        iTopLine = iTop - 1
        iRight = iLeft + oRect.Width - iMargin * 2 + 1
        iBottom = iTopLine + iHeight + 1
        Using oPath As New GraphicsPath
            oPath.AddLine(iLeft, iTopLine + 2, iLeft + 2, iTopLine)
            oPath.AddLine(iLeft + 2, iTopLine, iRight - 2, iTopLine)
            oPath.AddLine(iRight - 2, iTopLine, iRight, iTopLine + 2)
            oPath.AddLine(iRight, iTopLine + 2, iRight, iBottom - 2)
            oPath.AddLine(iRight, iBottom - 2, iRight - 2, iBottom)
            oPath.AddLine(iRight - 2, iBottom, iLeft + 2, iBottom)
            oPath.AddLine(iLeft + 2, iBottom, iLeft, iBottom - 2)
            oPath.CloseFigure()
            oGraphics.DrawPath(Pens.White, oPath)
        End Using
    End Sub

    ''' <summary>
    ''' Only groups that have a background image are reprocessed, and a single Invalidate afterwards
    ''' covers them all.
    ''' </summary>
    Private Sub UpdateGroupsBackgroundImages()
        For Each oGrp As ExplorerBarGroup In m_Groupes
            If oGrp.BackgroundImage IsNot Nothing Then
                UpdateGroupBackgroundImage(oGrp)
            End If
        Next
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Sets the Focused flag of a group or item; any other object, or Nothing, is ignored.
    ''' ShowMouseDownFor and ShowMouseOverFor below do the same for the MouseDown and MouseOver
    ''' flags.
    ''' </summary>
    Private Sub ShowFocusFor(ByVal oObj As Object, ByVal bShow As Boolean)
        If oObj IsNot Nothing Then
            If TypeOf oObj Is ExplorerBarGroup Then
                Dim oGrp As ExplorerBarGroup = oObj
                oGrp.Focused = bShow
            ElseIf TypeOf oObj Is ExplorerBarItem Then
                Dim oIt As ExplorerBarItem = oObj
                oIt.Focused = bShow
            End If
        End If
    End Sub

    Private Sub ShowMouseDownFor(ByVal oObj As Object, ByVal bShow As Boolean)
        If oObj IsNot Nothing Then
            If TypeOf oObj Is ExplorerBarGroup Then
                Dim oGrp As ExplorerBarGroup = oObj
                oGrp.MouseDown = bShow
            ElseIf TypeOf oObj Is ExplorerBarItem Then
                Dim oIt As ExplorerBarItem = oObj
                oIt.MouseDown = bShow
            End If
        End If
    End Sub

    Private Sub ShowMouseOverFor(ByVal oObj As Object, ByVal bShow As Boolean)
        If oObj IsNot Nothing Then
            If TypeOf oObj Is ExplorerBarGroup Then
                Dim oGrp As ExplorerBarGroup = oObj
                oGrp.MouseOver = bShow
            ElseIf TypeOf oObj Is ExplorerBarItem Then
                Dim oIt As ExplorerBarItem = oObj
                oIt.MouseOver = bShow
            End If
        End If
    End Sub

#End Region

#Region " Collection and Painting options."
    ''' <summary>
    ''' Toggles the group's expanded state. Each height is read for the layout that matches the
    ''' scroll bar's current visibility. When collapsing, both heights are read before
    ''' SetExpandedState(False). When expanding, the end height is read after
    ''' SetExpandedState(True). The scroll bar is updated before animating, so every frame paints
    ''' with the new range.
    ''' </summary>
    Friend Sub AnimateGroupExpansion(ByVal oGrp As ExplorerBarGroup)
        If Me.Disposing = True Then Exit Sub

        Dim bVisible As Boolean = VerticalScrollBar.Visible
        Dim iSign As Double
        Dim startScroll As Integer = 0
        Dim endScroll As Integer = 0

        If oGrp.Expanded Then
            If bVisible Then startScroll = oGrp.GetHeightWithScroll() Else startScroll = oGrp.GetHeightWithoutScroll()
            If bVisible Then
                endScroll = oGrp.GetCollapsedHeightWithScroll()
            Else
                endScroll = oGrp.GetCollapsedHeight()
            End If

            oGrp.SetExpandedState(False)
        Else
            If bVisible Then startScroll = oGrp.GetCollapsedHeightWithScroll() Else startScroll = oGrp.GetCollapsedHeight()
            oGrp.SetExpandedState(True)
            If bVisible Then endScroll = oGrp.GetHeightWithScroll() Else endScroll = oGrp.GetHeightWithoutScroll()
        End If

        ' +1 when the group grows, -1 when it shrinks, and 0 when both heights are equal, in which
        ' case the loop below does not run.
        iSign = Math.Sign(endScroll - startScroll)
        UpdateScrollBarState()

        If oGrp.AnimateGroup = True Then
            If m_AnimateGroups = True Then
                'Do animation
                'Clear the bitmap
                If m_oAnimBmp IsNot Nothing Then
                    m_oAnimBmp.Dispose()
                    m_oAnimBmp = Nothing
                End If

                If startScroll > endScroll Then
                    ' The buffer is as wide as the client area and as tall as the larger of the
                    ' two heights.
                    m_oAnimBmp = New Bitmap(Me.ClientRectangle.Width, startScroll, Imaging.PixelFormat.Format32bppArgb)
                Else
                    m_oAnimBmp = New Bitmap(Me.ClientRectangle.Width, endScroll, Imaging.PixelFormat.Format32bppArgb)
                End If
                oGrp.SetAnimationFlags(iSign > 0, iSign < 0)
                Dim iHeight As Integer = startScroll
                Dim iStep As Integer = CInt(iSign)
                ' The first step is half the item count, at least 1. Each frame, the step then
                ' grows by CInt(iSign) while iSign grows by 25%. Example: 6 items expanding from
                ' 20 to 80 take steps 3, 4, 5, 7, 9, 11, 14 and a clamped 7, giving heights 23,
                ' 27, 32, 39, 48, 59, 73 and 80.
                iStep = iStep * Math.Max(1, oGrp.Items.Count \ 2)
                Dim iAlpha As Integer = 255
                Do While iHeight <> endScroll
                    iHeight = iHeight + iStep
                    If iSign > 0 Then
                        ' When expanding, alpha rises with progress; in the example the first
                        ' frame gets 255*3\60 = 12. When collapsing, it falls from 255 toward 0.
                        ' The offset is negative, measured from the final height when expanding
                        ' and from the starting height when collapsing.
                        iAlpha = 255 * (iHeight - startScroll) \ (endScroll - startScroll)
                        oGrp.SetPositionAndAlpha(iHeight - endScroll, iAlpha)
                    Else
                        iAlpha = 255 * (iHeight - endScroll) \ (startScroll - endScroll)
                        oGrp.SetPositionAndAlpha(iHeight - startScroll, iAlpha)
                    End If
                    ' Invalidate followed by Update paints each frame synchronously, since the
                    ' loop keeps the UI thread busy until it ends.
                    Me.Invalidate()
                    Me.Update()
                    iStep = iStep + CInt(iSign)
                    iSign = iSign * 1.25

                    If iSign > 0 Then
                        ' Clamps the last step so iHeight lands exactly on endScroll, which is
                        ' what ends the loop's <> test.
                        If iHeight + iStep > endScroll Then
                            iStep = endScroll - iHeight
                        End If
                    Else
                        If iHeight + iStep < endScroll Then
                            iStep = endScroll - iHeight
                        End If
                    End If
                Loop
                ' Both animation flags are cleared once endScroll is reached, before the buffer is
                ' released.
                oGrp.SetAnimationFlags(False, False)

                'Clear the bitmap
                m_oAnimBmp.Dispose()
                m_oAnimBmp = Nothing
            End If
        End If

        Me.Invalidate()
        Me.Update()
    End Sub

    Private Function GetWorkingGraphics() As Graphics
        ' A Graphics is returned only when the control is not disposing, is on its own thread and
        ' has a handle. Callers must handle Nothing and dispose the result.
        If (Me.Disposing = False) AndAlso (Me.InvokeRequired = False) Then
            If Me.IsHandleCreated = True Then
                Return System.Drawing.Graphics.FromHwnd(Me.Handle)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Teardown called from HandleDisposed. It empties and releases both panel maps, drops the
    ''' element references, and disposes the groups, the animation buffer and the message filter.
    ''' Afterwards m_Groupes is Nothing, which RecalculateLayout checks.
    ''' </summary>
    Private Sub ClearObjects()
        'Clear containers
        If m_PanelOwners IsNot Nothing Then
            m_PanelOwners.Clear()
            m_PanelOwners = Nothing
        End If
        If m_HostPanels IsNot Nothing Then
            m_HostPanels.Clear()
            m_HostPanels = Nothing
        End If

        If m_Focused IsNot Nothing Then
            m_Focused = Nothing
        End If
        If m_oHoveredElement IsNot Nothing Then
            m_oHoveredElement = Nothing
        End If
        If m_oPressedElement IsNot Nothing Then
            m_oPressedElement = Nothing
        End If

        If m_Groupes IsNot Nothing Then
            m_Groupes.Dispose()
            m_Groupes = Nothing
        End If

        If m_oAnimBmp IsNot Nothing Then
            m_oAnimBmp.Dispose()
            m_oAnimBmp = Nothing
        End If

        If m_oMessageFilter IsNot Nothing Then
            m_oMessageFilter.Dispose()
            m_oMessageFilter = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Scrolls until the group is in view. Group Top is compared with the scroll position, so it is
    ''' in content coordinates. Example: Top 300, height 80, client 200 and position 50 give 380
    ''' &gt; 250, and since 80 &lt; 200 the position becomes 180. A group taller than the view is
    ''' aligned by its top minus the margin. Integer.MinValue in Top means no position, and nothing
    ''' scrolls.
    ''' </summary>
    Friend Sub ScrollGroupIntoView(ByVal oGroup As ExplorerBarGroup)
        If (Me.Disposing = False) Then
            If (VerticalScrollBar.Visible AndAlso oGroup IsNot Nothing) And (oGroup.Top <> Integer.MinValue) Then
                If (oGroup.Top < VerticalScrollBar.Position) Then
                    VerticalScrollBar.Position = oGroup.Top - m_iGroupsVerticalMargin
                    Me.Invalidate()
                ElseIf oGroup.Top + oGroup.GetHeightWithScroll() > Me.ClientRectangle.Height + VerticalScrollBar.Position Then
                    If oGroup.GetHeightWithScroll() < Me.ClientRectangle.Height Then
                        VerticalScrollBar.Position = (oGroup.Top + oGroup.GetHeightWithScroll()) - Me.ClientRectangle.Height
                        Me.Invalidate()
                    Else
                        VerticalScrollBar.Position = oGroup.Top - m_iGroupsVerticalMargin
                        Me.Invalidate()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike groups, item Top is compared with 0 and the client height, so it is relative to the
    ''' visible area, and the position is shifted by the overhang. Example: Top 190,
    ''' HeightWithScroll 20 and client 200 move the position down by 10.
    ''' </summary>
    Friend Sub ScrollItemIntoView(ByVal oItem As ExplorerBarItem)
        If (Me.Disposing = False) Then
            If (VerticalScrollBar.Visible AndAlso oItem IsNot Nothing) And (oItem.Top <> Integer.MinValue) Then
                If (oItem.Top < 0) Then
                    ' Item is top
                    VerticalScrollBar.Position = VerticalScrollBar.Position + oItem.Top
                    Me.Invalidate()
                ElseIf (oItem.Top + oItem.HeightWithScroll) > Me.ClientRectangle.Height Then
                    VerticalScrollBar.Position = VerticalScrollBar.Position + ((oItem.Top + oItem.HeightWithScroll) - Me.ClientRectangle.Height)
                    Me.Invalidate()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles selection arriving at an ItemPanel; the bar's own panel is ignored. For an owner
    ''' that is a group or item, the focus cue is cleared and focus restarts from GetTabStart, going
    ''' backward if Shift is held. Other owners go through GetAdjacentItem, with the Shift state as
    ''' the direction. The result becomes m_Focused and receives the cue.
    ''' </summary>
    Friend Sub ProcessPanelSelection(ByVal oPanel As ItemPanel)
        If (Me.Disposing = False) Then
            Dim oNext As Object = Nothing
            Dim oOwner As Object = m_PanelOwners(oPanel)
            If oOwner IsNot Nothing Then
                If oOwner Is Me Then
                    Return
                End If
                If IsExplorerElement(oOwner) Then
                    If m_Focused IsNot Nothing Then
                        ShowFocusFor(m_Focused, False)
                        m_Focused = Nothing
                    End If
                    oNext = GetTabStart(IsKeyPressed(Keys.ShiftKey))
                Else
                    oNext = GetAdjacentItem(oOwner, IsKeyPressed(Keys.ShiftKey))
                End If
                If oNext IsNot Nothing Then
                    m_Focused = oNext
                    ShowFocusFor(m_Focused, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Up and Down move the focus cue using GetAdjacentItem from m_Focused. Other keys have no
    ''' effect here.
    ''' </summary>
    Friend Sub HandleArrowKeys(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim oNext As Object = Nothing
        Select Case e.KeyCode
            Case Keys.Up
                oNext = GetAdjacentItem(m_Focused, True)
            Case Keys.Down
                oNext = GetAdjacentItem(m_Focused, False)
        End Select
        If oNext IsNot Nothing Then
            ShowFocusFor(oNext, True)
        End If
    End Sub

    ''' <summary>
    ''' Works on a clone, so the group's own image stays untouched. With BackgroundImageTransparent
    ''' set, the colour of the top-left pixel becomes transparent throughout. A group without an
    ''' image gets Nothing as its processed image.
    ''' </summary>
    Friend Sub UpdateGroupBackgroundImage(ByVal oGrp As ExplorerBarGroup)
        If (Me.Disposing = False) Then
            Dim oBmp As Bitmap = Nothing
            If oGrp.BackgroundImage IsNot Nothing Then
                oBmp = CType(oGrp.BackgroundImage.Clone(), Bitmap)
                If oGrp.BackgroundImageTransparent Then
                    oBmp.MakeTransparent(oBmp.GetPixel(0, 0))
                End If
            End If
            oGrp.ProcessedBackgroundImage = oBmp
            Me.Invalidate()
        End If
    End Sub

    Friend Sub RequestRedraw()
        If (Me.Disposing = False) Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Called for a group leaving the bar. It drops the hover, pressed and focus references to it
    ''' so later mouse or key handling cannot reach it, then lays out again.
    ''' </summary>
    Friend Sub ClearGroupReferences(ByVal oGrp As ExplorerBarGroup)
        If (Me.Disposing = False) Then
            If m_oHoveredElement Is oGrp Then
                m_oHoveredElement = Nothing
            End If
            If m_oPressedElement Is oGrp Then
                m_oPressedElement = Nothing
            End If
            If m_Focused Is oGrp Then
                m_Focused = Nothing
            End If
            RecalculateLayout()
        End If
    End Sub

    ''' <summary>
    ''' Re-measures every group when a Graphics is available, then refreshes the scroll bar in any
    ''' case. Before the handle exists, measurement is skipped and the groups' existing heights feed
    ''' the scroll range.
    ''' </summary>
    Friend Sub RecalculateLayout()
        If m_Groupes IsNot Nothing Then
            Using oGraphics As Graphics = GetWorkingGraphics()
                If oGraphics IsNot Nothing Then
                    Using oParams As MeasureItemParams = CreateMeasureItemParams(oGraphics)
                        For Each oGrp As ExplorerBarGroup In m_Groupes
                            oGrp.MeasureHeight(oParams)
                        Next
                    End Using
                End If
            End Using
        End If
        UpdateScrollBarState()
    End Sub

    ''' <summary>
    ''' Re-measures only the group that contains the item, then refreshes the scroll bar. It does
    ''' nothing without a Graphics, or when the item belongs to no group.
    ''' </summary>
    Friend Sub RemeasureItemGroup(ByVal oItem As ExplorerBarItem)
        Using oGraphics As Graphics = GetWorkingGraphics()
            If oGraphics IsNot Nothing Then
                Dim oGrp As ExplorerBarGroup = m_Groupes.FindGroupByItem(oItem)
                If oGrp IsNot Nothing Then
                    Using oParams As MeasureItemParams = CreateMeasureItemParams(oGraphics)
                        oGrp.MeasureHeight(oParams)
                    End Using
                    UpdateScrollBarState()
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Clears the cue on the previous element unless it is the same object, then records the new
    ''' one. This method does not set the cue on oObj itself. SetPressedElement and
    ''' SetHoveredElement follow the same pattern with their own flags.
    ''' </summary>
    Friend Sub SetSelectedElement(ByVal oObj As Object)
        If (Me.Disposing = False) Then
            If m_Focused IsNot Nothing AndAlso m_Focused IsNot oObj Then
                ShowFocusFor(m_Focused, False)
            End If
            m_Focused = oObj
        End If
    End Sub

    Friend Sub SetPressedElement(ByVal oObj As Object)
        If (Me.Disposing = False) Then
            If m_oPressedElement IsNot Nothing AndAlso m_oPressedElement IsNot oObj Then
                ShowMouseDownFor(m_oPressedElement, False)
            End If
            m_oPressedElement = oObj
        End If
    End Sub

    Friend Sub SetHoveredElement(ByVal oObj As Object)
        If (Me.Disposing = False) Then
            If m_oHoveredElement IsNot Nothing AndAlso m_oHoveredElement IsNot oObj Then
                ShowMouseOverFor(m_oHoveredElement, False)
            End If
            m_oHoveredElement = oObj
        End If
    End Sub

    Friend Sub HandleItemRedraw(ByVal oItem As ExplorerBarItem)
        If (Me.Disposing = False) Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Item counterpart of ClearGroupReferences. It drops every stored reference to the removed
    ''' item before laying out again.
    ''' </summary>
    Friend Sub ClearItemReferences(ByVal oItem As ExplorerBarItem)
        If (Me.Disposing = False) Then
            ' Remove the mouse over reference to the item
            If m_oHoveredElement Is oItem Then
                m_oHoveredElement = Nothing
            End If

            If m_oPressedElement Is oItem Then
                m_oPressedElement = Nothing
            End If

            If m_Focused Is oItem Then
                m_Focused = Nothing
            End If

            RecalculateLayout()
        End If
    End Sub

    ''' <summary>
    ''' Same as RecalculateLayout, but skipped while the control is disposing.
    ''' </summary>
    Friend Sub RecalculateLayoutIfReady()
        If (Me.Disposing = False) Then
            RecalculateLayout()
        End If
    End Sub

    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        ' The scroll bar's background is derived from BackColor through two lightening steps, so
        ' it follows the control's colour.
        VerticalScrollBar.BackColor = ControlPaint.Light(ControlPaint.LightLight(Me.BackColor))
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        License.CheckLicense()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        ' Reuses the size-change path, which re-measures every group with the new font.
        OnSizeChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' The async key state tells whether Tab caused this focus change. Shift then picks the
        ' last group instead of the first, and an empty collection gets no cue.
        If IsKeyPressed(Keys.Tab) Then
            m_eFocusSource = ToggleState.First
        Else
            m_eFocusSource = ToggleState.Second
        End If
        If m_Groupes.Count > 0 Then
            If IsKeyPressed(Keys.ShiftKey) Then
                m_Groupes(m_Groupes.Count - 1).Focused = True
            Else
                m_Groupes(0).Focused = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' An override must call the base to keep both the group's own OnClick and the GroupClick
    ''' event.
    ''' </summary>
    Protected Overridable Sub OnGroupClick(ByVal e As GroupClickEventArgs)
        e.Group.OnClick(e)
        RaiseEvent GroupClick(Me, e)
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        ' Measuring needs a window handle (see GetWorkingGraphics), so layout and background
        ' images are refreshed once the handle exists.
        OnSizeChanged(EventArgs.Empty)
        UpdateGroupsBackgroundImages()
    End Sub

    Protected Overridable Sub OnItemClick(ByVal e As ItemClickEventArgs)
        e.Item.OnItemClick(e)
        RaiseEvent ItemClick(Me, e)
    End Sub

    ''' <summary>
    ''' Swaps the control hosted by an item. The old control's panel is removed from both maps and
    ''' from Controls, then disposed, and the old control is hidden. A new control not yet in
    ''' Controls is added with a fresh off-screen panel owned by the item; a new control already
    ''' present gets no panel.
    ''' </summary>
    Friend Sub ReplaceItemPanel(ByVal oItem As ExplorerBarItem, ByVal oOldControl As Control, ByVal oNewControl As Control)
        Dim oPanel As ItemPanel = Nothing
        If oOldControl IsNot Nothing Then
            If m_HostPanels.ContainsKey(oOldControl) Then
                oPanel = CType(m_HostPanels(oOldControl), ItemPanel)
                m_PanelOwners.Remove(oPanel)
                Me.Controls.Remove(oPanel)
                m_HostPanels.Remove(oOldControl)
                oPanel.Dispose()
                oPanel = Nothing
            End If
            oOldControl.Visible = False
        End If
        If oNewControl IsNot Nothing Then
            If Not Me.Controls.Contains(oNewControl) Then
                Me.Controls.Add(oNewControl)
                oPanel = New ItemPanel(Me)
                oPanel.Left = -oPanel.Width * 2
                oPanel.Top = -oPanel.Height * 2
                m_HostPanels.Add(oNewControl, oPanel)
                m_PanelOwners.Add(oPanel, oItem)
                Me.Controls.Add(oPanel)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the hover and pressed flags on the group title or item under the pointer. A press on
    ''' empty space only clears the highlight of the element currently recorded as hovered.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        Dim oGrp As ExplorerBarGroup
        Dim oPoint As New Point(e.X, e.Y)
        oGrp = FindGroupByPoint(oPoint)
        If oGrp IsNot Nothing Then
            oGrp.MouseOver = True
            oGrp.MouseDown = True
        Else
            Dim oIt As ExplorerBarItem = FindItemByPoint(oPoint)
            If oIt IsNot Nothing Then
                oIt.MouseOver = True
                oIt.MouseDown = True
            ElseIf m_oHoveredElement IsNot Nothing Then
                If TypeOf m_oHoveredElement Is ExplorerBarGroup Then
                    CType(m_oHoveredElement, ExplorerBarGroup).MouseOver = False
                ElseIf TypeOf m_oHoveredElement Is ExplorerBarItem Then
                    CType(m_oHoveredElement, ExplorerBarItem).MouseOver = False
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        ' Leaving the control clears both the highlight and the stored hover reference.
        If m_oHoveredElement IsNot Nothing Then
            If TypeOf m_oHoveredElement Is ExplorerBarGroup Then
                CType(m_oHoveredElement, ExplorerBarGroup).MouseOver = False
            ElseIf TypeOf m_oHoveredElement Is ExplorerBarItem Then
                CType(m_oHoveredElement, ExplorerBarItem).MouseOver = False
            End If
            m_oHoveredElement = Nothing
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Runs only with no button held, so moving the mouse after a press leaves the hover state
        ' and the cursor as they were.
        If e.Button = MouseButtons.None Then
            If System.Windows.Forms.Cursor.Position <> m_oLastCursorPosition Then
                Dim oGrp As ExplorerBarGroup
                Dim oPoint As New Point(e.X, e.Y)
                oGrp = FindGroupByPoint(oPoint)
                If oGrp IsNot Nothing Then
                    oGrp.MouseOver = True
                    SetToolTipText(oGrp.ToolTipText)
                Else
                    Dim oIt As ExplorerBarItem = FindItemByPoint(oPoint)
                    If oIt IsNot Nothing Then
                        oIt.MouseOver = True
                        SetToolTipText(oIt.ToolTipText)
                    Else
                        ' Over empty space, SetHoveredElement(Nothing) clears the previous
                        ' highlight and the tooltip is emptied.
                        SetHoveredElement(Nothing)
                        SetToolTipText("")
                    End If
                End If
            End If
            ' The hand cursor is used only over elements that can take focus; items whose
            ' CanActivate is False keep the default cursor.
            If m_oHoveredElement IsNot Nothing AndAlso CanHaveAFocus(m_oHoveredElement) Then
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default
            End If
            m_oLastCursorPosition = System.Windows.Forms.Cursor.Position
        End If
    End Sub

    ''' <summary>
    ''' Each wheel event scrolls by LargeChange, clamped to Minimum..Maximum. A positive Delta moves
    ''' toward the top. Example: position 50 and LargeChange 60 give -10, which is clamped to
    ''' Minimum.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If VerticalScrollBar.Visible Then
            Dim iDelta As Integer = 0
            If e.Delta > 0 Then
                iDelta = VerticalScrollBar.LargeChange
            Else
                iDelta = VerticalScrollBar.LargeChange * -1
            End If
            If iDelta <> 0 Then
                Dim iPosition As Integer = VerticalScrollBar.Position - iDelta
                If iPosition < VerticalScrollBar.Minimum Then
                    iPosition = VerticalScrollBar.Minimum
                ElseIf iPosition >= VerticalScrollBar.Maximum Then
                    iPosition = VerticalScrollBar.Maximum
                End If
                VerticalScrollBar.Position = iPosition
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click counts only when the button is released over the element that was pressed.
    ''' Otherwise, including a release on empty space, the base OnClick raises the control's own
    ''' Click. The pressed state is cleared either way.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        Dim bClicked As Boolean
        Dim oPoint As New Point(e.X, e.Y)
        bClicked = False
        If m_oPressedElement IsNot Nothing Then
            If HitTestElement(m_oPressedElement, oPoint) Then
                ShowFocusFor(m_oPressedElement, True)
                PerformFocusedClick(e.Button, oPoint)
                bClicked = True
            End If
        End If
        If Not bClicked Then
            MyBase.OnClick(EventArgs.Empty)
        End If
        If m_oPressedElement IsNot Nothing Then
            ShowMouseDownFor(m_oPressedElement, False)
            m_oPressedElement = Nothing
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Anti-aliasing is set before any drawing, so the frame's cut corners and everything
        ' passed on through DrawParams use it.
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Dim bScroll As Boolean
        Dim iTop, iWidth, iScrollLeft As Integer
        Dim oRect As Rectangle = Me.ClientRectangle
        If VerticalScrollBar.Visible Then
            oRect.Width = oRect.Width - VerticalScrollBar.Width
        End If
        DrawBackground(e.Graphics, oRect)
        iWidth = oRect.Width
        iScrollLeft = 0
        bScroll = False
        ' Either way iWidth ends as the full client width and iScrollLeft as where the bar starts
        ' or would start; only bScroll differs. Example: client width 200 and bar width 19 give
        ' width 200 and scroll left 181.
        If VerticalScrollBar.Visible Then
            iScrollLeft = iWidth
            iWidth = iWidth + VerticalScrollBar.Width
            bScroll = True
        Else
            iScrollLeft = iWidth - VerticalScrollBar.Width
        End If
        ' The first group starts at the vertical margin minus the scroll position, which shifts
        ' every group up as the view scrolls.
        iTop = m_iGroupsVerticalMargin - VerticalScrollBar.Position
        Using oParams As New DrawParams(e.Graphics, Me.Font, iWidth, iScrollLeft, bScroll, m_bDrawGroupsBackground, Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes, iTop, m_oAnimBmp, Me.ShowFocusCues, Me.ShowKeyboardCues)
            Dim iIndex As Integer
            Dim iHeight As Integer = 0
            iTop = oParams.Top
            Dim oGrp As ExplorerBarGroup
            ' Without group backgrounds, one frame spans the sum of each group's height plus one
            ' margin per group.
            If Not m_bDrawGroupsBackground Then
                For Each oGrp In m_Groupes
                    If oParams.ScrollShowing Then
                        iHeight = iHeight + oGrp.GetHeightWithScroll()
                    Else
                        iHeight = iHeight + oGrp.GetHeightWithoutScroll()
                    End If
                    iHeight = iHeight + m_iGroupsVerticalMargin
                Next
                DrawGroupsFrame(e.Graphics, oRect, oParams.Top, iHeight, m_iGroupsHorizontalMargin)
            End If
            iTop = oParams.Top
            For iIndex = 0 To m_Groupes.Count - 1
                oGrp = m_Groupes(iIndex)
                If oParams.ScrollShowing Then
                    iHeight = oGrp.GetHeightWithScroll()
                Else
                    iHeight = oGrp.GetHeightWithoutScroll()
                End If
                ' Groups entirely above or below the client area are not drawn;
                ' SetItemsVisible(False) is called on them instead.
                If iTop < oRect.Height AndAlso iTop + iHeight >= 0 Then
                    oGrp.Draw(oParams)
                Else
                    oGrp.SetItemsVisible(False)
                End If
                iTop = iTop + iHeight
                iTop = iTop + m_iGroupsVerticalMargin
                ' oParams.Top carries the running top to the next group, since each Draw reads its
                ' position from the parameters.
                oParams.Top = iTop
            Next
        End Using
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        ' Layout is recalculated before the base raises SizeChanged, so handlers see the updated
        ' scroll state.
        RecalculateLayout()
        MyBase.OnSizeChanged(e)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        RecalculateLayout()
        MyBase.OnVisibleChanged(e)
    End Sub

    Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
        MyBase.OnSystemColorsChanged(e)
        ' Processed background images depend on pixel colours, so they are rebuilt when system
        ' colours change.
        UpdateGroupsBackgroundImages()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The total height is the margin before the first group, plus one margin per group (and one
    ''' more when group backgrounds are off), plus each group's expanded or collapsed height.
    ''' Visibility is decided by the total without a scroll bar, the range by the total with one.
    ''' Example: 3 groups, margin 4, with-scroll heights 100, 50 and 120, client 200 give a total of
    ''' 286, Maximum 86 and LargeChange CInt(86/1.43) = 60.
    ''' </summary>
    Private Sub UpdateScrollBarState()
        Dim iDrawHeightWONS As Integer
        Dim iDrawHeight As Integer = m_iGroupsVerticalMargin
        If (m_Groupes IsNot Nothing) AndAlso (m_Groupes.Count > 0) Then
            iDrawHeight = iDrawHeight + (m_Groupes.Count * m_iGroupsVerticalMargin)
        End If
        If Not m_bDrawGroupsBackground Then
            iDrawHeight = iDrawHeight + m_iGroupsVerticalMargin
        End If

        iDrawHeightWONS = iDrawHeight
        If (m_Groupes IsNot Nothing) AndAlso (m_Groupes.Count > 0) Then
            For Each oGrp As ExplorerBarGroup In m_Groupes
                If oGrp.Expanded Then
                    iDrawHeight = iDrawHeight + oGrp.GetHeightWithScroll()
                    iDrawHeightWONS = iDrawHeightWONS + oGrp.GetHeightWithoutScroll()
                Else
                    iDrawHeight = iDrawHeight + oGrp.GetCollapsedHeightWithScroll()
                    iDrawHeightWONS = iDrawHeightWONS + oGrp.GetCollapsedHeight()
                End If
            Next
        End If

        If iDrawHeightWONS > Me.ClientRectangle.Height Then
            ' We need a scroll bar
            VerticalScrollBar.Visible = True

            VerticalScrollBar.Maximum = iDrawHeight - Me.ClientRectangle.Height

            Dim iRatio As Double = CDbl(iDrawHeight) / CDbl(Me.ClientRectangle.Height)
            ' The ratio is positive whenever the bar is shown, since content taller than the
            ' client area forces a positive height; the else branch is a floor of 1.
            If iRatio > 0 Then
                Dim iCalc As Double = VerticalScrollBar.Maximum / iRatio
                VerticalScrollBar.LargeChange = CInt(iCalc)
            Else
                VerticalScrollBar.LargeChange = 1
            End If
            ' SmallChange equals LargeChange up to 24 and is capped at 24 above that; in the
            ' example it is 24.
            If VerticalScrollBar.LargeChange <= 24 Then
                VerticalScrollBar.SmallChange = VerticalScrollBar.LargeChange
            Else
                VerticalScrollBar.SmallChange = 24
            End If
        Else
            ' We don't need a scroll bar
            VerticalScrollBar.Position = 0
            ' Position is reset to 0 just before hiding, so content that now fits is not left
            ' scrolled out of view.
            VerticalScrollBar.Visible = False
        End If

        ' Invalidate followed by Update repaints at once; AnimateGroupExpansion relies on this
        ' before its first frame.
        Me.Invalidate()
        Me.Update()
    End Sub

    Private Sub SetToolTipText(ByVal sText As String)
        ' Does nothing when no ToolTipProvider is present.
        If ToolTipProvider IsNot Nothing Then ToolTipProvider.SetToolTip(Me, sText)
    End Sub
#End Region

#Region " Properties."
    <Category("ExplorerBar"), Description("Gets/sets whether groups state changes are animated or not."), DefaultValue(True)> _
    Public Property AnimateGroups() As Boolean
        Get
            Return m_AnimateGroups
        End Get
        Set(ByVal value As Boolean)
            ' Read at the start of each animation, so a change applies to the next expansion or
            ' collapse.
            m_AnimateGroups = value
        End Set
    End Property

    <DefaultValue(True), Category("ExplorerBar"), Description("Gets/Sets if background title's group must be drawn. If False only Text and Button of groups will be displayed.")> _
    Public Property DrawGroupsBackground() As Boolean
        Get
            Return m_bDrawGroupsBackground
        End Get
        Set(ByVal value As Boolean)
            ' The flag affects both background image processing and content height, so both are
            ' refreshed.
            m_bDrawGroupsBackground = value
            UpdateGroupsBackgroundImages()
            RecalculateLayout()
        End Set
    End Property

    <Description("Gets/sets the gradient background colour. Used only if GradientEnabled property is sets to True."), Category("ExplorerBar"), DefaultValue(GetType(Color), "ControlLightLight")> _
    Public Property GradientColor() As Color
        Get
            Return m_GradientColor
        End Get
        Set(ByVal value As Color)
            ' Repaints only on a real change; the colour is visible only while GradientEnabled is
            ' True.
            If Not m_GradientColor.Equals(value) Then
                m_GradientColor = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), DefaultValue(False), Description("Enable/Disable use of background gradient colours.")> _
    Public Property GradientEnabled() As Boolean
        Get
            Return m_GradientEnabled
        End Get
        Set(ByVal value As Boolean)
            If m_GradientEnabled <> value Then
                m_GradientEnabled = value
                ' The scroll bar's gradient setting follows the control's own setting.
                VerticalScrollBar.GradientEnabled = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), Description("Gets/sets the gradient mode used to draw control background. Used only if GradientEnabled property is sets to True."), DefaultValue(GetType(LinearGradientMode), "Horizontal")> _
    Public Property GradientMode() As LinearGradientMode
        Get
            Return m_GradientMode
        End Get
        Set(ByVal value As LinearGradientMode)
            If m_GradientMode <> value Then
                m_GradientMode = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Description("Gets the collection of groups associated with this control."), Category("ExplorerBar"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Groups() As ExplorerBarGroups
        Get
            Return m_Groupes
        End Get
    End Property

    <Category("ExplorerBar"), Description("Gets/Seta the margin between control border and groups."), DefaultValue(4)> _
    Public Property GroupsHorizontalMargin() As Integer
        Get
            Return m_iGroupsHorizontalMargin
        End Get
        Set(ByVal value As Integer)
            If m_iGroupsHorizontalMargin <> value Then
                m_iGroupsHorizontalMargin = value
                ' Re-layout keeps measuring and the scroll range in step with the new margin.
                RecalculateLayout()
            End If
        End Set
    End Property

    <DefaultValue(4), Category("ExplorerBar"), Description("Gets/Seta the vertical margin between control border and groups.")> _
    Public Property GroupsVerticalMargin() As Integer
        Get
            Return m_iGroupsVerticalMargin
        End Get
        Set(ByVal value As Integer)
            If m_iGroupsVerticalMargin <> value Then
                m_iGroupsVerticalMargin = value
                RecalculateLayout()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), Description("Gets/Sets the internal margin from border of group where item will start to draw."), DefaultValue(8)> _
    Public Property ItemsHorizontalMargin() As Integer
        Get
            Return m_iItemsHorizontalMargin
        End Get
        Set(ByVal value As Integer)
            If m_iItemsHorizontalMargin <> value Then
                m_iItemsHorizontalMargin = value
                ' Uses the Disposing-guarded variant of RecalculateLayout.
                RecalculateLayoutIfReady()
            End If
        End Set
    End Property

    <Category("ExplorerBar"), Description("Gets/Sets the vertical spacing between each item of groups"), DefaultValue(0)> _
    Public Property ItemsVerticalMargin() As Integer
        Get
            Return m_iItemsVerticalMargin
        End Get
        Set(ByVal value As Integer)
            If m_iItemsVerticalMargin <> value Then
                m_iItemsVerticalMargin = value
                RecalculateLayout()
            End If
        End Set
    End Property

    <DefaultValue(19), Category("NetExplorerBar"), Description("Gets or sets the width of vertical scrollbar.")> _
    Public Property ScrollBarWidth() As Short
        Get
            ' Reads and writes the bar's HeightWidth. A change triggers re-layout, because
            ' measuring subtracts the bar's width for the with-scroll layout.
            Return VerticalScrollBar.HeightWidth
        End Get
        Set(ByVal value As Short)
            If value <> VerticalScrollBar.HeightWidth Then
                VerticalScrollBar.HeightWidth = value
                RecalculateLayout()
            End If
        End Set
    End Property

    <Category("NetExplorerBar"), Browsable(False), DefaultValue(19), Description("Return True if vertical scrollbar is visible.")> _
    Public ReadOnly Property ScrollBarVisible() As Boolean
        Get
            Return VerticalScrollBar.Visible
        End Get
    End Property

    <Description("Gets/Sets the text of tooltip associate with the control."), DefaultValue(""), Category("ExplorerBar")> _
    Public Property ToolTipText() As String
        Get
            Return m_sToolTipText
        End Get
        Set(ByVal value As String)
            ' Only stores the text; SetToolTipText is what pushes text to ToolTipProvider during
            ' mouse moves.
            m_sToolTipText = value
        End Set
    End Property
#End Region

    Private Sub HandleDisposed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Forwards disposal to ClearObjects, which releases the collections, bitmap and filter
        ' this control owns.
        ClearObjects()
    End Sub

    Private Sub VerticalScrollBar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles VerticalScrollBar.Scroll
        ' Each scroll re-measures the groups and refreshes the scroll bar, which also invalidates
        ' and updates the view.
        RecalculateLayout()
    End Sub

#Region " Hidden members."
    ''' <summary>
    ''' These Shadows redeclarations, marked EditorBrowsable Never, keep the inherited auto-size,
    ''' binding, colour, margin, padding, scrolling and validation members out of the editor.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event AutoSizeChanged As AutoSizeChangedEventHandler

    ''' <summary>
    ''' An empty body means this declaration does nothing when called through an ExplorerBar
    ''' reference.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnAutoSizeChanged(ByVal e As System.EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetAutoSizeMode() As AutoSizeMode
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetAutoSizeMode(ByVal mode As AutoSizeMode)
    End Sub

    ''' <summary>
    ''' The setter discards the value while the getter still returns the base value, so AutoSize
    ''' stays at whatever the base holds.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoSizeMode() As AutoSizeMode
        Get
            Return MyBase.AutoSizeMode
        End Get
        Set(ByVal value As AutoSizeMode)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event BindingContextChanged As BindingContextChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnBindingContextChanged(ByVal e As System.EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property BindingContext() As BindingContext
        Get
            Return MyBase.BindingContext
        End Get
        Set(ByVal value As BindingContext)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property DataBindings() As ControlBindingsCollection
        Get
            Return MyBase.DataBindings
        End Get
        Set(ByVal value As ControlBindingsCollection)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ResetBindings()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event ForeColorChanged As AutoSizeChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnForeColorChanged(ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Assignments through this declaration are ignored; reading still returns the inherited
    ''' ForeColor.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnMarginChanged(ByVal e As System.EventArgs)
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Protected Shadows ReadOnly Property DefaultMargin() As Padding
        Get
            Return MyBase.DefaultMargin
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property Margin() As Padding
        Get
            Return MyBase.Margin
        End Get
        Set(ByVal value As Padding)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event PaddingChanged As PaddingChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnPaddingChanged(ByVal e As System.EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Shadows ReadOnly Property DefaultPadding() As Padding
        Get
            Return MyBase.DefaultPadding
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property Padding() As Padding
        Get
            Return MyBase.Padding
        End Get
        Set(ByVal value As Padding)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Scroll As ScrollEventHandler

    ''' <summary>
    ''' Calls through this declaration do nothing; scrolling is driven by VerticalScrollBar and its
    ''' Scroll handler.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnScroll(ByVal se As ScrollEventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)
    End Sub

    ''' <summary>
    ''' A Function with no body returns its type's default, so GetScrollState returns False for
    ''' every bit through this declaration.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function GetScrollState(ByVal bit As Integer) As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub ScrollControlIntoView(ByVal activeControl As Control)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Function ScrollToControl(ByVal activeControl As Control) As Point
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Sub SetAutoScrollMargin(ByVal x As Integer, ByVal y As Integer)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub SetScrollState(ByVal bit As Integer, ByVal value As Boolean)
    End Sub

    ''' <summary>
    ''' Assignments are ignored, so base auto-scrolling cannot be turned on through this
    ''' declaration.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoScroll() As Boolean
        Get
            Return MyBase.AutoScroll
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Shadows Property AutoScrollMargin() As Size
        Get
            Return MyBase.AutoScrollMargin
        End Get
        Set(ByVal value As Size)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoScrollMinSize() As Size
        Get
            Return MyBase.AutoScrollMinSize
        End Get
        Set(ByVal value As Size)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoScrollOffset() As Point
        Get
            Return MyBase.AutoScrollOffset
        End Get
        Set(ByVal value As Point)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property AutoScrollPosition() As Point
        Get
            Return MyBase.AutoScrollPosition
        End Get
        Set(ByVal value As Point)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows ReadOnly Property HorizontalScroll() As HScrollProperties
        Get
            Return MyBase.HorizontalScroll
        End Get
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected Shadows Property HScroll() As Boolean
        Get
            Return MyBase.HScroll
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property VerticalScroll() As VScrollProperties
        Get
            Return MyBase.VerticalScroll
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Protected Shadows Property VScroll() As Boolean
        Get
            Return MyBase.VScroll
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event AutoValidateChanged As AutoValidateChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnAutoValidateChanged(ByVal e As System.EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event CausesValidationChanged As CausesValidationChangedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnCausesValidationChanged(ByVal e As System.EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Validated As ValidatedEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnValidated(ByVal e As System.EventArgs)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Event Validating As ValidatingEventHandler

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Shadows Sub OnValidating(ByVal e As CancelEventArgs)
    End Sub

    ''' <summary>
    ''' Both Validate overloads and both ValidateChildren overloads below return False, since their
    ''' bodies are empty.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function Validate() As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function Validate(ByVal checkAutoValidate As Boolean) As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function ValidateChildren() As Boolean
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Function ValidateChildren(ByVal validationConstraints As ValidationConstraints) As Boolean
    End Function

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property AutoValidate() As AutoValidate
        Get
            Return MyBase.AutoValidate
        End Get
        Set(ByVal value As AutoValidate)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Delegates with the sender-and-args shape that type the shadowed events declared above.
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
