Namespace Brarevia.NetExplorerBar
Partial Class ExplorerBar
    Inherits System.Windows.Forms.UserControl

    'Clean up any resources being used.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.VScrollBar = New ScrollBar()
        Me.ToolTipComponent = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'VScrollBar
        '
        Me.VScrollBar.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar.Location = New System.Drawing.Point(207, 0)
        Me.VScrollBar.Name = "VScrollBar"
        Me.VScrollBar.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.VScrollBar.Size = New System.Drawing.Size(19, 208)
        Me.VScrollBar.TabIndex = 0
        Me.VScrollBar.TabStop = False
        Me.VScrollBar.Visible = False
        '
        'ExplorerBar
        '
        Me.Controls.Add(Me.VScrollBar)
        Me.Name = "ExplorerBar"
        Me.Size = New System.Drawing.Size(226, 208)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents VScrollBar As ScrollBar
    Friend WithEvents ToolTipComponent As System.Windows.Forms.ToolTip

End Class
End Namespace
