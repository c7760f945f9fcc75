' About dialog: on load it shows the file version read from the executing assembly's attributes
' and sizes itself around the OK button. Clicking the web or mail label closes the dialog and then
' launches that link through a new process.
Imports Microsoft.VisualBasic
Imports System
Imports System.Diagnostics
Imports System.Reflection

Namespace Brarevia.NetResize
Friend Class frmAbout

    Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
        Me.Close()
    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LabVersion.Text = "Version " & GetAssemblyVersion()
        ' Size is derived from the OK button's right and bottom edges, so moving that button
        ' changes the form size; height also adds the caption height.
        Me.Width = Me.ButOK.Right + 20
        Me.Height = Me.ButOK.Bottom + SystemInformation.CaptionHeight + 20
    End Sub

    Private Sub LabWeb_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LabWeb.Click
        Me.Close()
        ' The dialog closes before the link is opened; launch errors never reach this handler.
        ProcessExecute("http://www.product-site.example")
    End Sub

    Private Sub LabMail_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LabMail.Click
        Me.Close()
        ProcessExecute("mailto:support@product-site.example")
    End Sub

    Private Sub ProcessExecute(FileName As String)
        Dim pr As Process = Nothing
        Try
            pr = New Process()
            pr.StartInfo.FileName = FileName
            pr.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            ' Any exception from Start is caught and dropped, so a failed launch shows no message.
            pr.Start()
        Catch
        Finally
            If Not pr Is Nothing Then
                ' Disposing releases only this Process object, not the launched program.
                pr.Dispose()
                pr = Nothing
            End If
        End Try
    End Sub

    '--------------------------------------------------------------------------
    ' Gestione versioni
    '--------------------------------------------------------------------------
    Private Function GetAssemblyVersion() As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim attr As Attribute = Nothing
        Try
            ' This fallback stays unless an AssemblyFileVersionAttribute is found; the loop stops
            ' at the first match.
            GetAssemblyVersion = "unknow"

            For Each attr In asm.GetCustomAttributes(False)
                If TypeOf attr Is AssemblyFileVersionAttribute Then
                    GetAssemblyVersion = TryCast(attr, AssemblyFileVersionAttribute).Version
                    Exit For
                End If
            Next attr
        Catch
            GetAssemblyVersion = "unknow"
        Finally
            If Not attr Is Nothing Then
                attr = Nothing
            End If
        End Try
    End Function
End Class
End Namespace
