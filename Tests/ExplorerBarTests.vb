Imports Brarevia.NetExplorerBar

''' <summary>
''' Each test builds its own bar. Most tests show the bar on a form through ShowForm before acting
''' on it, and the Using block ends that form.
''' </summary>
Public Class ExplorerBarTests

    ''' <summary>
    ''' For each name, this adds a group whose text and key are both that name. The group gets a
    ''' LinkLabel at index 0 (key name &amp; "1") and a CheckBox at index 1 (key name &amp; "2").
    ''' For example, Filled(bar, "A") gives group "A" holding "A link" and "A check". The function
    ''' returns the same bar, so a ClickableBar passed in can be cast back.
    ''' </summary>
    Private Shared Function Filled(ByVal bar As ExplorerBar, ByVal ParamArray groups() As String) As ExplorerBar
        bar.Dock = DockStyle.Fill
        For Each g As String In groups
            bar.Groups.Add(g, g)
            bar.Groups(g).Items.Add(ExplorerBarItemTypeEnum.LinkLabel, g & " link", g & "1")
            bar.Groups(g).Items.Add(ExplorerBarItemTypeEnum.CheckBox, g & " check", g & "2")
        Next
        Return bar
    End Function

    ''' <summary>
    ''' The result is a 16 by 16 bitmap in one colour. The drawing test relies on this size when it
    ''' expects 16 * 16 red pixels.
    ''' </summary>
    Private Shared Function Solid(ByVal c As Color) As Bitmap
        Dim bmp As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(c)
        End Using
        Return bmp
    End Function

    <Fact>
    Public Sub FillingGroupsAndItemsWithEveryOverload()
        ' The first six calls cover every group Add overload. The last group is created with
        ' Nothing as its text and must read back as an empty string. Group 0 also gets Nothing
        ' assigned to Text afterwards.
        Dim bar As New ExplorerBar()
        bar.Groups.Add()
        bar.Groups.Add("B")
        bar.Groups.Add("C", "c")
        bar.Groups.Add("D", "d", Solid(Color.Red))
        bar.Groups.Add(New ExplorerBarGroup("E"))
        bar.Groups.Add(New ExplorerBarGroup(Nothing))
        bar.Groups(0).Text = Nothing
        Assert.Equal(6, bar.Groups.Count)
        Assert.Equal("", bar.Groups(5).Text)

        Dim items As ExplorerBarItems = bar.Groups("c").Items
        ' This makes eight adds, so Count is 8. Keys k1 to k4 let the asserts below find specific
        ' items by key.
        items.Add()
        items.Add("text")
        items.Add("text", "k1")
        items.Add("text", "k2", Solid(Color.Red))
        items.Add(ExplorerBarItemTypeEnum.Separator)
        items.Add(ExplorerBarItemTypeEnum.CheckBox, "check")
        items.Add(ExplorerBarItemTypeEnum.RadioButton, "radio", "k3")
        items.Add(ExplorerBarItemTypeEnum.LinkLabel, "link", "k4", Solid(Color.Red))
        Assert.Equal(8, items.Count)
        Assert.Equal("text", items("k1").Text)
        Assert.NotNull(items("k2").Image)
        Assert.Equal(ExplorerBarItemTypeEnum.RadioButton, items("k3").ItemType)
        Assert.Equal(ExplorerBarItemTypeEnum.LinkLabel, items("k4").ItemType)
        Assert.Same(bar.Groups("c"), items("k4").Group())
        Assert.True(items(0).Enabled)
        Assert.Equal(New Size(16, 16), items(0).ImageSize)

        ' The first item is inserted before index 0 and "last" after the final item, which brings
        ' the count to 10. Removing k1 takes it back to 9, and a lookup of a key that is gone
        ' returns Nothing instead of throwing.
        Dim first As New ExplorerBarItem("first")
        items.InsertBefore(items(0), first)
        items.InsertAfter(items("k4"), New ExplorerBarItem("last"))
        Assert.Same(first, items(0))
        Assert.Equal("last", items(items.Count - 1).Text)
        items.Remove("k1")
        Assert.Null(items("k1"))
        Assert.Equal(9, items.Count)
        bar.Dispose()
    End Sub

    <Fact>
    Public Sub CollectionsRejectItemsThatAreNotThere()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "A")
        Dim items As ExplorerBarItems = bar.Groups("A").Items
        Dim stray As New ExplorerBarItem("stray")
        ' An item that belongs to no collection is rejected with ArgumentException in every
        ' operation, and so is an unknown key. The count stays at the two items that Filled added.
        Assert.Throws(Of ArgumentException)(Sub() items.InsertAfter(stray, New ExplorerBarItem("x")))
        Assert.Throws(Of ArgumentException)(Sub() items.InsertBefore(stray, New ExplorerBarItem("x")))
        Assert.Throws(Of ArgumentException)(Sub() items.Remove(stray))
        Assert.Throws(Of ArgumentException)(Sub() items.Remove("no such key"))
        Assert.Equal(2, items.Count)
        bar.Dispose()
    End Sub

    <Fact>
    Public Sub DrawingShowsGroupTitleAndItemImage()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "Title")
        ' The group's title gets its own colour, so a pixel at the group's point must differ from
        ' the bar's BackColor.
        bar.Groups(0).TitleBackColor = Color.Blue
        bar.Groups(0).Items.Add(ExplorerBarItemTypeEnum.LinkLabel, "red", "red", Solid(Color.Red))
        bar.Groups(0).BackgroundImage = Solid(Color.Green)
        ' The background image is assigned to itself here. It must still be readable after
        ' painting, and its Width is checked below.
        bar.Groups(0).BackgroundImage = bar.Groups(0).BackgroundImage
        Using f As Form = ShowForm(bar)
            Using bmp As New Bitmap(bar.Width, bar.Height)
                bar.DrawToBitmap(bmp, New Rectangle(Point.Empty, bar.Size))
                Dim title As Point = PointOf(bar, bar.Groups(0))
                Assert.NotEqual(bar.BackColor.ToArgb(), bmp.GetPixel(title.X, title.Y).ToArgb())
                ' Only the "red" item carries an image, so exactly one full 16 by 16 block of red,
                ' 256 pixels, is expected in the drawing.
                Dim red As Integer = 0
                For x As Integer = 0 To bmp.Width - 1
                    For y As Integer = 0 To bmp.Height - 1
                        If bmp.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then red += 1
                    Next
                Next
                Assert.Equal(16 * 16, red)
            End Using
            Assert.Equal(16, bar.Groups(0).BackgroundImage.Width)
        End Using
        ' Ten groups at a height of 200 overflow the bar, which forces the scroll bar to show. The
        ' bar's width is then cut to just the scroll bar's width, leaving no room for content.
        ' Painting at that width must add no entries to PaintErrors.
        Dim narrow As ExplorerBar = Filled(New ExplorerBar(), "A", "B", "C", "D", "E", "F", "G", "H", "I", "J")
        narrow.Dock = DockStyle.None
        narrow.Height = 200
        Using f As Form = ShowForm(narrow)
            Dim errors As Integer = PaintErrors.Count
            narrow.Width = narrow.VScrollBar.Width
            Assert.True(narrow.ScrollBarVisible)
            Using bmp As New Bitmap(narrow.Width, 200)
                narrow.DrawToBitmap(bmp, New Rectangle(0, 0, narrow.Width, 200))
            End Using
            Assert.Equal(errors, PaintErrors.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ClickingTitleCollapsesAndExpandsTheGroup()
        Dim bar As ClickableBar = CType(Filled(New ClickableBar(), "A", "B"), ClickableBar)
        Dim clicked As New List(Of String)
        AddHandler bar.GroupClick, Sub(s, e) clicked.Add(e.Group.Text & "=" & e.Group.Expanded)
        Using f As Form = ShowForm(bar)
            ' B's top is recorded first. Collapsing A must move B up, and expanding A again must
            ' return B to exactly the same position.
            Dim group As ExplorerBarGroup = bar.Groups("A")
            Dim below As Integer = PointOf(bar, bar.Groups("B")).Y
            bar.ClickOn(group)
            Assert.False(group.Expanded)
            Assert.True(PointOf(bar, bar.Groups("B")).Y < below)
            bar.ClickOn(group)
            Assert.True(group.Expanded)
            Assert.Equal(below, PointOf(bar, bar.Groups("B")).Y)
            ' Each GroupClick sees the Expanded state after the toggle, so the first click logs
            ' A=False.
            Assert.Equal({"A=False", "A=True"}, clicked)
        End Using
    End Sub

    <Fact>
    Public Sub ClickingItemsRaisesItemClickTogglesChecksAndMovesRadioChecks()
        Dim bar As New ClickableBar With {.Dock = DockStyle.Fill}
        bar.Groups.Add("G")
        With bar.Groups(0).Items
            ' The expected results are as follows. The check box logs True and then False. Radio
            ' "one" checks, then "two" checks and unchecks "one". The plain label raises no
            ' ItemClick. The item's own Click event fires once per click on it, so itemClicks is
            ' 2.
            .Add(ExplorerBarItemTypeEnum.CheckBox, "check")
            .Add(ExplorerBarItemTypeEnum.RadioButton, "one")
            .Add(ExplorerBarItemTypeEnum.RadioButton, "two")
            .Add(ExplorerBarItemTypeEnum.Label, "plain")
        End With
        Dim items As ExplorerBarItems = bar.Groups(0).Items
        Dim clicked As New List(Of String)
        Dim itemClicks As Integer = 0
        AddHandler bar.ItemClick, Sub(s, e) clicked.Add(e.Item.Text & "=" & e.Item.Checked)
        AddHandler items(0).Click, Sub(s, e) itemClicks += 1
        Using f As Form = ShowForm(bar)
            bar.ClickOn(items(0))
            bar.ClickOn(items(0))
            bar.ClickOn(items(1))
            bar.ClickOn(items(2))
            bar.ClickOn(items(3))
            Assert.False(items(1).Checked)
            Assert.True(items(2).Checked)
            Assert.Equal({"check=True", "check=False", "one=True", "two=True"}, clicked)
            Assert.Equal(2, itemClicks)
        End Using
    End Sub

    <Fact>
    Public Sub TabArrowsAndMnemonicsMoveTheKeyboardTargetThroughTheHiddenPanel()
        Dim bar As ClickableBar = CType(Filled(New ClickableBar(), "A", "B"), ClickableBar)
        bar.Groups("B").Items.Add(ExplorerBarItemTypeEnum.LinkLabel, "&Open")
        Dim clicked As New List(Of String)
        AddHandler bar.ItemClick, Sub(s, e) clicked.Add(e.Item.Text)
        Using f As Form = ShowForm(bar)
            Dim panel As ExplorerBarHost.ExplorerBarPanel = bar.Controls.OfType(Of ExplorerBarHost.ExplorerBarPanel)().First()
            Dim a As ExplorerBarGroup = bar.Groups("A")
            ' The keys trace this path. Tab moves from group A to A's link. Down moves to A's
            ' check, and a second Down to group B. Up returns to A's check. Return checks it and
            ' raises ItemClick. Shift+Tab goes back to group A. The mnemonic "o" then reaches
            ' "&Open", index 2 of group B, focusing and clicking it.
            a.Focused = True
            Assert.True(bar.ProcessNavigationKey(panel, Keys.Tab))
            Assert.True(a.Items(0).Focused)
            bar.HandleHostKeyDown(panel, New KeyEventArgs(Keys.Down))
            Assert.True(a.Items(1).Focused)
            Assert.False(a.Items(0).Focused)
            bar.HandleHostKeyDown(panel, New KeyEventArgs(Keys.Down))
            Assert.True(bar.Groups("B").Focused)
            bar.HandleHostKeyDown(panel, New KeyEventArgs(Keys.Up))
            Assert.True(a.Items(1).Focused)
            Assert.True(bar.ProcessNavigationKey(panel, Keys.Return))
            Assert.True(a.Items(1).Checked)
            Assert.True(bar.ProcessNavigationKey(panel, Keys.Tab Or Keys.Shift))
            Assert.True(a.Focused)
            Assert.True(bar.Mnemonic("o"c))
            Assert.True(bar.Groups("B").Items(2).Focused)
            Assert.Equal({"A check", "&Open"}, clicked)
        End Using
    End Sub

    <Fact>
    Public Sub OneReturnOrTabThroughThePanelsKeyPathActsOnce()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "A", "B")
        Dim clicked As Integer = 0
        AddHandler bar.ItemClick, Sub(s, e) clicked += 1
        Using f As Form = ShowForm(bar)
            Dim panel As ExplorerBarHost.ExplorerBarPanel = bar.Controls.OfType(Of ExplorerBarHost.ExplorerBarPanel)().First()
            ' &H100 is the Windows key-down message. Passing it through the panel's message
            ' preprocessing must check the box once and raise exactly one ItemClick. Tab from A's
            ' last item must then land on group B.
            panel.Focus()
            Dim check As ExplorerBarItem = bar.Groups("A").Items(1)
            check.Focused = True
            panel.PreProcessControlMessage(Message.Create(panel.Handle, &H100, New IntPtr(Keys.Return), IntPtr.Zero))
            Assert.True(check.Checked)
            Assert.Equal(1, clicked)
            panel.PreProcessControlMessage(Message.Create(panel.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero))
            Assert.True(bar.Groups("B").Focused)
        End Using
    End Sub

    <Fact>
    Public Sub ScrollBarAppearsWhenGroupsOutgrowTheBarAndScrolls()
        Dim bar As ClickableBar = CType(Filled(New ClickableBar(), "A"), ClickableBar)
        Using f As Form = ShowForm(bar)
            Assert.False(bar.ScrollBarVisible)
            For Each g As String In {"B", "C", "D", "E", "F", "G", "H", "I", "J", "K"}
                Filled(bar, g)
            Next
            Application.DoEvents()
            Assert.True(bar.ScrollBarVisible)
            Dim view As Integer = bar.ClientSize.Height
            ' This finds the first placed group whose bottom lies below the visible height,
            ' skipping groups whose Top is Integer.MinValue. EnsureVisible must scroll it until
            ' its bottom meets the view's bottom, which gives the expected position.
            Dim cut As ExplorerBarGroup = bar.Groups.Cast(Of ExplorerBarGroup)().First(
                Function(g) g.Top <> Integer.MinValue AndAlso g.Top + g.GetHeightWithScroll() > view)
            Dim expected As Integer = cut.Top + cut.GetHeightWithScroll() - view
            cut.EnsureVisible()
            Assert.Equal(expected, bar.VScrollBar.Position)
            ' The wheel delta sign sets the direction. Plus 120 scrolls up, stopping at 0. Minus
            ' 120 from 0 moves down by exactly one LargeChange.
            bar.Wheel(120)
            Assert.Equal(0, bar.VScrollBar.Position)
            bar.Wheel(-120)
            Assert.Equal(bar.VScrollBar.LargeChange, bar.VScrollBar.Position)
        End Using
    End Sub

    <Fact>
    Public Sub WheelOverTheBarWithoutFocusScrollsItThroughItsMessageFilter()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "A", "B", "C", "D", "E", "F", "G", "H", "I", "J")
        bar.Dock = DockStyle.Right
        Dim box As New TextBox() With {.Left = 5}
        Using f As Form = ShowForm(bar, box)
            box.Focus()
            Application.DoEvents()
            Assert.True(bar.ScrollBarVisible)
            ' &H20A is the Windows mouse-wheel message, and -120 << 16 puts a downward delta in
            ' the high word of wParam. The cursor position decides the outcome. Over the text box
            ' the filter passes the message on and the bar does not scroll. Over the bar the
            ' filter consumes it and scrolls one LargeChange, while focus stays in the text box.
            Dim wheelDown As Message = Message.Create(box.Handle, &H20A, New IntPtr(-120 << 16), IntPtr.Zero)
            Cursor.Position = box.PointToScreen(New Point(5, 5))
            Assert.False(Application.FilterMessage(wheelDown))
            Assert.Equal(0, bar.VScrollBar.Position)
            Cursor.Position = bar.PointToScreen(New Point(40, 40))
            Assert.True(Application.FilterMessage(wheelDown))
            Assert.Equal(bar.VScrollBar.LargeChange, bar.VScrollBar.Position)
            Assert.True(box.Focused)
        End Using
    End Sub

    <Fact>
    Public Sub HostedControlFollowsItsItem()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "A", "B")
        Dim box As New TextBox()
        bar.Groups("B").Items.Add(ExplorerBarItemTypeEnum.Control)
        Dim item As ExplorerBarItem = bar.Groups("B").Items(2)
        item.Control = box
        Dim changes As New List(Of String)
        AddHandler bar.BackColorChanged, Sub(s, e) changes.Add("BackColor")
        AddHandler bar.FontChanged, Sub(s, e) changes.Add("Font")
        Dim other As New TextBox()
        Using f As Form = ShowForm(bar, other)
            ' The hosted text box becomes a child of the bar. BackColor and Font changes on the
            ' bar must each raise their own event once, in that order.
            Assert.Same(bar, box.Parent)
            Assert.True(box.Visible)
            bar.BackColor = Color.Yellow
            bar.Font = New Font(bar.Font.FontFamily, 12)
            Assert.Equal({"BackColor", "Font"}, changes)
            ' Setting the item's Focused moves focus into the hosted box. Clearing it after focus
            ' has gone elsewhere must not take focus back from the other control.
            item.Focused = True
            Assert.True(box.Focused)
            other.Focus()
            item.Focused = False
            Assert.True(other.Focused)
            ' Collapsing the group above moves the hosted box up. Collapsing the box's own group
            ' hides it.
            Dim top As Integer = box.Top
            bar.Groups("A").Expanded = False
            Application.DoEvents()
            Assert.True(box.Top < top)
            bar.Groups("B").Expanded = False
            Application.DoEvents()
            Assert.False(box.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LicenceNoticeShowsOncePerRun()
        Dim first As ExplorerBar = Filled(New ExplorerBar(), "A")
        Dim second As ExplorerBar = Filled(New ExplorerBar(), "B")
        first.Dock = DockStyle.Top
        Using f As Form = ShowForm(first, second)
            ' The bars are entered three times in turn, but NoticesShown must be 1. License keeps
            ' its reviewed flag in a Shared field, so the notice appears only on the first entry
            ' in the process.
            first.Select()
            Application.DoEvents()
            second.Select()
            Application.DoEvents()
            first.Select()
            Application.DoEvents()
        End Using
        Assert.Equal(1, NoticesShown)
        Assert.StartsWith("Unlicensed", NoticeText)
    End Sub

    <Fact>
    Public Sub ShiftTabAndTabFromAHostedControlFindTheNeighbouringItems()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "A", "B")
        bar.Groups("A").Items.Add(ExplorerBarItemTypeEnum.Control)
        bar.Groups("A").Items(2).Control = New TextBox()
        ' The bar's ExplorerBarPanel children are taken in the order of its Controls collection.
        ' Tab from the second panel reaches group B. Shift+Tab from the first reaches A's hosted
        ' item at index 2.
        Dim panels As ExplorerBarHost.ExplorerBarPanel() = bar.Controls.OfType(Of ExplorerBarHost.ExplorerBarPanel)().ToArray()
        Assert.True(bar.ProcessNavigationKey(panels(1), Keys.Tab))
        Assert.True(bar.Groups("B").Focused)
        Assert.True(bar.ProcessNavigationKey(panels(0), Keys.Tab Or Keys.Shift))
        Assert.True(bar.Groups("A").Items(2).Focused)
        bar.Dispose()
    End Sub

    <Fact>
    Public Sub ItemTypeRules()
        Dim bar As ClickableBar = CType(Filled(New ClickableBar(), "A"), ClickableBar)
        Dim items As ExplorerBarItems = bar.Groups("A").Items
        ' Indexes 0 and 1 come from Filled, "off" is 2, and "-" is 3. Adding the text "-" produces
        ' a Separator. Clicking a disabled item raises no ItemClick.
        items.Add(ExplorerBarItemTypeEnum.LinkLabel, "off", "off")
        items("off").Enabled = False
        items.Add("-")
        Dim clicks As Integer = 0
        AddHandler bar.ItemClick, Sub(s, e) clicks += 1
        Using f As Form = ShowForm(bar)
            bar.ClickOn(items("off"))
            Assert.Equal(0, clicks)
            Assert.Equal(ExplorerBarItemTypeEnum.Separator, items(3).ItemType)
            ' A clone keeps its source's item type, here the CheckBox from Filled.
            Assert.Equal(ExplorerBarItemTypeEnum.CheckBox, CType(items(1).Clone(), ExplorerBarItem).ItemType)
            ' A separator takes no text or image. Both assignments leave Text as an empty string
            ' and Image as Nothing.
            items(3).Text = "text"
            items(3).Image = New Bitmap(4, 4)
            Assert.Equal("", items(3).Text)
            Assert.Null(items(3).Image)
        End Using
    End Sub

    <Fact>
    Public Sub DisposedBarReleasesItsGroups()
        Dim bar As ExplorerBar = Filled(New ExplorerBar(), "A")
        Dim group As ExplorerBarGroup = bar.Groups(0)
        ' After disposal the bar's Groups is Nothing, and a group taken beforehand has lost its
        ' Items too.
        bar.Dispose()
        Assert.Null(bar.Groups)
        Assert.Null(group.Items)
    End Sub
End Class
