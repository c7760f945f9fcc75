Namespace Brarevia.NetResize
Partial Friend Class AutoCompleteTextBox

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Lst As System.Windows.Forms.ListBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.Lst = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'Lst
        '
        Me.Lst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Lst.FormattingEnabled = True
        Me.Lst.Location = New System.Drawing.Point(0, 0)
        Me.Lst.Name = "Lst"
        Me.Lst.Size = New System.Drawing.Size(150, 150)
        Me.Lst.TabIndex = 0
        '
        'AutoCompleteTextBox
        '
        Me.ClientSize = New System.Drawing.Size(150, 150)
        Me.ControlBox = False
        Me.Controls.Add(Me.Lst)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoCompleteTextBox"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
