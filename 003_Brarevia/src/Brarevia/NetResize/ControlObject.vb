' Records one control's original geometry for NetResize so that later scaling can start from the
' originals: bounds, client rectangle, font sizes, tab item size, grid font sizes and container
' shapes. On storing, it also adjusts the control so that assigned sizes hold, setting a Top-Left
' anchor and turning off AutoSize and IntegralHeight. For TextBoxes it switches single-line boxes
' to Multiline and sets margins or a formatting rectangle around docked child controls. Event
' handlers re-record the originals until NetResize reports an initialized form, and they forward
' child add and remove and focus changes to the owning NetResize. SaveProperties and
' RestoreProperties keep list and combo selection, and Clear drops every reference. Option Compare
' Text makes this file's string comparisons case-insensitive, e.g. the "NetTabPage2" and
' "ControlDummy" checks.
Option Compare Text

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace Brarevia.NetResize
    Friend Class ControlObject

        ''' <summary>
        ''' Lets Clear(True) re-enter itself on the control's owning thread through Invoke.
        ''' </summary>
        Private Delegate Sub ClearDelegate(ByVal bClearFont As Boolean)

        ''' <summary>
        ''' Because this field is declared WithEvents, every "Handles OriginalControl.*" handler
        ''' follows the value assigned here; setting it to Nothing in Clear detaches them all.
        ''' </summary>
        Friend WithEvents OriginalControl As Control

        ''' <summary>
        ''' Computed by NetResize.CalcClientRectangle from OriginalClientRC whenever the bounds are
        ''' stored.
        ''' </summary>
        Friend CurrentClientRC As Rectangle
        Friend OriginalClientRC As Rectangle
        ''' <summary>
        ''' Zero when the control had no Font at store time (see StoreFont).
        ''' </summary>
        Friend OriginalFontSize As Single
        Friend OriginalFontSizeColumnHeadersDefaultCellStyle As Single
        Friend OriginalFontSizeDefaultCellStyle As Single
        Friend OriginalFontSizeRowHeadersDefaultCellStyle As Single
        Friend OriginalHeight As Integer
        Friend OriginalItemSize As Size
        Friend OriginalLeft As Integer
        ''' <summary>
        ''' Set only for TabControl, copied from its Padding.
        ''' </summary>
        Friend OriginalPadding As Point
        ''' <summary>
        ''' Filled only for a ShapeContainer, with one ControlBounds per shape in container order.
        ''' </summary>
        Friend OriginalShapes As List(Of ControlBounds)
        Friend OriginalTop As Integer
        Friend OriginalWidth As Integer
        Friend PreviousSize As Size = Size.Empty
        ''' <summary>
        ''' These four flags default to True; for types not handled specially, StoreControl replaces
        ''' them with NetResize's per-type lookups, and a ShapeContainer turns ResizeSize off.
        ''' </summary>
        Friend ResizeLocation As Boolean = True
        Friend ResizeSize As Boolean = True
        Friend ResizeChildren As Boolean = True
        Friend ResizeFont As Boolean = True
        ''' <summary>
        ''' When False, a multiline TextBox without scrollbars is kept acting as a single line:
        ''' plain Enter is swallowed, WordWrap is turned off, and the text is vertically centered.
        ''' </summary>
        Friend ResizeTextBoxMultiline As Boolean = False
        Friend IsShapeContainer As Boolean = False
        Friend IsSplitterPanel As Boolean = False
        ''' <summary>
        ''' Assigned only when the control is a TextBox, so the m_TextBox_* handlers are attached
        ''' only for text boxes.
        ''' </summary>
        Private WithEvents m_TextBox As TextBox
        Private m_AutoCompleteTextBox As AutoCompleteTextBox = Nothing
        Private m_Resize As NetResize
        ''' <summary>
        ''' The four m_Cur* fields are the snapshot written by SaveProperties and read by
        ''' RestoreProperties; an index of -1 means no selection.
        ''' </summary>
        Private m_CurText As String = String.Empty
        Private m_CurSelectedIndex As Integer = -1
        Private m_CurSelectionStart As Integer = 0
        Private m_CurSelectionLength As Integer = 0
        ''' <summary>
        ''' Set to True only for CheckedListBox, ListBox and ComboBox in StoreControl; otherwise
        ''' Save and Restore do nothing.
        ''' </summary>
        Private m_SaveRestoreProps As Boolean = False
        ''' <summary>
        ''' Reentrancy guard: TextBoxCheckProperties sets Multiline and may resize the box, which
        ''' raises MultilineChanged and would otherwise call back into it.
        ''' </summary>
        Private m_TextBoxChecking As Boolean = False

        Public Sub New(ByVal oResize As NetResize, ByVal oControl As Control)
            StoreControl(oResize, oControl)
        End Sub

        Public Sub Clear()
            Clear(False)
        End Sub

        ''' <summary>
        ''' With bClearFont, the Font reset must run on the control's own thread, so a cross-thread
        ''' call re-enters through Invoke; the outer call then continues and finds the helper
        ''' references already cleared. Without bClearFont only the reference is dropped, and the
        ''' font is left as it is.
        ''' </summary>
        Public Sub Clear(ByVal bClearFont As Boolean)
            If Not Me.OriginalControl Is Nothing Then
                If bClearFont Then
                    If Me.OriginalControl.InvokeRequired Then
                        Me.OriginalControl.Invoke(New ClearDelegate(AddressOf Clear), New Object() {bClearFont})
                    Else
                        Me.OriginalControl.Font = Nothing

                        Me.OriginalControl = Nothing
                    End If
                Else
                    Me.OriginalControl = Nothing
                End If
            End If
            ' A visible auto-complete helper is closed and a hidden one is disposed; in both cases
            ' the reference is released.
            If Not m_AutoCompleteTextBox Is Nothing Then
                If m_AutoCompleteTextBox.Visible Then
                    m_AutoCompleteTextBox.Close()
                Else
                    m_AutoCompleteTextBox.Dispose()
                End If
                m_AutoCompleteTextBox = Nothing
            End If
            m_TextBox = Nothing
            m_Resize = Nothing
        End Sub

        ''' <summary>
        ''' Linear search by reference identity over the stored shapes; returns Nothing when no
        ''' shapes were stored or none matches.
        ''' </summary>
        Public Function FindShape(ByVal oShape As Object) As ControlBounds
            If Not Me.OriginalShapes Is Nothing Then
                For Each oBounds As ControlBounds In Me.OriginalShapes
                    If oBounds.Shape Is oShape Then
                        Return oBounds
                    End If
                Next
            End If
            Return Nothing
        End Function

        Private Function TextBoxCanAutoResize() As Boolean
            ' Only boxes without a password character qualify (ChrW(0) means none), so password
            ' boxes are never switched to Multiline.
            Return Me.m_TextBox.PasswordChar.Equals(ChrW(0)) AndAlso Not Me.m_TextBox.UseSystemPasswordChar
        End Function

        ''' <summary>
        ''' While NetResize has no ParentForm this calls StoreControl with the control already held,
        ''' so bSameControl is True; the call only reassigns the two references and records no new
        ''' bounds.
        ''' </summary>
        Private Sub OriginalControl_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OriginalControl.ClientSizeChanged
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                If Me.m_Resize.ParentForm Is Nothing Then
                    Me.StoreControl(Me.m_Resize, Me.OriginalControl)
                End If
            End If
        End Sub

        Private Sub OriginalControl_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles OriginalControl.ControlAdded
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDisposed Then
                ' A new child is handed to NetResize only when recursion into this control is
                ' allowed and ResizeChildren is set; the grid refresh follows the registration.
                If NativeMethods.CanRecurseControlChilds(Me.m_Resize, Me.OriginalControl) AndAlso Me.ResizeChildren Then
                    Me.m_Resize.ControlAdded(e.Control)
                    Me.m_Resize.DataGridViewPresentRefresh()
                End If
            End If
        End Sub

        Private Sub OriginalControl_ControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs) Handles OriginalControl.ControlRemoved
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDisposed Then
                Me.m_Resize.ControlRemoved(e.Control)
            End If
        End Sub

        Private Sub StoreOriginalBounds(ByVal oResize As NetResize, ByVal oControl As Control)
            ' NetResize sizes tab pages first, so the bounds recorded below already include that
            ' size; the "NetTabPage2" check compares the type name without regard to case.
            If TypeOf oControl Is TabPage Then
                oResize.SetTabPageSize(CType(oControl, TabPage))
            ElseIf TypeName(oControl) = "NetTabPage2" Then
                oResize.SetTabPage2Size(oControl)
            End If
            Me.OriginalLeft = oControl.Left
            Me.OriginalTop = oControl.Top
            Me.OriginalWidth = oControl.Width
            Me.OriginalHeight = oControl.Height
            Me.OriginalClientRC = New Rectangle(oControl.ClientRectangle.Location, oControl.ClientRectangle.Size)
            Me.PreviousSize = oControl.Size
            ' Must come after OriginalClientRC is set, because it is derived from it.
            Me.CurrentClientRC = oResize.CalcClientRectangle(oControl, Me.OriginalClientRC, False)
        End Sub

        Private Sub StoreControl(ByVal oResize As NetResize, ByVal oControl As Control)
            ' Re-storing the same control skips all recording and adjustment below; only the
            ' references are refreshed.
            Dim bSameControl As Boolean = (oControl Is Me.OriginalControl)
            Me.m_Resize = oResize
            Me.OriginalControl = oControl
            ' Nothing is recorded or altered in design mode, so the designer never sees the forced
            ' anchor or the other property changes.
            If Not bSameControl AndAlso Not oResize Is Nothing AndAlso Not oResize.IsDesignMode Then
                StoreOriginalBounds(oResize, oControl)
                ' A fixed Top-Left anchor stops the layout engine from moving or stretching the
                ' control on its own while NetResize sets the bounds.
                If Not oControl.Anchor = (AnchorStyles.Top Or AnchorStyles.Left) Then
                    oControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                End If
                ' A page that is not the selected one takes the selected page's size, so every
                ' page starts from the same size; the parent is cast to TabControl here.
                If TypeOf oControl Is TabPage Then
                    If Not oControl.Parent Is Nothing Then
                        Dim oTab As TabPage = CType(oControl.Parent, TabControl).SelectedTab
                        If Not oTab Is Nothing AndAlso Not oTab Is oControl Then
                            oControl.Size = New Size(oTab.Width, oTab.Height)
                        End If
                    End If
                ElseIf TypeOf oControl Is Label Then
                    ' AutoSize is turned off so the label keeps the size it is given; AutoEllipsis
                    ' is only ever turned on, and only when NetResize.LabelsAutoEllipse is set.
                    With CType(oControl, Label)
                        If .AutoSize Then
                            .AutoSize = False
                        End If
                        If Not .AutoEllipsis Then
                            If oResize.LabelsAutoEllipse Then
                                .AutoEllipsis = True
                            End If
                        End If
                    End With
                ElseIf TypeOf oControl Is CheckedListBox Then
                    ' CheckedListBox is tested before ListBox because it derives from ListBox;
                    ' IntegralHeight is cleared so a scaled height does not snap to whole item
                    ' rows.
                    With CType(oControl, CheckedListBox)
                        If .IntegralHeight Then
                            .IntegralHeight = False
                        End If
                    End With
                    Me.m_SaveRestoreProps = True
                ElseIf TypeOf oControl Is ListBox Then
                    With CType(oControl, ListBox)
                        If .IntegralHeight Then
                            .IntegralHeight = False
                        End If
                    End With
                    Me.m_SaveRestoreProps = True
                ElseIf TypeOf oControl Is ComboBox Then
                    With CType(oControl, ComboBox)
                        If .IntegralHeight Then
                            .IntegralHeight = False
                        End If
                    End With
                    Me.m_SaveRestoreProps = True
                ElseIf TypeOf oControl Is TextBox Then
                    ' TextBoxCheckProperties runs before the auto-complete check, so the box is
                    ' already in its adjusted state when the helper is created.
                    m_TextBox = CType(oControl, TextBox)
                    TextBoxCheckProperties()
                    If AutoCompleteTextBox.IsAutocompleteTextBox(m_TextBox) Then
                        m_AutoCompleteTextBox = New AutoCompleteTextBox(m_TextBox)
                    End If
                ElseIf TypeOf oControl Is TabControl Then
                    With CType(oControl, TabControl)
                        Me.OriginalPadding = New Point(.Padding.X, .Padding.Y)
                        Dim curMaxW As Integer = 0
                        Dim curMaxH As Integer = 0
                        ' A non-empty ItemSize is used as it is; otherwise the widest and tallest
                        ' tab headers are combined, e.g. tabs of 60x20 and 80x18 give 80x20, and
                        ' zero pages give 0x0.
                        If Not .ItemSize.IsEmpty Then
                            curMaxW = .ItemSize.Width
                            curMaxH = .ItemSize.Height
                        Else
                            If .TabPages.Count > 0 Then
                                For i As Integer = 0 To .TabPages.Count - 1
                                    Dim tabSize As Size = .GetTabRect(i).Size
                                    If tabSize.Width > curMaxW Then
                                        curMaxW = tabSize.Width
                                    End If
                                    If tabSize.Height > curMaxH Then
                                        curMaxH = tabSize.Height
                                    End If
                                Next
                            End If
                        End If
                        Me.OriginalItemSize = New Size(curMaxW, curMaxH)
                    End With
                ElseIf TypeOf oControl Is DataGridView Then
                    With CType(oControl, DataGridView)
                        ' The three cell-style font sizes are read before the fonts are replaced,
                        ' so they reflect the grid's starting fonts.
                        Me.OriginalFontSizeDefaultCellStyle = .DefaultCellStyle.Font.Size
                        Me.OriginalFontSizeColumnHeadersDefaultCellStyle = .ColumnHeadersDefaultCellStyle.Font.Size
                        Me.OriginalFontSizeRowHeadersDefaultCellStyle = .RowHeadersDefaultCellStyle.Font.Size
                        ' Force font cloning for this grid
                        .DefaultCellStyle.Font = DirectCast(.DefaultCellStyle.Font.Clone(), Font)
                        .ColumnHeadersDefaultCellStyle.Font = DirectCast(.ColumnHeadersDefaultCellStyle.Font.Clone(), Font)
                        .RowHeadersDefaultCellStyle.Font = .RowHeadersDefaultCellStyle.Font
                    End With
                Else
                    ' Other types are matched by their full type name; the ShapeContainer is
                    ' accessed late-bound through Object, so no compile-time reference to its type
                    ' is needed.
                    Dim sType As String = oControl.GetType.FullName
                    Select Case sType
                        Case "Microsoft.VisualBasic.PowerPacks.ShapeContainer"
                            Me.IsShapeContainer = True
                            If Not Me.OriginalShapes Is Nothing Then
                                Me.OriginalShapes.Clear()
                            Else
                                Me.OriginalShapes = New List(Of ControlBounds)
                            End If
                            Dim oContainer As Object = oControl
                            For i As Integer = 0 To oContainer.Shapes.Count - 1
                                Me.OriginalShapes.Add(New ControlBounds(oContainer.Shapes.Item(i)))
                            Next
                            ' Each shape's own bounds are tracked in OriginalShapes, and the
                            ' container itself is not resized.
                            Me.ResizeSize = False
                        Case "System.Windows.Forms.SplitterPanel"
                            Me.IsSplitterPanel = True
                        Case Else
                            ' For any other type, NetResize's lookups keyed by the full type name
                            ' decide which of location, size, children and font are scaled.
                            Me.ResizeLocation = Me.m_Resize.ExcludedTypeResizeLocation(sType)
                            Me.ResizeSize = Me.m_Resize.ExcludedTypeResizeSize(sType)
                            Me.ResizeChildren = Me.m_Resize.ExcludedTypeResizeChildren(sType)
                            Me.ResizeFont = Me.m_Resize.ExcludedTypeResizeFont(sType)
                    End Select
                End If
                ' Runs last, after every type-specific adjustment, for every type stored at run
                ' time.
                StoreFont(oControl)
            End If
        End Sub

        Private Sub StoreFont(ByVal oControl As Control)
            If Not oControl.Font Is Nothing Then
                Me.OriginalFontSize = oControl.Font.Size
            Else
                Me.OriginalFontSize = 0
            End If
        End Sub

        ''' <summary>
        ''' Records the list or combo selection so that RestoreProperties can reapply it after a
        ''' resize; the ListBox test also matches CheckedListBox.
        ''' </summary>
        Public Sub SaveProperties()
            If Me.m_SaveRestoreProps Then
                If TypeOf Me.OriginalControl Is ComboBox Then
                    With CType(Me.OriginalControl, ComboBox)
                        Me.m_CurText = .Text
                        Me.m_CurSelectionStart = .SelectionStart
                        Me.m_CurSelectionLength = .SelectionLength
                        Me.m_CurSelectedIndex = .SelectedIndex
                    End With
                ElseIf TypeOf Me.OriginalControl Is ListBox Then
                    With CType(Me.OriginalControl, ListBox)
                        Me.m_CurSelectedIndex = .SelectedIndex
                    End With
                ElseIf TypeOf Me.OriginalControl Is CheckedListBox Then
                    With CType(Me.OriginalControl, CheckedListBox)
                        Me.m_CurSelectedIndex = .SelectedIndex
                    End With
                End If
            End If
        End Sub

        Public Sub RestoreProperties()
            If Me.m_SaveRestoreProps Then
                ' The index is restored first because changing SelectedIndex rewrites the Text;
                ' the text and caret are restored only for editable styles, since a DropDownList's
                ' text follows its selection.
                If TypeOf Me.OriginalControl Is ComboBox Then
                    With CType(Me.OriginalControl, ComboBox)
                        Try
                            If Not .SelectedIndex = Me.m_CurSelectedIndex Then
                                .SelectedIndex = Me.m_CurSelectedIndex
                            End If
                            If Not .DropDownStyle = ComboBoxStyle.DropDownList Then
                                If .Text <> Me.m_CurText Then
                                    .Text = Me.m_CurText
                                End If
                                ' The selection is reapplied only for a non-negative start on
                                ' non-empty text, e.g. start 3 with length 2 on "abcdef" selects
                                ' "de".
                                If Me.m_CurSelectionStart > -1 AndAlso Me.m_CurSelectionStart + Me.m_CurSelectionLength > -1 AndAlso .Text <> String.Empty Then
                                    .[Select](Me.m_CurSelectionStart, Me.m_CurSelectionLength)
                                End If
                            End If
                        Finally
                        End Try
                    End With
                ElseIf TypeOf Me.OriginalControl Is ListBox Then
                    With CType(Me.OriginalControl, ListBox)
                        If Not .SelectedIndex = Me.m_CurSelectedIndex Then
                            .SelectedIndex = Me.m_CurSelectedIndex
                        End If
                    End With
                ElseIf TypeOf Me.OriginalControl Is CheckedListBox Then
                    With CType(Me.OriginalControl, CheckedListBox)
                        If Not .SelectedIndex = Me.m_CurSelectedIndex Then
                            .SelectedIndex = Me.m_CurSelectedIndex
                        End If
                    End With
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adding or removing a child inside the box changes the space taken by docked children, so
        ''' the margins are recomputed.
        ''' </summary>
        Private Sub m_TextBox_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles m_TextBox.ControlAdded
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                If sender Is Me.m_TextBox AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                    TextBoxAdjust()
                End If
            End If
        End Sub

        Private Sub m_TextBox_ControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs) Handles m_TextBox.ControlRemoved
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                If sender Is Me.m_TextBox AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                    TextBoxAdjust()
                End If
            End If
        End Sub

        Private Sub m_TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyDown
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                ' A plain Enter is swallowed so that a box made multiline by
                ' TextBoxCheckProperties still takes no new lines; Alt+Enter and Shift+Enter pass
                ' through.
                If sender Is Me.m_TextBox AndAlso Me.m_TextBox.Multiline AndAlso Me.m_TextBox.ScrollBars = ScrollBars.None AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                    If Not Me.ResizeTextBoxMultiline Then
                        If Not e.Alt AndAlso Not e.Shift Then
                            If e.KeyCode = Keys.Enter Then
                                e.SuppressKeyPress = True
                                e.Handled = True
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub m_TextBox_MultilineChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.MultilineChanged
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                ' Text and Multiline changes re-check the box only while it is visible;
                ' TextBoxCheckProperties ends in TextBoxAdjust.
                If sender Is Me.m_TextBox AndAlso Me.m_TextBox.Visible AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                    TextBoxCheckProperties()
                End If
            End If
        End Sub

        Private Sub m_TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.TextChanged
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                If sender Is Me.m_TextBox AndAlso Me.m_TextBox.Visible AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                    TextBoxCheckProperties()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Visibility changes only redo margins, since TextBoxAdjust does nothing while the box is
        ''' hidden.
        ''' </summary>
        Private Sub m_TextBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.VisibleChanged
            If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                If sender Is Me.m_TextBox AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                    TextBoxAdjust()
                End If
            End If
        End Sub

        Private Sub TextBoxCheckProperties()
            If Not Me.m_TextBoxChecking Then
                Me.m_TextBoxChecking = True
                If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                    If Not Me.m_TextBox Is Nothing AndAlso Not Me.m_TextBox.IsDisposed AndAlso Not Me.m_TextBox.Disposing Then
                        Dim bControlHandleCreated As Boolean = Me.m_TextBox.IsHandleCreated
                        Dim bControlVisible As Boolean = Me.m_TextBox.Visible
                        ' The single-line box becomes Multiline with its height saved and
                        ' restored, because switching to Multiline may change Height.
                        If Not Me.m_TextBox.Multiline AndAlso TextBoxCanAutoResize() Then
                            With Me.m_TextBox
                                If Not .Multiline Then
                                    Dim iSave As Integer = .Height
                                    .Multiline = True
                                    If Not .Height = iSave Then
                                        .Height = iSave
                                    End If
                                End If
                            End With
                        End If
                        ' WordWrap is turned off only before the handle exists and while the box
                        ' is hidden, so it happens during initial setup and not after the user
                        ' sees the box.
                        If Me.m_TextBox.Multiline AndAlso Not bControlHandleCreated AndAlso Not bControlVisible Then
                            If Not Me.ResizeTextBoxMultiline Then
                                If Me.m_TextBox.ScrollBars = ScrollBars.None Then
                                    If Me.m_TextBox.WordWrap Then
                                        Me.m_TextBox.WordWrap = False
                                    End If
                                End If
                            End If
                        End If
                        ' Runs even when nothing above changed, so margins follow every check.
                        TextBoxAdjust()
                    End If
                End If
                Me.m_TextBoxChecking = False
            End If
        End Sub

        ''' <summary>
        ''' Narrows the text area around visible child controls docked Left or Right, adding a
        ''' 2-pixel gap on each occupied side, e.g. a visible 16-pixel button docked Right gives
        ''' lRight 18. Single-line boxes get edit margins; multiline boxes get a formatting
        ''' rectangle. It does nothing until the handle exists and the box is visible.
        ''' </summary>
        Friend Sub TextBoxAdjust()
            If Not Me.m_TextBox Is Nothing AndAlso Me.m_TextBox.IsHandleCreated AndAlso Me.m_TextBox.Visible Then
                Dim hWnd As IntPtr = Me.m_TextBox.Handle
                Dim lLeft As Integer = 0
                Dim lRight As Integer = 0
                If Me.m_TextBox.Controls.Count > 0 Then
                    For Each c As Control In Me.m_TextBox.Controls
                        If c.Visible Then
                            If c.Dock = DockStyle.Left Then
                                lLeft += c.Width
                            ElseIf c.Dock = DockStyle.Right Then
                                lRight += c.Width
                            End If
                        End If
                    Next
                    If lLeft > 0 Then
                        lLeft += 2
                    End If
                    If lRight > 0 Then
                        lRight += 2
                    End If
                End If
                If Not Me.m_TextBox.Multiline Then
                    'Reset the margins to the defaults of the font  
                    NativeMethods.SendMessage(hWnd, NativeMethods.EM_SETMARGINS, New IntPtr(NativeMethods.EC_USEFONTINFO), IntPtr.Zero)
                    'Retrieve the current margins of the textbox.  
                    Dim lMargin As Integer = NativeMethods.SendMessage(Me.m_TextBox.Handle, NativeMethods.EM_GETMARGINS, IntPtr.Zero, IntPtr.Zero).ToInt32
                    'Add the original margins of textbox (mainly the default windows margins, the 'margin error' of the textbox).  
                    lLeft += (lMargin And &HFFFF)
                    ' EM_GETMARGINS packs the left margin in the low word and the right margin in
                    ' the high word; e.g. font margins 2 and 3 with the 18 above give lLeft 2 and
                    ' lRight 21.
                    lRight += (lMargin >> 16) And &HFFFF
                    Dim lMarginsFlags As Integer = 0
                    Dim lMarginsValue As Integer = 0
                    If lLeft > 0 OrElse lRight > 0 Then
                        If lLeft > 0 Then
                            lMarginsFlags = lMarginsFlags Or NativeMethods.EC_LEFTMARGIN
                        End If
                        If lRight > 0 Then
                            lMarginsFlags = lMarginsFlags Or NativeMethods.EC_RIGHTMARGIN
                        End If
                        ' Packed the same way for EM_SETMARGINS: 21 and 2 give (21 << 16) Or 2,
                        ' and only the sides flagged above are applied.
                        lMarginsValue = (lRight << 16) Or (lLeft And &HFFFF)
                    Else
                        ' With no margins needed, EC_USEFONTINFO again resets both to the font defaults.
                        lMarginsFlags = NativeMethods.EC_USEFONTINFO
                    End If
                    'Set the margin + the 'margin error'.  
                    'Now you have the textbox where the text start exactly where you want (at lLeft position).  
                    NativeMethods.SendMessage(hWnd, NativeMethods.EM_SETMARGINS, New IntPtr(lMarginsFlags), New IntPtr(lMarginsValue))
                Else
                    ' Shifts the client rectangle past the left children and shrinks it by both
                    ' sides, never below width 1; e.g. width 100 with lLeft 20 gives X 20 and
                    ' width 80.
                    Dim rcClient As Rectangle = Me.m_TextBox.ClientRectangle
                    If lLeft > 0 Then
                        rcClient.X += lLeft
                        If rcClient.Width > lLeft Then
                            rcClient.Width -= lLeft
                        Else
                            rcClient.Width = 1
                        End If
                    End If
                    If lRight > 0 Then
                        If rcClient.Width > lRight Then
                            rcClient.Width -= lRight
                        Else
                            rcClient.Width = 1
                        End If
                    End If
                    ' Boxes with scrollbars, or with ResizeTextBoxMultiline set, take the narrowed
                    ' rectangle as it is.
                    If Not Me.m_TextBox.ScrollBars = ScrollBars.None OrElse Me.ResizeTextBoxMultiline Then
                        Dim rcFormat As NativeMethods.RECT = New NativeMethods.RECT(rcClient)
                        NativeMethods.SendMessageRect(hWnd, NativeMethods.EM_SETRECT, IntPtr.Zero, rcFormat)
                    Else
                        Dim rcOldFormat As New NativeMethods.RECT
                        NativeMethods.SendMessageRect(hWnd, NativeMethods.EM_GETRECT, IntPtr.Zero, rcOldFormat)
                        ' Otherwise one line is vertically centered: the height of "H" is rounded
                        ' up to even, e.g. a client height of 30 with a text height of 15 becomes
                        ' 16, giving Top 7 and Bottom 23, clamped to the client area.
                        Dim textHeight As Integer = TextRenderer.MeasureText("H", Me.m_TextBox.Font, rcClient.Size, TextFormatFlags.TextBoxControl).Height
                        If ((textHeight Mod 2) > 0) Then
                            textHeight += 1
                        End If
                        Dim rcNewFormat As New NativeMethods.RECT
                        rcNewFormat.Top = ((rcClient.Height \ 2) - (textHeight \ 2))
                        If rcNewFormat.Top < rcClient.Top Then
                            rcNewFormat.Top = rcClient.Top
                        End If
                        rcNewFormat.Bottom = (rcNewFormat.Top + textHeight)
                        If rcNewFormat.Bottom > rcClient.Bottom Then
                            rcNewFormat.Bottom = rcClient.Bottom
                        End If
                        ' Left and right are inset by the border width that matches BorderStyle,
                        ' so the text does not touch the border.
                        Select Case Me.m_TextBox.BorderStyle
                            Case BorderStyle.None
                                rcNewFormat.Left = rcClient.Left
                                rcNewFormat.Right = rcClient.Right
                            Case BorderStyle.FixedSingle
                                rcNewFormat.Left = rcClient.Left + SystemInformation.BorderSize.Width
                                rcNewFormat.Right = rcClient.Right - SystemInformation.BorderSize.Width
                            Case BorderStyle.Fixed3D
                                rcNewFormat.Left = rcClient.Left + SystemInformation.Border3DSize.Width
                                rcNewFormat.Right = rcClient.Right - SystemInformation.Border3DSize.Width
                        End Select
                        ' The rectangle is sent only when it differs from the current one, which
                        ' avoids repeated messages on every adjust.
                        If Not rcOldFormat.IsEqual(rcNewFormat) Then
                            ' EM_SETRECTNP
                            NativeMethods.SendMessageRect(hWnd, NativeMethods.EM_SETRECTNP, IntPtr.Zero, rcNewFormat)
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub OriginalControl_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OriginalControl.LocationChanged
            If sender Is Me.OriginalControl Then
                If Not Me.OriginalControl.IsDisposed AndAlso Not Me.OriginalControl.Disposing Then
                    If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                        ' Moves and resizes overwrite the originals only until NetResize has a
                        ' ParentForm and reports the form as initialized; after that, later moves
                        ' and resizes no longer change the recorded originals.
                        If Me.m_Resize.ParentForm Is Nothing OrElse Not Me.m_Resize.InitializedForm Then
                            StoreOriginalBounds(Me.m_Resize, Me.OriginalControl)
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub OriginalControl_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OriginalControl.SizeChanged
            If sender Is Me.OriginalControl Then
                If Not Me.OriginalControl.IsDisposed AndAlso Not Me.OriginalControl.Disposing Then
                    If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                        If Me.m_Resize.ParentForm Is Nothing OrElse Not Me.m_Resize.InitializedForm Then
                            StoreOriginalBounds(Me.m_Resize, Me.OriginalControl)
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub OriginalControl_FontChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OriginalControl.FontChanged
            If sender Is Me.OriginalControl Then
                If Not Me.OriginalControl.IsDisposed AndAlso Not Me.OriginalControl.Disposing Then
                    If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                        ' Uses the same rule as the bounds handlers: font changes update
                        ' OriginalFontSize only before the form is initialized.
                        If Me.m_Resize.ParentForm Is Nothing OrElse Not Me.m_Resize.InitializedForm Then
                            StoreFont(Me.OriginalControl)
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub OriginalControl_Leave(sender As Object, e As EventArgs) Handles OriginalControl.Leave
            If sender Is Me.OriginalControl Then
                If Me.OriginalControl.CanSelect Then
                    If Not Me.OriginalControl.IsDisposed AndAlso Not Me.OriginalControl.Disposing Then
                        If Not Me.m_Resize Is Nothing AndAlso Not Me.m_Resize.IsDesignMode Then
                            If Not Me.m_Resize.ParentForm Is Nothing Then
                                ' Reports the form's new ActiveControl to NetResize, skipping a
                                ' control named "ControlDummy" in any case and any control without
                                ' a live handle.
                                Dim oControl As Control = Me.m_Resize.ParentForm.ActiveControl
                                If Not oControl Is Nothing AndAlso oControl.Name <> "ControlDummy" Then
                                    If oControl.IsHandleCreated AndAlso Not oControl.IsDisposed AndAlso Not oControl.Disposing Then
                                        Me.m_Resize.OnControlChangeFocus(oControl)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub OriginalControl_Disposed(sender As Object, e As EventArgs) Handles OriginalControl.Disposed
            If Not sender Is Nothing Then
                If sender Is Me.OriginalControl Then
                    ' Acts only when the event comes from the tracked control and it does not yet
                    ' report IsDisposed; Clear then drops the reference, which also detaches these
                    ' handlers.
                    If Not Me.OriginalControl.IsDisposed Then
                        Clear()
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
