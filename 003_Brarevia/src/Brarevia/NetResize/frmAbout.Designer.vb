Imports Microsoft.VisualBasic
Imports System
Namespace Brarevia.NetResize
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.PicIco = New System.Windows.Forms.PictureBox()
        Me.LabProduct = New System.Windows.Forms.Label()
        Me.LabVersion = New System.Windows.Forms.Label()
        Me.ButOK = New System.Windows.Forms.Button()
        Me.LabMessage = New System.Windows.Forms.Label()
        Me.LabMail = New System.Windows.Forms.Label()
        Me.LabWeb = New System.Windows.Forms.Label()
        CType(Me.PicIco, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PicIco
        '
        Me.PicIco.Image = CType(resources.GetObject("PicIco.Image"), System.Drawing.Image)
        Me.PicIco.Location = New System.Drawing.Point(12, 9)
        Me.PicIco.Name = "PicIco"
        Me.PicIco.Size = New System.Drawing.Size(32, 32)
        Me.PicIco.TabIndex = 0
        Me.PicIco.TabStop = False
        '
        'LabProduct
        '
        Me.LabProduct.AutoSize = True
        Me.LabProduct.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabProduct.Location = New System.Drawing.Point(53, 9)
        Me.LabProduct.Name = "LabProduct"
        Me.LabProduct.Size = New System.Drawing.Size(169, 13)
        Me.LabProduct.TabIndex = 1
        Me.LabProduct.Text = "Brarevia .Net Forms Resize"
        '
        'LabVersion
        '
        Me.LabVersion.AutoSize = True
        Me.LabVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LabVersion.Location = New System.Drawing.Point(53, 75)
        Me.LabVersion.Name = "LabVersion"
        Me.LabVersion.Size = New System.Drawing.Size(116, 13)
        Me.LabVersion.TabIndex = 2
        Me.LabVersion.Text = "Trial evaluation version"
        '
        'ButOK
        '
        Me.ButOK.Location = New System.Drawing.Point(156, 125)
        Me.ButOK.Name = "ButOK"
        Me.ButOK.Size = New System.Drawing.Size(96, 24)
        Me.ButOK.TabIndex = 0
        Me.ButOK.Text = "OK"
        Me.ButOK.UseVisualStyleBackColor = True
        '
        'LabMessage
        '
        Me.LabMessage.AutoSize = True
        Me.LabMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LabMessage.Location = New System.Drawing.Point(53, 97)
        Me.LabMessage.Name = "LabMessage"
        Me.LabMessage.Size = New System.Drawing.Size(170, 13)
        Me.LabMessage.TabIndex = 4
        Me.LabMessage.Text = "Trial period will expire in %%% days"
        '
        'LabMail
        '
        Me.LabMail.AutoSize = True
        Me.LabMail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.LabMail.ForeColor = System.Drawing.Color.Blue
        Me.LabMail.Location = New System.Drawing.Point(54, 53)
        Me.LabMail.Name = "LabMail"
        Me.LabMail.Size = New System.Drawing.Size(143, 13)
        Me.LabMail.TabIndex = 9
        Me.LabMail.Text = "Mail: support@product-site.example"
        '
        'LabWeb
        '
        Me.LabWeb.AutoSize = True
        Me.LabWeb.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.LabWeb.ForeColor = System.Drawing.Color.Blue
        Me.LabWeb.Location = New System.Drawing.Point(54, 31)
        Me.LabWeb.Name = "LabWeb"
        Me.LabWeb.Size = New System.Drawing.Size(159, 13)
        Me.LabWeb.TabIndex = 8
        Me.LabWeb.Text = "Web: http://www.product-site.example"
        '
        'frmAbout
        '
        Me.AcceptButton = Me.ButOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(264, 159)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabMail)
        Me.Controls.Add(Me.LabWeb)
        Me.Controls.Add(Me.LabMessage)
        Me.Controls.Add(Me.ButOK)
        Me.Controls.Add(Me.LabVersion)
        Me.Controls.Add(Me.LabProduct)
        Me.Controls.Add(Me.PicIco)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Brarevia .Net Forms Resize"
        Me.TopMost = True
        CType(Me.PicIco, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PicIco As PictureBox
    Friend WithEvents LabProduct As Label
    Friend WithEvents LabVersion As Label
    Friend WithEvents ButOK As Button
    Friend WithEvents LabMessage As Label
    Friend WithEvents LabMail As Label
    Friend WithEvents LabWeb As Label
End Class
End Namespace
