Namespace App.Toggles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.IconBox = New System.Windows.Forms.PictureBox
        Me.ProductLabel = New System.Windows.Forms.Label
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.MailLabel = New System.Windows.Forms.Label
        Me.WebLabel = New System.Windows.Forms.Label
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IconBox
        '
        Me.IconBox.Image = CType(resources.GetObject("PicIco.Image"), System.Drawing.Image)
        Me.IconBox.Location = New System.Drawing.Point(12, 9)
        Me.IconBox.Name = "PicIco"
        Me.IconBox.Size = New System.Drawing.Size(32, 32)
        Me.IconBox.TabIndex = 0
        Me.IconBox.TabStop = False
        '
        'ProductLabel
        '
        Me.ProductLabel.AutoSize = True
        Me.ProductLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ProductLabel.Location = New System.Drawing.Point(53, 9)
        Me.ProductLabel.Name = "LabProduct"
        Me.ProductLabel.Size = New System.Drawing.Size(159, 13)
        Me.ProductLabel.TabIndex = 1
        Me.ProductLabel.Text = "New Explorer Bar 4.0"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.VersionLabel.Location = New System.Drawing.Point(53, 75)
        Me.VersionLabel.Name = "LabVersion"
        Me.VersionLabel.Size = New System.Drawing.Size(116, 13)
        Me.VersionLabel.TabIndex = 2
        Me.VersionLabel.Text = "Version n.n.n.n"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(156, 125)
        Me.OkButton.Name = "ButOK"
        Me.OkButton.Size = New System.Drawing.Size(96, 24)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'MessageLabel
        '
        Me.MessageLabel.AutoSize = True
        Me.MessageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.MessageLabel.Location = New System.Drawing.Point(53, 97)
        Me.MessageLabel.Name = "LabMessage"
        Me.MessageLabel.Size = New System.Drawing.Size(170, 13)
        Me.MessageLabel.TabIndex = 4
        Me.MessageLabel.Text = "Copyright 2000 - 2005 Brarevia"
        '
        'MailLabel
        '
        Me.MailLabel.AutoSize = True
        Me.MailLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MailLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.MailLabel.ForeColor = System.Drawing.Color.Blue
        Me.MailLabel.Location = New System.Drawing.Point(54, 53)
        Me.MailLabel.Name = "LabMail"
        Me.MailLabel.Size = New System.Drawing.Size(115, 13)
        Me.MailLabel.TabIndex = 9
        Me.MailLabel.Text = "support@barvendor.example"
        '
        'WebLabel
        '
        Me.WebLabel.AutoSize = True
        Me.WebLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WebLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.WebLabel.ForeColor = System.Drawing.Color.Blue
        Me.WebLabel.Location = New System.Drawing.Point(54, 31)
        Me.WebLabel.Name = "LabWeb"
        Me.WebLabel.Size = New System.Drawing.Size(169, 13)
        Me.WebLabel.TabIndex = 8
        Me.WebLabel.Text = "http://www.barvendor.example"
        '
        'AboutForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(264, 159)
        Me.ControlBox = False
        Me.Controls.Add(Me.MailLabel)
        Me.Controls.Add(Me.WebLabel)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.ProductLabel)
        Me.Controls.Add(Me.IconBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "New Explorer Bar 4.0"
        Me.TopMost = True
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IconBox As System.Windows.Forms.PictureBox
    Friend WithEvents ProductLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents MailLabel As System.Windows.Forms.Label
    Friend WithEvents WebLabel As System.Windows.Forms.Label

End Class
End Namespace
