' Shows an about dialog that, on load, puts a resource text followed by the assembly's file
' version into the version label and sizes the window around the OK button. Clicking OK only
' closes the dialog. The web and mail labels close it first and then pass a fixed target string to
' OpenApp. GetApplicationVersion supplies the version text and falls back to a fixed string.
Namespace App.Toggles
Friend Class AboutForm

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Close()
    End Sub

    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        VersionLabel.Text = My.Resources.LicenceExplorerBar40 & GetApplicationVersion()
        ' The size comes from the OK button's right and bottom edges, which are measured relative
        ' to its container, plus a 20-pixel margin; the height also adds the caption bar height.
        Me.Width = OkButton.Right + 20
        Me.Height = OkButton.Bottom + SystemInformation.CaptionHeight + 20
    End Sub

    Private Sub WebLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebLabel.Click
        Me.Close()
        OpenApp("http://www.barvendor.example")
    End Sub

    Private Sub MailLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MailLabel.Click
        Me.Close()
        OpenApp("mailto:support@barvendor.example")
    End Sub

    Private Sub OpenApp(ByVal app As String)

        Dim proc As System.Diagnostics.Process = Nothing

        Try
            ' The target string becomes the file name to start; any exception from Start is caught
            ' and discarded, and Finally closes and disposes the Process object whether or not
            ' Start succeeded.
            proc = New System.Diagnostics.Process
            proc.StartInfo.FileName = app
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            Dim b As Boolean = proc.Start()
        Catch
        Finally
            If Not (proc Is Nothing) Then
                proc.Close()
                proc.Dispose()
                proc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Application Version
    ''' </summary>
    ''' <returns>Current Application Version</returns>
    Private Function GetApplicationVersion() As String
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim attrib As Attribute = Nothing

        Try
            ' The fixed text is returned when no AssemblyFileVersionAttribute is found or reading
            ' the attributes throws; otherwise the first such attribute's Version replaces it.
            GetApplicationVersion = "Version 2.0.9875.9861"
            Dim objs() As Object = asm.GetCustomAttributes(False)
            For i As Integer = 0 To objs.Length - 1
                attrib = CType(objs(i), Attribute)
                If TypeOf attrib Is Reflection.AssemblyFileVersionAttribute Then
                    GetApplicationVersion = CType(attrib, Reflection.AssemblyFileVersionAttribute).Version
                    Exit For
                End If
            Next
        Catch
            GetApplicationVersion = "Version 2.0.9875.9861"
        Finally
            If Not attrib Is Nothing Then
                attrib = Nothing
            End If
        End Try

    End Function

End Class
End Namespace
