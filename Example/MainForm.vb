Imports Brarevia.NetExplorerBar

''' <summary>
''' Hosts an ExplorerBar with items of every type and writes each click to standard output, and a
''' NetResize component that scales the form's controls as the form is resized.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' The bar is declared WithEvents so that the Handles clauses below can receive its GroupClick
    ''' and ItemClick events.
    ''' </summary>
    Private WithEvents Bar As New ExplorerBar()
    Private ReadOnly Resizer As New Brarevia.NetResize.NetResize()

    ''' <summary>
    ''' Main runs the form on the current thread's message loop until the form is closed.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New MainForm())
    End Sub

    Public Sub New()
        Text = "Example"
        ClientSize = New Size(430, 360)
        Bar.Dock = DockStyle.Left
        Bar.Width = 220

        ' The second argument is the group's key. The With block uses it to find the group again.
        Bar.Groups.Add("Tasks", "tasks")
        With Bar.Groups("tasks").Items
            .Add(ExplorerBarItemTypeEnum.Label, "A plain label")
            ' The ampersand makes O a mnemonic for this link. The key "link" is not matched by the
            ' Select Case in Bar_ItemClick, so clicking this item only writes the console line.
            .Add(ExplorerBarItemTypeEnum.LinkLabel, "&Open a link", "link", SystemIcons.Information.ToBitmap())
            .Add(ExplorerBarItemTypeEnum.Separator)
            .Add(ExplorerBarItemTypeEnum.CheckBox, "Show details")
            ' The keys "fontscale" and "about" are what Bar_ItemClick tests to open the NetResize
            ' dialogs.
            .Add(ExplorerBarItemTypeEnum.LinkLabel, "Font scale...", "fontscale")
            .Add(ExplorerBarItemTypeEnum.LinkLabel, "About NetResize...", "about")
        End With

        Bar.Groups.Add("Options", "options")
        With Bar.Groups("options").Items
            .Add(ExplorerBarItemTypeEnum.RadioButton, "Small")
            .Add(ExplorerBarItemTypeEnum.RadioButton, "Large")
            .Add(ExplorerBarItemTypeEnum.Control, "Name")
            ' Index 2 is the third item in this group, the Control-type item "Name". The text box
            ' assigned here is hosted by the bar in that item's place.
            .Item(2).Control = New TextBox With {.Text = "hosted text box"}
        End With

        Dim fruit As New TextBox With {.Location = New Point(240, 10), .Width = 160,
            .AutoCompleteMode = AutoCompleteMode.Suggest, .AutoCompleteSource = AutoCompleteSource.CustomSource}
        fruit.AutoCompleteCustomSource.AddRange({"Apple", "Apricot", "Banana", "Blueberry"})
        Dim info As New Label With {.Location = New Point(240, 40), .AutoSize = True, .Text = "Resize the window"}
        Dim list As New ListBox With {.Location = New Point(240, 70), .Size = New Size(160, 60)}
        list.Items.AddRange({"One", "Two", "Three"})
        Dim tabs As New TabControl With {.Location = New Point(240, 140), .Size = New Size(160, 120)}
        tabs.TabPages.Add("First")
        tabs.TabPages.Add("Second")

        ' All controls must be on the form before ParentForm is set. Setting ParentForm records
        ' the form's existing controls as they stand at that moment.
        Controls.Add(Bar)
        Controls.AddRange({fruit, info, list, tabs})
        ' The bar lays out its own scroll bar and hidden panel, so it keeps its size and children.
        Resizer.ExcludedTypeAdd(GetType(ExplorerBar).FullName, True, True, False, False)
        ' This line must come after ExcludedTypeAdd, because the exclusion only affects controls
        ' recorded after that call. With ResizeChildren False, AddControl does not recurse into
        ' the bar. With ResizeFont False, the bar's font is never rescaled.
        Resizer.ParentForm = Me
    End Sub

    ''' <summary>
    ''' The tests show that Expanded already holds the new state when this event fires. The first
    ''' click on an expanded group therefore prints expanded=False.
    ''' </summary>
    Private Sub Bar_GroupClick(ByVal sender As Object, ByVal e As GroupClickEventArgs) Handles Bar.GroupClick
        Console.WriteLine("GroupClick: " & e.Group.Text & " expanded=" & e.Group.Expanded)
    End Sub

    ''' <summary>
    ''' Checked already reflects the click here, so a check box clicked for the first time prints
    ''' checked=True. Keys that match no Case, including items with no key, only produce the console
    ''' line.
    ''' </summary>
    Private Sub Bar_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles Bar.ItemClick
        Console.WriteLine("ItemClick: " & e.Item.Group().Text & " / " & e.Item.Text & " checked=" & e.Item.Checked)
        Select Case e.Item.Key
            Case "fontscale"
                Resizer.ShowFontScaleDialog()
            Case "about"
                Resizer.ShowAbout()
        End Select
    End Sub
End Class
