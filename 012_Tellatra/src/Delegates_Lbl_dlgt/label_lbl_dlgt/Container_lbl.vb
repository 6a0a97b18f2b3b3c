' Sets a Label's text from any thread. When called off the form's UI thread, it re-invokes itself
' through the form so that the assignment runs on the UI thread. A missing or disposed form or
' label is ignored.
Namespace Delegates_Lbl_dlgt.label_lbl_dlgt
    Public Module Container_lbl
        ' Delegate para controles separados do formulário principal
        Private Delegate Sub DELappendText(ByRef Frm As Form, ByRef lbl As Label, ByRef text As String)
        Public Sub appendText(ByRef Frm As Form, ByRef lbl As Label, ByRef text As String)
            Try
                If Frm Is Nothing Then Exit Sub
                If Frm.IsDisposed Then Exit Sub
                If lbl Is Nothing Then Exit Sub
                If lbl.IsDisposed Then Exit Sub

                If Frm.InvokeRequired Then
                    Dim x As New DELappendText(AddressOf appendText)
                    ' Invoke blocks until the UI thread runs the nested call, which then takes the
                    ' Else branch.
                    Frm.Invoke(x, New Object() {Frm, lbl, text})
                Else
                    lbl.Text = text
                End If
            Catch ex As Exception
                ' Any exception, including one from Invoke after the form closes, is discarded and
                ' never reaches the caller.
                Err.Clear()
            End Try
        End Sub
    End Module
End Namespace
