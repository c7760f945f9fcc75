Namespace ExplorerBarHost
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExplorerBarPanel
    Inherits System.Windows.Forms.UserControl

    '''<summary>Releases the unmanaged resources used by the
    ''' System.Windows.Forms.UserControl and optionally releases the managed resources.</summary>
    ''' <param name="disposing"><b>True</b> to release both
    ''' managed and unmanaged resources; <b>false</b> to
    ''' release only unmanaged resources.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components Is Nothing = False Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    End Sub

End Class
End Namespace
