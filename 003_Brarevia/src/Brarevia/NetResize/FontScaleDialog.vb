' Lets the user step a font scale percentage between 0 and 100 and see it applied to a sample
' label next to an unscaled one. Load copies the current percentage from the attached NetResize
' object. Each Up or Down press clamps ScaleValue and passes it back through UpdateForm. A timer
' repeats the press for as long as the left button stays held on either button. The form paints
' both sample labels itself and can be dragged by clicking anywhere on its surface.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace Brarevia.NetResize

    Partial Friend Class FontScaleDialog

#Region "Variabili di classe"

        ''' <summary>
        ''' The caller sets this before the form loads; while it is Nothing both buttons stay
        ''' disabled and NetResize is never updated.
        ''' </summary>
        Friend NetResize As NetResize = Nothing

        Private Const ScaleMin As Integer = 0
        Private Const ScaleMax As Integer = 100
        Private Const ScaleStep As Integer = 1
        ''' <summary>
        ''' Starts at the maximum, so a dialog opened without NetResize shows 100 %.
        ''' </summary>
        Private ScaleValue As Integer = ScaleMax

        ''' <summary>
        ''' At most one of these flags is True, because each MouseDown clears the other; the timer
        ''' reads them to repeat the press.
        ''' </summary>
        Private MouseDownUp As Boolean = False
        Private MouseDownDw As Boolean = False

        ''' <summary>
        ''' Win32 values: a non-client left-button-down on the caption hit-test area makes Windows
        ''' start moving the window.
        ''' </summary>
        Private Const WM_NCLBUTTONDOWN As Integer = &HA1
        Private Const HT_CAPTION As Integer = &H2

#End Region

#Region "Evento costruttore"
        Public Sub New()
            MyBase.New()
            ' Chiamata richiesta da Progettazione Windows Form.
            InitializeComponent()

            ' Aggiungere il codice di inizializzazione in InitializeComponent.
        End Sub
#End Region

#Region "Eventi bottoni"
        Private Sub CmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdClose.Click
            Me.Close()
        End Sub

        Private Sub CmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdUp.Click
            ' The value is clamped after the step, so at 100 a press gives 101 and is pulled back
            ' to 100; UpdateForm(True) still writes the value out.
            ScaleValue += ScaleStep
            If ScaleValue > ScaleMax Then ScaleValue = ScaleMax
            UpdateForm(True)
        End Sub

        Private Sub CmdDw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDw.Click
            ScaleValue -= ScaleStep
            If ScaleValue < ScaleMin Then ScaleValue = ScaleMin
            UpdateForm(True)
        End Sub
#End Region

#Region "Form events"
        Private Sub FontScaleDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            ' Stops the repeat so no tick runs against a closed form.
            TimerUpDw.Enabled = False
        End Sub

        Private Sub FontScaleDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Reads the stored percentage without writing it back, because UpdateForm(False) only
            ' refreshes the buttons and the sample.
            If Not NetResize Is Nothing Then ScaleValue = NetResize.FontScalePercent
            UpdateForm(False)
            TimerUpDw.Enabled = True
        End Sub
#End Region

#Region "Gestione pulsanti"
        Private Sub UpdateForm(ByVal bScaleChanged As Boolean)
            If Not NetResize Is Nothing Then
                ' When the font ratio is 1 and the percentage is already at the maximum, both
                ' buttons are disabled; otherwise each is disabled only at its own limit, so at 0
                ' only Down is off.
                If NetResize.CurrentRatioFont = 1 AndAlso ScaleValue = ScaleMax Then
                    CmdUp.Enabled = False
                    CmdDw.Enabled = False
                Else
                    CmdUp.Enabled = (ScaleValue <> ScaleMax)
                    CmdDw.Enabled = (ScaleValue <> ScaleMin)
                End If

                ' Skipped on Load, so opening the dialog never writes to NetResize.
                If bScaleChanged Then
                    NetResize.FontScalePercent = ScaleValue
                End If

                ' The sample is sized from the unscaled label's font size and NetResize's current
                ' font ratio; a Nothing font leaves lblResize as it was.
                Dim fSize As Single = NetResize.GetNewFontSize(lblNormal.Font.Size, NetResize.CurrentRatioFont)
                Dim fNewFont As Font = NetResize.GetNewFont(lblResize.Font, fSize)
                If Not fNewFont Is Nothing Then lblResize.Font = fNewFont

            Else
                CmdUp.Enabled = False
                CmdDw.Enabled = False
            End If
            lblScale.Text = ScaleValue.ToString + " %"
            ' Update paints any pending invalidation at once instead of waiting for the message
            ' loop, so the labels keep up while the timer is repeating.
            lblScale.Update()
            lblNormal.Update()
            lblResize.Update()
        End Sub

        Private Sub DrawText(ByVal c As Panel, ByVal g As Graphics)
            Dim rc As New Rectangle(c.ClientRectangle.Location, c.ClientRectangle.Size)
            ' Unqualified Padding is the form's own Padding, not the panel's, so both samples are
            ' inset by the dialog's margins.
            rc = New Rectangle(rc.Left + Padding.Left, rc.Top + Padding.Top, rc.Width - Padding.Horizontal, rc.Height - Padding.Vertical)
            ' The constructor copies GenericTypographic, so changing the flags leaves the shared
            ' instance alone; text is centred both ways on one line and cut at a word if it is too
            ' wide.
            Using sf As StringFormat = New StringFormat(StringFormat.GenericTypographic)
                sf.Alignment = StringAlignment.Center
                sf.FormatFlags = StringFormatFlags.NoWrap
                sf.LineAlignment = StringAlignment.Center
                sf.Trimming = StringTrimming.Word
                Using br As SolidBrush = New SolidBrush(c.ForeColor)
                    g.DrawString(c.Text, c.Font, br, rc, sf)
                End Using
            End Using
        End Sub

        Private Sub lblNormal_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblNormal.Paint
            DrawText(lblNormal, e.Graphics)
        End Sub

        Private Sub lblResize_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblResize.Paint
            DrawText(lblResize, e.Graphics)
        End Sub

        Private Sub CmdUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmdUp.MouseDown
            ' Only a left press starts the repeat; any other button clears it.
            MouseDownUp = (e.Button = MouseButtons.Left)
            MouseDownDw = False
        End Sub

        Private Sub CmdUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmdUp.MouseUp
            MouseDownUp = False
            MouseDownDw = False
        End Sub

        Private Sub CmdDw_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmdDw.MouseDown
            MouseDownUp = False
            MouseDownDw = (e.Button = MouseButtons.Left)
        End Sub

        Private Sub CmdDw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmdDw.MouseUp
            MouseDownUp = False
            MouseDownDw = False
        End Sub

        Private Sub TimerUpDw_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUpDw.Tick
            ' Calls the Click handlers directly, so held presses go through the same clamping and
            ' UpdateForm path as single clicks.
            If MouseDownUp Then
                CmdUp_Click(CmdUp, EventArgs.Empty)
            ElseIf MouseDownDw Then
                CmdDw_Click(CmdDw, EventArgs.Empty)
            End If
        End Sub
#End Region

        Private Sub FontScaleDialog_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
            If e.Button = MouseButtons.Left Then
                ' Capture is released first so the simulated caption click starts a normal move
                ' loop instead of the form keeping the mouse.
                NativeMethods.ReleaseCapture()
                NativeMethods.SendMessage(Me.Handle, WM_NCLBUTTONDOWN, New IntPtr(HT_CAPTION), New IntPtr(0))
            End If
        End Sub
    End Class
End Namespace
