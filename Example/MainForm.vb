Imports Brarevia.NetExplorerBar

''' <summary>
''' Hosts an ExplorerBar with items of every type and writes each click to standard output.
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents Bar As New ExplorerBar()

    Public Shared Sub Main()
        Application.Run(New MainForm())
    End Sub

    Public Sub New()
        Text = "Example"
        ClientSize = New Size(420, 360)
        Bar.Dock = DockStyle.Left
        Bar.Width = 220

        Bar.Groups.Add("Tasks", "tasks")
        With Bar.Groups("tasks").Items
            .Add(ExplorerBarItemTypeEnum.Label, "A plain label")
            .Add(ExplorerBarItemTypeEnum.LinkLabel, "&Open a link", "link", SystemIcons.Information.ToBitmap())
            .Add(ExplorerBarItemTypeEnum.Separator)
            .Add(ExplorerBarItemTypeEnum.CheckBox, "Show details")
        End With

        Bar.Groups.Add("Options", "options")
        With Bar.Groups("options").Items
            .Add(ExplorerBarItemTypeEnum.RadioButton, "Small")
            .Add(ExplorerBarItemTypeEnum.RadioButton, "Large")
            .Add(ExplorerBarItemTypeEnum.Control, "Name")
            .Item(2).Control = New TextBox With {.Text = "hosted text box"}
        End With

        Controls.Add(Bar)
    End Sub

    Private Sub Bar_GroupClick(ByVal sender As Object, ByVal e As GroupClickEventArgs) Handles Bar.GroupClick
        Console.WriteLine("GroupClick: " & e.Group.Text & " expanded=" & e.Group.Expanded)
    End Sub

    Private Sub Bar_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles Bar.ItemClick
        Console.WriteLine("ItemClick: " & e.Item.Group().Text & " / " & e.Item.Text & " checked=" & e.Item.Checked)
    End Sub
End Class
