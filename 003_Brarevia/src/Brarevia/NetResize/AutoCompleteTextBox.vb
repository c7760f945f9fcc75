' Runs a borderless popup form that shows a suggestion list under a TextBox and keeps it in step
' with what is typed. Key-up on the text box goes through ProcessKeyUp to FormUpdate, which calls
' UpdateMatches. UpdateMatches uses AddMatches to gather upper-cased prefix matches from the file
' system, the current user's registry MRU lists or the custom source, then sorts them. FormUpdate
' fills Lst, sizes and places the form with FormPosition, and shows it owned by the text box's
' form. Enter, Space or a double-click copies the selected entry into the text box and calls
' FormHide. The m_Shown, m_Closing, m_Updating and m_Hiding flags keep events from acting while
' hidden, closing or already inside an update or hide.
Option Compare Text

Imports Microsoft.Win32

Namespace Brarevia.NetResize
Partial Friend Class AutoCompleteTextBox

    Inherits Form

#Region "Constants"

    ''' <summary>
    ''' Returns a bitmask of the drive letters present; GetDrives turns it into letters.
    ''' </summary>
    Private Declare Auto Function GetLogicalDrives Lib "kernel32.dll" Alias "GetLogicalDrives" () As Integer

    ''' <summary>
    ''' WndProc hides the popup when this message reports that another application is being
    ''' activated.
    ''' </summary>
    Const WM_ACTIVATEAPP As Integer = 28
    ''' <summary>
    ''' When this arrives with wParam zero, WndProc sends it back with 1 so the popup keeps its
    ''' active frame.
    ''' </summary>
    Const WM_NCACTIVATE As Integer = &H86 '134
    ''' <summary>
    ''' FormPosition opens the list below the text box if at least this many rows fit there, even
    ''' when there is more room above.
    ''' </summary>
    Const MinVisibleItems As Integer = 3
    ''' <summary>
    ''' GetFormHeight caps the list height at this many rows; longer lists scroll.
    ''' </summary>
    Const MaxVisibleItems As Integer = 15

#End Region

#Region "Variables"

    ''' <summary>
    ''' Set by FormClosed and Disposed; every handler checks it so nothing touches the text box
    ''' after it has been released.
    ''' </summary>
    Private m_Closing As Boolean = False
    ''' <summary>
    ''' True from Show in FormUpdate until FormHide, so most handlers do nothing while the list is
    ''' hidden.
    ''' </summary>
    Private m_Shown As Boolean = False

#End Region

#Region "Form start"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses bind to the given box; setting it to Nothing on
    ''' close detaches them all.
    ''' </summary>
    Private WithEvents m_TextBox As System.Windows.Forms.TextBox = Nothing
    ''' <summary>
    ''' Cleared and refilled by each UpdateMatches; FormUpdate copies it into Lst.
    ''' </summary>
    Private m_Matches As New List(Of String)
    ''' <summary>
    ''' Reentrancy guard: UpdateMatches may set Text and move focus, which can raise events that
    ''' lead back into FormUpdate.
    ''' </summary>
    Private m_Updating As Boolean = False
    ''' <summary>
    ''' Reentrancy guard: the Hide and Focus calls in FormHide can raise events that would call
    ''' FormHide again.
    ''' </summary>
    Private m_Hiding As Boolean = False
    ''' <summary>
    ''' Holds the text between HandleDestroyed and HandleCreated so it survives handle recreation.
    ''' </summary>
    Private m_TextOrg As String = Nothing

#End Region

