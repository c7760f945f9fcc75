Imports Brarevia.NetResize

''' <summary>
''' NetResize on real forms under Xvfb: a 200x100 form is attached as designer code does, shown,
''' then resized.
''' </summary>
Public Class NetResizeTests
    Implements IDisposable

    ''' <summary>
    ''' The form starts at 200x100, so a resize to 400x200 gives a ratio of 2 on both axes, and a
    ''' resize to 400x150 gives 2 across and 1.5 down; the expected rectangles in the tests below
    ''' follow from these ratios.
    ''' </summary>
    Private ReadOnly m_Form As New Form With {.StartPosition = FormStartPosition.Manual, .ClientSize = New Size(200, 100)}
    Private ReadOnly m_Resize As New NetResize

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The resizer is disposed before the form it is attached to; xUnit builds a fresh instance
        ' of this class for each test and disposes it afterwards, so each test gets its own form
        ' and resizer.
        m_Resize.Dispose()
        m_Form.Dispose()
    End Sub

    Private Sub Attach(ParamArray controls As Control())
        ' ParentForm is set before the controls are added and before Show; the resizer records
        ' each control's original bounds at show time (see
        ' OriginalsFollowTheLayoutUntilShownThenStayFixed).
        m_Resize.ParentForm = m_Form
        m_Form.Controls.AddRange(controls)
        m_Form.Show()
        ' Pumping the message queue lets the form's show-time events be handled before a test
        ' reads any bounds.
        Application.DoEvents()
    End Sub

    Private Sub ResizeTo(width As Integer, height As Integer)
        ' Each resize is followed by DoEvents so the resize events reach the resizer before the
        ' assertions run.
        m_Form.ClientSize = New Size(width, height)
        Application.DoEvents()
    End Sub

    Private Shared Function At(Of T As {Control, New})(x As Integer, y As Integer, width As Integer, height As Integer) As T
        Return New T With {.Bounds = New Rectangle(x, y, width, height)}
    End Function

    ''' <summary>Runs the action on the open dialog of type T, then closes it.</summary>
    Private Sub OnDialog(Of T As Form)(action As Action(Of T))
        ' BeginInvoke queues the action, so OnDialog must be called before the Show method that
        ' opens the dialog; the queued call runs once messages are pumped with the dialog open.
        ' Single throws unless exactly one dialog of type T is open, and closing the dialog lets
        ' the Show call return.
        m_Form.BeginInvoke(New MethodInvoker(
            Sub()
                Dim dlg As T = Application.OpenForms.OfType(Of T)().Single()
                action(dlg)
                dlg.Close()
            End Sub))
    End Sub

    Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
        ' The On* event methods of Control are protected, so they are found by name through
        ' reflection and invoked with the single event argument.
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    ' The jobs

    <Fact>
    Public Sub ResizingScalesBoundsAndFontsAndShrinkingBackRestoresThem()
        Dim b = At(Of Button)(10, 10, 50, 20)
        Attach(b)
        Dim size As Single = b.Font.Size
        ' At ratio 2, (10,10,50,20) becomes (20,20,100,40). Shrinking back gives the exact first
        ' bounds, so each size comes from the recorded original and not from the last scaled
        ' value.
        ResizeTo(400, 200)
        Assert.Equal(New Rectangle(20, 20, 100, 40), b.Bounds)
        Assert.Equal(size * 2, b.Font.Size)
        ResizeTo(200, 100)
        Assert.Equal(New Rectangle(10, 10, 50, 20), b.Bounds)
        Assert.Equal(size, b.Font.Size)
    End Sub

    <Fact>
    Public Sub ControlsAddedLaterAreResizedAndRemovedOnesDropped()
        Dim removed = At(Of Button)(10, 40, 50, 20)
        Attach(removed)
        Dim added = At(Of Button)(10, 10, 50, 20)
        m_Form.Controls.Add(added)
        ' The button added after Show is recorded when it is added. The removed one loses its
        ' record, so its new bounds of (60,60,30,10) scale by 2 to (120,120,60,20).
        m_Form.Controls.Remove(removed)
        ' Its record is gone, so it is recorded afresh when it comes back.
        removed.Bounds = New Rectangle(60, 60, 30, 10)
        m_Form.Controls.Add(removed)
        ResizeTo(400, 200)
        Assert.Equal(New Rectangle(20, 20, 100, 40), added.Bounds)
        Assert.Equal(New Rectangle(120, 120, 60, 20), removed.Bounds)
    End Sub

    <Fact>
    Public Sub ExcludedTypesKeepWhatTheirSwitchesSay()
        ' The assertions fit the four switches read as position, size, child controls and font.
        ' CheckBox moves and scales its font but keeps its size. RadioButton keeps its position
        ' and font but scales its size. Panel scales but leaves its children alone. The lowercase
        ' radio button name still matches.
        m_Resize.ExcludedTypeAdd("System.Windows.Forms.CheckBox", True, False, True, True)
        m_Resize.ExcludedTypeAdd("system.windows.forms.radiobutton", False, True, True, False)
        m_Resize.ExcludedTypeAdd("System.Windows.Forms.Panel", True, True, False, True)
        Dim chk = At(Of CheckBox)(10, 10, 50, 20)
        Dim rad = At(Of RadioButton)(10, 40, 50, 20)
        Dim pnl = At(Of Panel)(100, 10, 50, 50)
        Dim inner = At(Of Button)(5, 5, 20, 20)
        pnl.Controls.Add(inner)
        Attach(chk, rad, pnl)
        Dim size As Single = rad.Font.Size
        ResizeTo(400, 200)
        Assert.Equal(New Rectangle(20, 20, 50, 20), chk.Bounds)
        Assert.Equal(size * 2, chk.Font.Size)
        Assert.Equal(New Rectangle(10, 40, 100, 40), rad.Bounds)
        Assert.Equal(size, rad.Font.Size)
        ' Panel (100,10,50,50) scales by 2, while its child keeps (5,5,20,20).
        Assert.Equal(New Rectangle(200, 20, 100, 100), pnl.Bounds)
        Assert.Equal(New Rectangle(5, 5, 20, 20), inner.Bounds)
    End Sub

    <Fact>
    Public Sub LabelsAutoEllipseGivesRecordedLabelsAnEllipsis()
        ' The switch is set before Attach, so it applies when the label is recorded at show time.
        m_Resize.LabelsAutoEllipse = True
        Dim lbl As New Label With {.AutoSize = True, .Text = "A long label text"}
        Attach(lbl)
        Assert.True(lbl.AutoEllipsis)
        Assert.False(lbl.AutoSize)
    End Sub

    <Fact>
    Public Sub FontScalePercentDampsFontsAndTheDialogMovesItWithinZeroAndHundred()
        Dim b = At(Of Button)(10, 10, 50, 20)
        Attach(b)
        Dim size As Single = b.Font.Size
        Dim states As New List(Of Boolean)
        ' At ratio 1 and 100 percent both buttons are off.
        OnDialog(Of FontScaleDialog)(Sub(dlg) states.AddRange({dlg.CmdUp.Enabled, dlg.CmdDw.Enabled}))
        m_Resize.ShowFontScaleDialog()
        ResizeTo(400, 200)
        ' With a ratio of 2 and 50 percent, the font grows by half the ratio's excess: size * (1 +
        ' (2 - 1) * 0.5) = size * 1.5.
        m_Resize.FontScalePercent = 50
        Assert.Equal(size * 1.5F, b.Font.Size)
        m_Resize.FontScalePercent = 1
        OnDialog(Of FontScaleDialog)(
            Sub(dlg)
                ' The step down takes the percent from 1 to 0, so the font returns to its unscaled
                ' size. The 101 steps up stop at 100, the upper limit checked below.
                dlg.CmdDw.PerformClick()
                states.AddRange({dlg.CmdUp.Enabled, dlg.CmdDw.Enabled})
                Assert.Equal(size, b.Font.Size)
                For i As Integer = 1 To 101
                    dlg.CmdUp.PerformClick()
                Next
                states.AddRange({dlg.CmdUp.Enabled, dlg.CmdDw.Enabled})
            End Sub)
        m_Resize.ShowFontScaleDialog()
        ' The states are (up, down) pairs: both off at the start, up on and down off at 0 percent,
        ' then up off and down on at 100 percent.
        Assert.Equal({False, False, True, False, False, True}, states)
        Assert.Equal(100, m_Resize.FontScalePercent)
        Assert.Equal(size * 2, b.Font.Size)
    End Sub

    <Fact>
    Public Sub AutoCompleteTextBoxShowsTheMatchingEntriesAndTakesTheChosenOne()
        Dim tb As TextBox = At(Of TextBox)(10, 10, 100, 20)
        tb.AutoCompleteMode = AutoCompleteMode.Suggest
        tb.AutoCompleteSource = AutoCompleteSource.CustomSource
        tb.AutoCompleteCustomSource.AddRange({"Banana", "Apricot", "Apple"})
        Attach(tb)
        tb.Focus()
        tb.Text = "ap"
        ' Typing "ap" with a key-up shows the popup form, listing the entries that start with "ap"
        ' regardless of case, in the order Apple, Apricot.
        Raise(tb, "OnKeyUp", New KeyEventArgs(Keys.P))
        Dim popup As AutoCompleteTextBox = Application.OpenForms.OfType(Of AutoCompleteTextBox)().Single()
        Assert.True(popup.Visible)
        Assert.Equal({"Apple", "Apricot"}, popup.Lst.Items.Cast(Of String)())
        Raise(tb, "OnKeyDown", New KeyEventArgs(Keys.Down))
        ' One Down and then Return take the second entry, Apricot, and hide the popup.
        Raise(tb, "OnKeyDown", New KeyEventArgs(Keys.Return))
        Assert.Equal("Apricot", tb.Text)
        Assert.False(popup.Visible)
    End Sub

    <Fact>
    Public Sub AboutBoxOpensWithItsPlaceholderIconAndCloses()
        ' Attach with no controls just attaches the resizer to the form and shows it, before the
        ' about box is opened.
        Attach()
        Dim hasIcon As Boolean = False
        OnDialog(Of frmAbout)(Sub(dlg) hasIcon = dlg.PicIco.Image IsNot Nothing)
        m_Resize.ShowAbout()
        Assert.True(hasIcon)
        Assert.Empty(Application.OpenForms.OfType(Of frmAbout)())
    End Sub

    ' The rules the jobs rest on

    <Fact>
    Public Sub FontSizesFollowTheRatioAsFarAsThePercentSays()
        Dim font As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
        ' The new size is 10 * (1 + (ratio - 1) * percent / 100): 15 at 100 percent, 12.5 and 7.5
        ' at 50 percent, and 10 at 0 percent. A result of 0 comes back as 1.
        Assert.Equal(15.0F, m_Resize.GetNewFontSize(10, 1.5F))
        m_Resize.FontScalePercent = 50
        Assert.Equal(12.5F, m_Resize.GetNewFontSize(10, 1.5F))
        Assert.Equal(7.5F, m_Resize.GetNewFontSize(10, 0.5F))
        m_Resize.FontScalePercent = 0
        Assert.Equal(10.0F, m_Resize.GetNewFontSize(10, 3))
        m_Resize.FontScalePercent = 100
        Assert.Equal(1.0F, m_Resize.GetNewFontSize(10, 0))
        ' GetNewFont returns Nothing when the size is unchanged or there is no font. Otherwise it
        ' returns a font of the new size with the same style and unit.
        Assert.Null(m_Resize.GetNewFont(font, 10))
        Assert.Null(m_Resize.GetNewFont(Nothing, 12))
        Dim bigger As Font = m_Resize.GetNewFont(font, 12)
        Assert.Equal({12.0F, font.Style, font.Unit}, {bigger.Size, CSng(bigger.Style), CSng(bigger.Unit)})
    End Sub

    <Fact>
    Public Sub OriginalsFollowTheLayoutUntilShownThenStayFixed()
        Dim b = At(Of Button)(10, 10, 50, 20)
        m_Resize.ParentForm = m_Form
        m_Form.Controls.Add(b)
        Assert.False(m_Resize.InitializedForm)
        ' Bounds changed before Show still count, so the recorded original is (20,10,40,20). The
        ' Left = 100 set after Show is ignored.
        b.Bounds = New Rectangle(20, 10, 40, 20)
        Attach()
        Assert.True(m_Resize.InitializedForm)
        b.Left = 100
        ' The font follows the smaller of the two ratios.
        Dim size As Single = b.Font.Size
        ResizeTo(400, 150)
        ' At ratios 2 and 1.5, (20,10,40,20) becomes (40,15,80,30).
        Assert.Equal(New Rectangle(40, 15, 80, 30), b.Bounds)
        Assert.Equal(size * 1.5F, b.Font.Size)
        ' A control added to the scaled form is placed at that scale.
        Dim added = At(Of Button)(20, 30, 100, 30)
        m_Form.Controls.Add(added)
        Assert.Equal(size * 1.5F, added.Font.Size)
        ResizeTo(200, 100)
        ' The button added at (20,30,100,30) on the scaled form is recorded divided by the current
        ' ratios, giving (10,20,50,20), so shrinking back to 200x100 returns it there.
        Assert.Equal(New Rectangle(10, 20, 50, 20), added.Bounds)
    End Sub

    <Fact>
    Public Sub TabControlsScaleTheirTabSizeAndPadding()
        Dim tabs = At(Of TabControl)(10, 10, 100, 50)
        tabs.SizeMode = TabSizeMode.Fixed
        tabs.ItemSize = New Size(40, 16)
        tabs.Padding = New Point(6, 4)
        tabs.TabPages.Add("One")
        Attach(tabs)
        ResizeTo(400, 150)
        ' At 2 across and 1.5 down, the tab control's bounds scale per axis, as do ItemSize (40x16
        ' to 80x24) and Padding (6,4 to 12,6).
        Assert.Equal(New Rectangle(20, 15, 200, 75), tabs.Bounds)
        Assert.Equal(New Size(80, 24), tabs.ItemSize)
        Assert.Equal(New Point(12, 6), tabs.Padding)
    End Sub

    <Fact>
    Public Sub TextBoxesBecomeMultilineAtTheirHeightButPasswordBoxesStaySingleLine()
        Dim tb = At(Of TextBox)(10, 10, 100, 20)
        Dim pw = At(Of TextBox)(10, 40, 100, 20)
        pw.PasswordChar = "*"c
        Attach(tb, pw)
        ' Showing alone, with no resize, turns the plain box multiline and keeps the 20-pixel
        ' height it was given. The box with a PasswordChar stays single-line.
        Assert.True(tb.Multiline)
        Assert.Equal(20, tb.Height)
        Assert.False(pw.Multiline)
    End Sub

    <Fact>
    Public Sub DataGridViewCellStyleFontsScale()
        Dim grid = At(Of DataGridView)(10, 10, 100, 50)
        Attach(grid)
        Dim sizes = {grid.DefaultCellStyle.Font.Size, grid.ColumnHeadersDefaultCellStyle.Font.Size, grid.RowHeadersDefaultCellStyle.Font.Size}
        ResizeTo(400, 200)
        ' The default, column-header and row-header cell style fonts each double at ratio 2.
        Assert.Equal(sizes.Select(Function(s) s * 2),
                     {grid.DefaultCellStyle.Font.Size, grid.ColumnHeadersDefaultCellStyle.Font.Size, grid.RowHeadersDefaultCellStyle.Font.Size})
    End Sub

    <Fact>
    Public Sub ShapeBoundsRecordTheBoundsOfAShapeThatIsNoLine()
        ' ShapeBounds built from a control copies its left, top, width and height.
        Dim bounds As New App.Shapes.ShapeBounds(At(Of Button)(10, 20, 30, 40))
        Assert.Equal({10, 20, 30, 40}, {bounds.Left, bounds.Top, bounds.Width, bounds.Height})
    End Sub

    <Fact>
    Public Sub DisposingUnhooksTheForm()
        Dim b = At(Of Button)(10, 10, 50, 20)
        Attach(b)
        m_Resize.Dispose()
        Assert.True(m_Resize.IsDisposed)
        ' After Dispose, a resize leaves the button at its first bounds, so the resizer no longer
        ' acts on the form.
        ResizeTo(400, 200)
        Assert.Equal(New Rectangle(10, 10, 50, 20), b.Bounds)
    End Sub
End Class
