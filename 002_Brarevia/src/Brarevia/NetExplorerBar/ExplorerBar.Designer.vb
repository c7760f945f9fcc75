Imports App.Toggles

Namespace Brarevia.NetExplorerBar
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExplorerBar
    Inherits UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.VerticalScrollBar = New ScrollBar()
        Me.ToolTipProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'VerticalScrollBar
        '
        Me.VerticalScrollBar.Dock = DockStyle.Right
        Me.VerticalScrollBar.Location = New System.Drawing.Point(207, 0)
        Me.VerticalScrollBar.Name = LocalizedText.GetString(1)
        Me.VerticalScrollBar.Orientation = Orientation.Vertical
        Me.VerticalScrollBar.Size = New System.Drawing.Size(19, 208)
        Me.VerticalScrollBar.TabIndex = 0
        Me.VerticalScrollBar.TabStop = False
        Me.VerticalScrollBar.Visible = False
        '
        'ExplorerBar
        '
        Me.Controls.Add(Me.VerticalScrollBar)
        Me.Name = LocalizedText.GetString(22)
        Me.Size = New System.Drawing.Size(226, 208)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents VerticalScrollBar As ScrollBar
    Friend WithEvents ToolTipProvider As System.Windows.Forms.ToolTip

End Class
End Namespace