#Region "Form"

    ''' <summary>
    ''' Only binds to the text box; nothing is shown until a key-up or Alt+Down leads to FormUpdate.
    ''' </summary>
    Public Sub New(ByVal oTextBox As System.Windows.Forms.TextBox)
        MyBase.New()
        InitializeComponent()
        Me.m_TextBox = oTextBox
    End Sub

    Private Sub Lst_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Lst.DoubleClick
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If (Me.Lst.SelectedIndex > -1) Then
                    Me.m_TextBox.Text = GetListBoxItemString(Me.Lst.SelectedIndex)
                    ' GetListBoxItemString drops any " = " suffix; a start past the end places the
                    ' caret after the last character.
                    Me.m_TextBox.SelectionStart = (Me.m_TextBox.Text.Length + 1)
                End If
                FormHide(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only unmodified Return or Space commit the selection; other keys reach the list normally.
    ''' </summary>
    Private Sub Lst_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Lst.KeyDown
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If (Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift) Then
                    If ((e.KeyCode = Keys.Return) OrElse (e.KeyCode = Keys.Space)) Then
                        e.Handled = True
                        e.SuppressKeyPress = True
                        If (Me.Lst.SelectedIndex > -1) Then
                            Me.m_TextBox.Text = GetListBoxItemString(Me.Lst.SelectedIndex)
                            Me.m_TextBox.SelectionStart = (Me.m_TextBox.Text.Length + 1)
                        End If
                        FormHide(True)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing with the text box keeps the popup from outliving its owner; skipped when a close is
    ''' already under way.
    ''' </summary>
    Private Sub m_TextBox_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.Disposed
        If Not Me.m_Closing Then
            Me.Close()
        End If
    End Sub

    Private Sub m_TextBox_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.EnabledChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If Not Me.m_TextBox.Enabled Then
                    FormHide(False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' While shown, navigation keys move the list selection but focus stays in the text box; while
    ''' hidden, only Alt+Down opens the full list.
    ''' </summary>
    Private Sub m_TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyDown
        If Me.m_Closing Then
            Exit Sub
        End If

        If Me.m_Shown Then
            If (Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift) Then
                Select Case e.KeyCode
                    Case Keys.Enter, Keys.Return
                        ' Keys.Enter and Keys.Return share one value, so this branch runs for that
                        ' key.
                        If ((e.KeyCode = Keys.Return)) Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                            If (Me.Lst.SelectedIndex > -1) Then
                                Me.m_TextBox.Text = GetListBoxItemString(Me.Lst.SelectedIndex)
                                Me.m_TextBox.SelectionStart = (Me.m_TextBox.Text.Length + 1)
                            End If
                            FormHide(True)
                        End If
                    Case Keys.Up
                        e.Handled = True
                        e.SuppressKeyPress = False ' so we can change the cursor position in the TextBox
                        ' Stops at the first row; with no selection (-1) nothing changes.
                        If (Me.Lst.SelectedIndex > 0) Then
                            Me.Lst.SelectedIndex -= 1
                        End If
                    Case Keys.Down
                        e.Handled = True
                        e.SuppressKeyPress = False ' so we can change the cursor position in the TextBox
                        If (Me.Lst.SelectedIndex < (Me.Lst.Items.Count - 1)) Then
                            Me.Lst.SelectedIndex += 1
                        End If
                    Case Keys.PageUp
                        e.Handled = True
                        e.SuppressKeyPress = False ' so we can change the cursor position in the TextBox
                        If (Me.Lst.SelectedIndex > 0) Then
                            ' Rows visible = Height \ ItemHeight. Example: height 150, item height
                            ' 15 gives 10 rows, so from index 25 the jump is to 25 - 10 - 1 = 14;
                            ' from index 5 it would be -6 and is clamped to 0.
                            Dim j As Integer = (Me.Lst.SelectedIndex - (Me.Lst.Height \ Me.Lst.ItemHeight) - 1)
                            If (j < 0) Then
                                j = 0
                            End If
                            Me.Lst.SelectedIndex = j
                        End If
                    Case Keys.PageDown
                        e.Handled = True
                        e.SuppressKeyPress = False ' so we can change the cursor position in the TextBox
                        If (Me.Lst.SelectedIndex < (Me.Lst.Items.Count - 1)) Then
                            ' Example: 10 visible rows from index 3 gives 3 + 10 - 1 = 12; with 8
                            ' items it is clamped to the last index, 7.
                            Dim j As Integer = (Me.Lst.SelectedIndex + (Me.Lst.Height \ Me.Lst.ItemHeight) - 1)
                            If (j > (Me.Lst.Items.Count - 1)) Then
                                j = (Me.Lst.Items.Count - 1)
                            End If
                            Me.Lst.SelectedIndex = j
                        End If
                End Select
            End If
        Else
            If (e.Alt AndAlso Not e.Control AndAlso Not e.Shift) Then
                Select Case e.KeyCode
                    Case Keys.Down
                        ' Opens only if the text box actually takes focus; the list then shows
                        ' every entry and no text is appended.
                        If Me.m_TextBox.Focus Then
                            ' alt + down
                            e.Handled = True
                            e.SuppressKeyPress = False ' so we can change the cursor position in the TextBox
                            FormUpdate(True, True)
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moving or resizing the text box closes the list rather than repositioning it; the next
    ''' key-up builds it again.
    ''' </summary>
    Private Sub m_TextBox_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.LocationChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                FormHide(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focus moving into the list keeps the popup open so a click or double-click there can still
    ''' pick an entry.
    ''' </summary>
    Private Sub m_TextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.LostFocus
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If Not Me.Lst.Focused Then
                    FormHide(False)
                End If
            End If
        End If
    End Sub

    Private Sub m_TextBox_ReadOnlyChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.ReadOnlyChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If Me.m_TextBox.ReadOnly Then
                    FormHide(False)
                End If
            End If
        End If
    End Sub

    Private Sub m_TextBox_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.SizeChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                FormHide(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty text only hides the window here; m_Shown stays set until FormHide runs, for example
    ''' from key-up on the empty box.
    ''' </summary>
    Private Sub m_TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.TextChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If ((Me.m_TextBox Is Nothing) OrElse (Me.m_TextBox.Text.Length = 0)) Then
                    Me.Hide()
                End If
            End If
        End If
    End Sub

    Private Sub m_TextBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.VisibleChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                If Not Me.m_TextBox.Visible Then
                    FormHide(False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base handler runs first; afterwards, only while shown, the popup keeps its active look
    ''' and closes when the whole application loses activation.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        If Me.m_Shown Then
            If (m.Msg = WM_NCACTIVATE) Then
                If (m.WParam.Equals(IntPtr.Zero) = True) Then
                    NativeMethods.SendMessage(Me.Handle, WM_NCACTIVATE, New IntPtr(1), IntPtr.Zero)
                End If
            ElseIf (m.Msg = WM_ACTIVATEAPP) Then
                If (m.WParam.Equals(IntPtr.Zero) = True) AndAlso (Not Me.m_Closing) Then
                    Me.Hide()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets Show display the popup without taking focus away from the text box being typed in.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' ClientToScreen returns nonzero on success; on failure the client coordinates are returned
    ''' unchanged.
    ''' </summary>
    Private Function ConvertPointToScreen(ByVal hWnd As IntPtr, ByVal X As Integer, ByVal Y As Integer) As Point
        Dim pt As New Point(X, Y)
        If (NativeMethods.ClientToScreen(hWnd, pt) <> 0) Then
            Return New Point(pt.X, pt.Y)
        End If
        Return New Point(X, Y)
    End Function

#End Region

#Region "Form update"

    Friend Enum PopupPositionEnum
        Top
        Bottom
    End Enum

    ''' <summary>
    ''' bDisplayAll lists every entry even with empty text; bNoAppend stops UpdateMatches from
    ''' completing the text inline. No popup appears in Append mode, which only completes inline.
    ''' </summary>
    Private Sub FormUpdate(ByVal bDisplayAll As Boolean, ByVal bNoAppend As Boolean)
        If Me.m_Updating Then Exit Sub
        Me.m_Updating = True
        If (bDisplayAll OrElse Me.m_TextBox.Text.Length > 0) Then
            UpdateMatches(bDisplayAll, bNoAppend)
            If ((Me.m_Matches.Count > 0) AndAlso (Me.m_TextBox.AutoCompleteMode <> AutoCompleteMode.Append)) Then
                Me.Lst.BeginUpdate()
                Me.Lst.Font = Me.m_TextBox.Font ' update font according ZoomFactor
                Me.Lst.Items.Clear()
                Me.Lst.Items.AddRange(Me.m_Matches.ToArray)
                ' The list is filled before positioning because FormPosition sizes the form from
                ' the item count and the widest item.
                FormPosition()
                Me.Lst.SelectedIndex = 0
                Me.Lst.EndUpdate()
                If Not Me.m_Shown Then
                    If (Not Me.m_TextBox Is Nothing) Then
                        Dim oForm As Form = Me.m_TextBox.FindForm
                        If (Not oForm Is Nothing) Then
                            ' Moving or resizing the owner form, or its MDI parent, hides the
                            ' popup; FormHide removes these same handlers.
                            AddHandler oForm.LocationChanged, AddressOf OnFormLocationChanged
                            AddHandler oForm.SizeChanged, AddressOf OnFormSizeChanged
                            If oForm.IsMdiChild Then
                                AddHandler oForm.MdiParent.LocationChanged, AddressOf OnFormLocationChanged
                                AddHandler oForm.MdiParent.SizeChanged, AddressOf OnFormSizeChanged
                            End If
                        End If
                        Me.Show(Me.m_TextBox.FindForm)
                        Me.m_Shown = True
                        If Me.m_TextBox.IsHandleCreated Then
                            ' Marks the text box window with a "DroppedDown" property while the
                            ' list is open; FormHide and FormClosed remove it.
                            NativeMethods.SetProp(Me.m_TextBox.Handle, "DroppedDown", New IntPtr(1))
                        End If
                    End If
                End If
                If Me.m_Shown Then
                    ' Show may leave focus elsewhere, and typing must go on in the text box.
                    Me.m_TextBox.Focus()
                End If
            Else
                If Me.m_Shown Then
                    FormHide(True)
                End If
            End If
        Else
            If Me.m_Shown Then
                FormHide(True)
            End If
        End If
        Me.m_Updating = False
    End Sub

    ''' <summary>
    ''' Does nothing unless IsAutocompleteTextBox accepts the box. The filter is the upper-cased
    ''' text, or empty when listing all; an empty filter passes every entry because every string
    ''' starts with "".
    ''' </summary>
    Private Sub UpdateMatches(ByVal bDisplayAll As Boolean, ByVal bNoAppend As Boolean)
        If IsAutocompleteTextBox(Me.m_TextBox) Then

            Me.m_Matches.Clear()

            Dim eACS As AutoCompleteSource = Me.m_TextBox.AutoCompleteSource
            Dim sFilter As String = If(bDisplayAll, String.Empty, Me.m_TextBox.Text.ToUpperInvariant)

            ' The combined sources are expanded into their parts; entries found in more than one
            ' part are kept once per part.
            If (eACS = AutoCompleteSource.AllSystemSources) Then
                Me.AddMatches(AutoCompleteSource.FileSystem, sFilter)
                Me.AddMatches(AutoCompleteSource.HistoryList, sFilter)
                Me.AddMatches(AutoCompleteSource.RecentlyUsedList, sFilter)
            ElseIf (eACS = AutoCompleteSource.AllUrl) Then
                Me.AddMatches(AutoCompleteSource.HistoryList, sFilter)
                Me.AddMatches(AutoCompleteSource.RecentlyUsedList, sFilter)
            Else
                Me.AddMatches(eACS, sFilter)
            End If

            Me.m_Matches.Sort()

            ' Example: typed "C:\Wi" (5 chars) with first match "C:\Windows" sets the text to
            ' "C:\Windows" and selects "ndows" (start 5, length 5), so the next keystroke
            ' overwrites the suggested tail.
            If Not bDisplayAll AndAlso Me.m_Matches.Count > 0 AndAlso (Me.m_TextBox.AutoCompleteMode = AutoCompleteMode.Append OrElse Me.m_TextBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend) AndAlso
               Not bNoAppend Then
                Dim iTypedLength As Integer = Me.m_TextBox.Text.Length
                Me.m_TextBox.Text = GetItemString(Me.m_Matches(0))
                Me.m_TextBox.SelectionStart = iTypedLength
                Me.m_TextBox.SelectionLength = (Me.m_TextBox.Text.Length - iTypedLength)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Any exception, such as a missing folder, ends the search for this source; matches added
    ''' before it stay in m_Matches.
    ''' </summary>
    Private Sub AddMatches(eAutoCompleteSource As AutoCompleteSource, sFilter As String)

        Try

            Select Case eAutoCompleteSource

                Case AutoCompleteSource.FileSystem

                    If String.IsNullOrEmpty(sFilter) Then

                        ' With no filter, the root of the system folder's drive is listed:
                        ' Left(path, 3) of "C:\Windows\system32" is "C:\".
                        Dim sPath As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
                        Me.m_Matches.AddRange(IO.Directory.GetFileSystemEntries(Strings.Left(sPath, 3)))

                    ElseIf IsDriveOrUncPath(Me.m_TextBox.Text) Then

                        ' Example: "C:\Win" gives base "C:\" and search "Win", so the pattern is
                        ' "Win*.*"; FilterString then checks each full path against the typed
                        ' prefix.
                        Dim sBasePath As String = IO.Path.GetDirectoryName(Me.m_TextBox.Text)
                        Dim sSearch As String = IO.Path.GetFileName(Me.m_TextBox.Text)

                        For Each sPath As String In IO.Directory.GetFileSystemEntries(sBasePath, sSearch & "*.*")

                            If FilterString(sPath, sFilter) Then Me.m_Matches.Add(sPath)

                        Next

                    End If

                Case AutoCompleteSource.FileSystemDirectories

                    If String.IsNullOrEmpty(sFilter) Then

                        Dim sPath As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
                        Me.m_Matches.AddRange(IO.Directory.GetDirectories(Strings.Left(sPath, 3)))

                    ElseIf IsDriveOrUncPath(Me.m_TextBox.Text) Then

                        Dim sBasePath As String = IO.Path.GetDirectoryName(Me.m_TextBox.Text)
                        Dim sSearch As String = IO.Path.GetFileName(Me.m_TextBox.Text)

                        For Each sPath As String In IO.Directory.GetDirectories(sBasePath, sSearch & "*.*")

                            If FilterString(sPath, sFilter) Then Me.m_Matches.Add(sPath)

                        Next

                    End If

                Case AutoCompleteSource.HistoryList

                    ' Reads each value under the current user's RunMRU key; GetRegistryList
                    ' returns one string per value.
                    For Each sPath As String In GetRegistryList("Software\Microsoft\Windows\CurrentVersion\Explorer\RunMRU")

                        If FilterString(sPath, sFilter) Then Me.m_Matches.Add(sPath)

                    Next

                Case AutoCompleteSource.RecentlyUsedList

                    ' Same as the history list, but reads the TypedPaths key.
                    For Each sPath As String In GetRegistryList("Software\Microsoft\Windows\CurrentVersion\Explorer\TypedPaths")

                        If FilterString(sPath, sFilter) Then Me.m_Matches.Add(sPath)

                    Next

                Case AutoCompleteSource.CustomSource

                    For Each sPath As String In Me.m_TextBox.AutoCompleteCustomSource

                        If FilterString(sPath, sFilter) Then Me.m_Matches.Add(sPath)

                    Next

                Case AutoCompleteSource.FileSystem Or AutoCompleteSource.HistoryList ' not used

            End Select

        Catch ex As Exception : End Try

    End Sub

    ''' <summary>
    ''' Case-insensitive prefix test: only sValue is upper-cased here, so sFilter must already be
    ''' upper case, as UpdateMatches makes it. "c:\windows" passes "C:\WI".
    ''' </summary>
    Private Function FilterString(ByVal sValue As String, ByVal sFilter As String) As Boolean
        Return (sValue.ToUpperInvariant).StartsWith(sFilter)
    End Function

    ''' <summary>
    ''' Accepts "X:\" paths whose letter GetDrives reports as present; any other text is parsed as a
    ''' Uri and accepted only if it is a UNC path such as "\\host\share". Strings the Uri
    ''' constructor rejects fall through to False.
    ''' </summary>
    Private Function IsDriveOrUncPath(ByVal sPath As String) As Boolean
        If (sPath.Length >= 3) AndAlso (Mid(sPath, 2, 1) = ":") AndAlso (Mid(sPath, 3, 1) = "\") Then
            Dim sDrive As String = Mid(Me.m_TextBox.Text, 1, 1).ToUpperInvariant
            If "ABCDEFGHIJKLMNOPQRSTUVWZXY".Contains(sDrive) Then
                Dim sDrives As String() = GetDrives()
                Return (ArrayFindString(sDrives, sDrive) <> -1)
            End If
        Else
            Try

                Return New Uri(sPath).IsUnc

            Catch ex As Exception
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads one string per value name; a missing key gives zero names and an empty array. Each
    ''' value reopens the key through GetValue.
    ''' </summary>
    Private Function GetRegistryList(ByVal sPath As String) As String()
        Dim sValueNames As String() = GetValueNames(sPath)
        Dim sValues(0 To sValueNames.Length - 1) As String
        For i As Integer = 0 To (sValueNames.Length - 1)
            sValues(i) = GetValue(sPath, sValueNames(i))
        Next
        Return sValues
    End Function

    ''' <summary>
    ''' Returns an empty string when the key is missing or reading fails; the Finally block closes
    ''' the keys even after the early Return.
    ''' </summary>
    Private Function GetValue(ByVal sPath As String, ByVal sValueName As String) As String
        Dim sValue As String = String.Empty
        Dim currentUser As RegistryKey = Nothing
        Dim subKey As RegistryKey = Nothing
        Try
            currentUser = Registry.CurrentUser
            If (currentUser IsNot Nothing) Then
                subKey = currentUser.OpenSubKey(sPath, False)
                ' https://support.microsoft.com/en-us/kb/324988
                If (subKey IsNot Nothing) Then
                    sValue = CStr(subKey.GetValue(sValueName, String.Empty))
                    Return sValue
                End If
            End If
        Catch ex As Exception
        Finally
            If (subKey IsNot Nothing) Then
                subKey.Close()
                subKey = Nothing
            End If
            If (currentUser IsNot Nothing) Then
                currentUser.Close()
                currentUser = Nothing
            End If
        End Try
        Return sValue
    End Function

    ''' <summary>
    ''' Returns an empty array when the key is missing or opening it throws.
    ''' </summary>
    Private Function GetValueNames(ByVal sPath As String) As String()
        Dim currentUser As RegistryKey = Nothing
        Dim subKey As RegistryKey = Nothing
        Dim sValueNames As String() = New String() {}
        Try
            currentUser = Registry.CurrentUser
            subKey = currentUser.OpenSubKey(sPath, False)
            If (subKey IsNot Nothing) Then
                sValueNames = subKey.GetValueNames
            End If
            Return sValueNames
        Catch ex As Exception
        Finally
            If (subKey IsNot Nothing) Then
                subKey.Close()
                subKey = Nothing
            End If
            If (currentUser IsNot Nothing) Then
                currentUser.Close()
                currentUser = Nothing
            End If
        End Try
        Return New String() {}
    End Function

    Private Function GetDrives() As String()
        ' Starts at -1 so the first drive found lands at index 0; with no drives the empty array
        ' is returned.
        Dim I As Integer = -1
        Dim drivesAvailable As Integer
        Dim myDrives() As String = New String() {}
        drivesAvailable = GetLogicalDrives()
        ' Bit n of the mask stands for drive letter Chr(65 + n). Example: a mask of 12 sets bits 2
        ' and 3 and gives {"C", "D"}. Bits 0 to 25 (A to Z) are checked.
        For nDriveNum As Integer = 0 To 25
            If (2 ^ nDriveNum And drivesAvailable) = 2 ^ nDriveNum Then
                I = (I + 1)
                ReDim Preserve myDrives(0 To I)
                myDrives(I) = Chr(nDriveNum + 65)
            End If
        Next
        Return myDrives
    End Function

    ''' <summary>
    ''' Case-insensitive search; an empty or Nothing value, or no match, gives -1, and Nothing
    ''' elements are skipped.
    ''' </summary>
    Private Function ArrayFindString(ByVal sArray As String(), ByVal sValue As String) As Integer
        If Not String.IsNullOrEmpty(sValue) Then
            Dim sValueU As String = sValue.ToUpperInvariant()
            For i As Integer = 0 To (sArray.Length - 1)
                If (sArray(i) IsNot Nothing) AndAlso (sArray(i).ToUpperInvariant = sValueU) Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Adds each non-empty item of sArray2 not already present, compared case-insensitively.
    ''' Example: {"A"} and {"a","B",""} give {"A","B"}. ReDim Preserve allocates a new array, so
    ''' callers must use the return value.
    ''' </summary>
    Private Function ArrayAppend(ByVal sArray1 As String(), ByVal sArray2 As String()) As String()
        For Each sValue2 As String In sArray2
            If Not String.IsNullOrEmpty(sValue2) Then
                If (ArrayFindString(sArray1, sValue2) = -1) Then
                    ReDim Preserve sArray1(0 To sArray1.Length)
                    sArray1(sArray1.Length - 1) = sValue2
                End If
            End If
        Next
        Return sArray1
    End Function

    ''' <summary>
    ''' True only for a multiline box without scroll bars whose AutoCompleteMode is not None;
    ''' UpdateMatches gathers nothing for other boxes.
    ''' </summary>
    Public Shared Function IsAutocompleteTextBox(ByVal oTextBox As System.Windows.Forms.TextBox) As Boolean
        Return (oTextBox.Multiline AndAlso (ScrollBars.None = oTextBox.ScrollBars) AndAlso (AutoCompleteMode.None <> oTextBox.AutoCompleteMode))
    End Function

#End Region

#Region "Form positioning"

    Private Sub FormPosition()
        ' Bounds are relative to the parent's client area, so the parent converts them to screen
        ' coordinates; the screen is chosen from the box's top-left corner.
        Dim rcTextBox As Rectangle = Me.m_TextBox.Parent.RectangleToScreen(Me.m_TextBox.Bounds)
        Dim oScreen As Screen = Screen.FromPoint(rcTextBox.Location)
        If (oScreen Is Nothing) Then oScreen = Screen.PrimaryScreen
        Dim rcScreen As Rectangle = oScreen.Bounds
        Dim iHeight As Integer = GetFormHeight(rcScreen, True, rcTextBox)
        Me.Left = rcTextBox.Left
        ' Left is set first because GetListBoxWidth clips the width against Me.Left.
        Me.Width = GetListBoxWidth(rcScreen)
        ' Below is used when there is more room below than above, or when the clamped height below
        ' still holds MinVisibleItems rows (48 pixels at item height 16). Otherwise the list opens
        ' above, clamped to the room there.
        If (((rcScreen.Bottom - rcTextBox.Bottom) > (rcTextBox.Top - rcScreen.Top)) OrElse (iHeight >= GetListBoxItemsHeight(MinVisibleItems))) Then
            Me.Top = (rcTextBox.Top + rcTextBox.Height)
            Me.Height = iHeight
        Else
            iHeight = GetFormHeight(rcScreen, False, rcTextBox)
            Me.Top = (rcTextBox.Top - iHeight)
            Me.Height = iHeight
        End If
    End Sub

    Private Function GetFormHeight(ByVal rcScreen As Rectangle, ByVal bBottom As Boolean, ByVal rcTextBox As Rectangle) As Integer
        ' Example: 20 items, item height 16, border 1 gives 15 * 16 + 2 = 242; with the box bottom
        ' at 1000 and the screen bottom at 1080, it is cut to 80.
        Dim iHeight As Integer = (GetListBoxItemsHeight(Math.Min(MaxVisibleItems, Me.Lst.Items.Count)) + (GetListBoxBorderSize.Height * 2))
        If bBottom Then
            Dim iScreenBottom As Integer = rcScreen.Bottom
            If ((rcTextBox.Bottom + iHeight) > iScreenBottom) Then iHeight = (iScreenBottom - rcTextBox.Bottom)
        Else
            Dim iScreenTop As Integer = rcScreen.Top
            If ((rcTextBox.Top - iHeight) < iScreenTop) Then iHeight = (rcTextBox.Top - iScreenTop)
        End If
        Return iHeight
    End Function

    Private Function GetListBoxWidth(ByVal rcScreen As Rectangle) As Integer
        Dim iLstWidth As Integer = 0
        Dim iBorderX2 As Integer = (GetListBoxBorderSize.Width * 2)
        Using g As Graphics = Me.Lst.CreateGraphics
            For i As Integer = 0 To (Me.Lst.Items.Count - 1)
                ' The "_" adds about one character of padding to each measured item; two border
                ' widths are added.
                iLstWidth = Math.Max(iLstWidth, CInt(g.MeasureString((Me.Lst.Items(i).ToString + "_"), Me.Lst.Font).Width) + iBorderX2)
            Next
        End Using
        Dim iTxtWidth As Integer = Me.m_TextBox.Width
        If (iLstWidth < iTxtWidth) Then iLstWidth = iTxtWidth
        Dim iScreenRight As Integer = (rcScreen.Right - 3)
        ' Keeps a 3-pixel margin from the screen's right edge.
        If ((Me.Left + iLstWidth) > iScreenRight) Then iLstWidth = (iScreenRight - Me.Left)
        Return iLstWidth
    End Function

    Public Function GetListBoxBorderSize() As Size
        Return SystemInformation.BorderSize
    End Function

    Private Function GetListBoxItemsHeight(ByVal iCount As Integer) As Integer
        Return (Me.Lst.ItemHeight * iCount)
    End Function

    ''' <summary>
    ''' m_Shown is cleared before Hide so events raised while hiding see the list as closed. Focus
    ''' returns only to a box that has a handle and is visible, enabled and not read-only.
    ''' </summary>
    Private Sub FormHide(ByVal bSetFocus As Boolean)
        If Me.m_Hiding Then Exit Sub
        Me.m_Hiding = True
        If Me.m_Shown Then
            Me.m_Shown = False
            Me.Hide()
            If (Not Me.m_TextBox Is Nothing) Then
                If Me.m_TextBox.IsHandleCreated Then NativeMethods.RemoveProp(Me.m_TextBox.Handle, "DroppedDown")
                Dim oForm As Form = Me.m_TextBox.FindForm
                If (Not oForm Is Nothing) Then
                    RemoveHandler oForm.LocationChanged, AddressOf OnFormLocationChanged
                    RemoveHandler oForm.SizeChanged, AddressOf OnFormSizeChanged
                    If oForm.IsMdiChild Then
                        RemoveHandler oForm.MdiParent.LocationChanged, AddressOf OnFormLocationChanged
                        RemoveHandler oForm.MdiParent.SizeChanged, AddressOf OnFormSizeChanged
                    End If
                End If
            End If
            If bSetFocus Then
                If (Not Me.m_TextBox Is Nothing) AndAlso
                   Me.m_TextBox.IsHandleCreated AndAlso
                   Me.m_TextBox.Visible AndAlso
                   Me.m_TextBox.Enabled AndAlso
                   Not Me.m_TextBox.ReadOnly Then
                    Me.m_TextBox.Focus()
                End If
            End If
        End If
        Me.m_Hiding = False
    End Sub

    Private Function GetListBoxItemString(ByVal i As Integer) As String
        Return GetItemString(Me.Lst.Items(i).ToString)
    End Function

    Private Function GetItemString(ByVal s As String) As String
        If s.Contains(" = ") Then
            ' Keeps the text before the first " = ", trimmed at the end: "Alpha = 1" gives
            ' "Alpha"; strings without it are returned unchanged.
            Return Strings.Left(s, (InStr(s, " = ", CompareMethod.Text) - 1)).TrimEnd()
        End If
        Return s
    End Function

    Private Sub AutoCompleteTextBox_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' m_Closing is set first so events raised while the box is released do nothing; clearing
        ' m_TextBox detaches every WithEvents handler.
        Me.m_Closing = True
        If (Not Me.m_TextBox Is Nothing) Then
            If Me.m_TextBox.IsHandleCreated Then NativeMethods.RemoveProp(Me.m_TextBox.Handle, "DroppedDown")
            Me.m_TextBox = Nothing
        End If
    End Sub

#End Region

#Region "Textbox messages"

    Private Sub m_TextBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyUp
        If Not Me.m_Closing Then
            ' Caret and modifier keys alone never refilter the list.
            If (e.KeyCode <> Keys.Left) AndAlso
               (e.KeyCode <> Keys.Right) AndAlso
               (e.KeyCode <> Keys.Control) AndAlso
               (e.KeyCode <> Keys.ControlKey) AndAlso
               (e.KeyCode <> Keys.Shift) AndAlso
               (e.KeyCode <> Keys.ShiftKey) AndAlso
               (e.KeyCode <> Keys.Alt) AndAlso
               (e.KeyCode <> Keys.Menu) Then
                If Me.m_Shown Then
                    If (Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift) Then
                        If (e.KeyCode = Keys.Escape) Then
                            FormHide(True)
                        ElseIf (e.KeyCode <> Keys.Down) Then
                            If (Me.m_TextBox.Text.Length = 0) Then
                                FormHide(True)
                            Else
                                ProcessKeyUp(e.KeyCode)
                            End If
                        End If
                    End If
                Else
                    If (Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift) Then
                        ProcessKeyUp(e.KeyCode)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ProcessKeyUp(ByVal eKeyCode As Keys)
        ' Navigation and commit keys never refilter. Back, Cancel and Delete set bNoAppend so a
        ' deletion is not refilled at once by appending the completion again.
        If (eKeyCode <> Keys.Tab) AndAlso
               (eKeyCode <> Keys.Return) AndAlso
               (eKeyCode <> Keys.Escape) AndAlso
               (eKeyCode <> Keys.Up) AndAlso
               (eKeyCode <> Keys.Down) AndAlso
               (eKeyCode <> Keys.PageUp) AndAlso
               (eKeyCode <> Keys.PageDown) Then
            If Me.m_TextBox.Focus Then
                If (Me.m_TextBox.Text.Length > 0) Then
                    Dim bNoAppend As Boolean = ((eKeyCode = Keys.Back) OrElse (eKeyCode = Keys.Cancel) OrElse (eKeyCode = Keys.Delete))
                    FormUpdate(False, bNoAppend)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The list copies the text box font only in FormUpdate, so a font change hides the popup until
    ''' it is rebuilt.
    ''' </summary>
    Private Sub m_TextBox_FontChanged(sender As Object, e As EventArgs) Handles m_TextBox.FontChanged
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                FormHide(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached only while shown; FormHide removes it.
    ''' </summary>
    Private Sub OnFormLocationChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                FormHide(True)
            End If
        End If
    End Sub

    Private Sub OnFormSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.m_Shown Then
            If Not Me.m_Closing Then
                FormHide(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like FormClosed, but the "DroppedDown" property is left in place.
    ''' </summary>
    Private Sub AutoCompleteTextBox_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Me.m_Closing = True
        Me.m_TextBox = Nothing
    End Sub

    Private Sub m_TextBox_HandleDestroyed(sender As Object, e As EventArgs) Handles m_TextBox.HandleDestroyed
        If (Not Me.m_TextBox Is Nothing) Then
            ' Saves the text so HandleCreated can restore it once the handle exists again.
            Me.m_TextOrg = Me.m_TextBox.Text
        End If
    End Sub

    Private Sub m_TextBox_HandleCreated(sender As Object, e As EventArgs) Handles m_TextBox.HandleCreated
        If (Not Me.m_TextBox Is Nothing) Then
            If (Not Me.m_TextOrg Is Nothing) Then
                ' Restores the saved text once, then clears it so later handle creations do not
                ' overwrite new text.
                Me.m_TextBox.Text = Me.m_TextOrg
                Me.m_TextOrg = Nothing
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
