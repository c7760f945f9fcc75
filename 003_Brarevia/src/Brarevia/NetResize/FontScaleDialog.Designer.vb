Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Brarevia.NetResize

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FontScaleDialog
        Inherits System.Windows.Forms.Form

        'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

        'Richiesto da Progettazione Windows Form
        Private components As System.ComponentModel.IContainer

        'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
        'Può essere modificata in Progettazione Windows Form.  
        'Non modificarla mediante l'editor del codice.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FontScaleDialog))
            Me.CmdClose = New System.Windows.Forms.Button()
            Me.lblScale = New System.Windows.Forms.Label()
            Me.CmdUp = New System.Windows.Forms.Button()
            Me.CmdDw = New System.Windows.Forms.Button()
            Me.lblNormal = New System.Windows.Forms.Panel()
            Me.lblResize = New System.Windows.Forms.Panel()
            Me.TimerUpDw = New System.Windows.Forms.Timer(Me.components)
            Me.SuspendLayout()
            '
            'CmdClose
            '
            Me.CmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.CmdClose.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
            Me.CmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.CmdClose.Image = CType(resources.GetObject("CmdClose.Image"), System.Drawing.Image)
            Me.CmdClose.Location = New System.Drawing.Point(66, 12)
            Me.CmdClose.Name = "CmdClose"
            Me.CmdClose.Size = New System.Drawing.Size(48, 48)
            Me.CmdClose.TabIndex = 2
            Me.CmdClose.UseVisualStyleBackColor = True
            '
            'lblScale
            '
            Me.lblScale.Location = New System.Drawing.Point(66, 66)
            Me.lblScale.Name = "lblScale"
            Me.lblScale.Size = New System.Drawing.Size(48, 48)
            Me.lblScale.TabIndex = 3
            Me.lblScale.Text = "100%"
            Me.lblScale.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'CmdUp
            '
            Me.CmdUp.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
            Me.CmdUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.CmdUp.Image = CType(resources.GetObject("CmdUp.Image"), System.Drawing.Image)
            Me.CmdUp.Location = New System.Drawing.Point(12, 12)
            Me.CmdUp.Name = "CmdUp"
            Me.CmdUp.Size = New System.Drawing.Size(48, 48)
            Me.CmdUp.TabIndex = 0
            Me.CmdUp.UseVisualStyleBackColor = True
            '
            'CmdDw
            '
            Me.CmdDw.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
            Me.CmdDw.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.CmdDw.Image = CType(resources.GetObject("CmdDw.Image"), System.Drawing.Image)
            Me.CmdDw.Location = New System.Drawing.Point(12, 66)
            Me.CmdDw.Name = "CmdDw"
            Me.CmdDw.Size = New System.Drawing.Size(48, 48)
            Me.CmdDw.TabIndex = 1
            Me.CmdDw.UseVisualStyleBackColor = True
            '
            'lblNormal
            '
            Me.lblNormal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.lblNormal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblNormal.ForeColor = System.Drawing.SystemColors.ControlDarkDark
            Me.lblNormal.Location = New System.Drawing.Point(12, 117)
            Me.lblNormal.Name = "lblNormal"
            Me.lblNormal.Size = New System.Drawing.Size(102, 64)
            Me.lblNormal.TabIndex = 4
            Me.lblNormal.Text = "A b c"
            '
            'lblResize
            '
            Me.lblResize.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.lblResize.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblResize.ForeColor = System.Drawing.Color.DarkRed
            Me.lblResize.Location = New System.Drawing.Point(12, 190)
            Me.lblResize.Name = "lblResize"
            Me.lblResize.Size = New System.Drawing.Size(102, 64)
            Me.lblResize.TabIndex = 5
            Me.lblResize.Text = "A b c"
            '
            'TimerUpDw
            '
            Me.TimerUpDw.Interval = 150
            '
            'FontScaleDialog
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.Color.WhiteSmoke
            Me.CancelButton = Me.CmdClose
            Me.ClientSize = New System.Drawing.Size(125, 264)
            Me.ControlBox = False
            Me.Controls.Add(Me.lblResize)
            Me.Controls.Add(Me.lblNormal)
            Me.Controls.Add(Me.CmdDw)
            Me.Controls.Add(Me.CmdUp)
            Me.Controls.Add(Me.lblScale)
            Me.Controls.Add(Me.CmdClose)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FontScaleDialog"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents CmdClose As System.Windows.Forms.Button
        Friend WithEvents lblScale As System.Windows.Forms.Label
        Friend WithEvents CmdUp As System.Windows.Forms.Button
        Friend WithEvents CmdDw As System.Windows.Forms.Button
        Friend WithEvents lblNormal As System.Windows.Forms.Panel
        Friend WithEvents lblResize As System.Windows.Forms.Panel
        Friend WithEvents TimerUpDw As System.Windows.Forms.Timer
    End Class
End Namespace
