' Sets a ProgressBar's value from any thread. It marshals the call onto the form's UI thread
' through Invoke, and skips the update when the form is missing or disposed.
Namespace Delegates_progress_bkp.progress_bkp_dlgt
    Public Module Container_lbl
        ' Delegate para controles separados do formulário principal
        Private Delegate Sub DELappendText(ByRef Frm As Form, ByRef progressbar As ProgressBar, ByRef count As Integer)
        Public Sub appendText(ByRef Frm As Form, ByRef progressbar As ProgressBar, ByRef count As Integer)
            Try
                If Frm Is Nothing Then Exit Sub
                If Frm.IsDisposed Then Exit Sub

                If Frm.InvokeRequired Then
                    Dim x As New DELappendText(AddressOf appendText)
                    Frm.Invoke(x, New Object() {Frm, progressbar, count})
                Else
                    ' A count outside Minimum..Maximum makes this setter throw, and the Catch
                    ' below then swallows it. For example, 150 on a 0–100 bar leaves the bar
                    ' unchanged.
                    progressbar.Value = count
                End If
            Catch ex As Exception
                Err.Clear()
            End Try
        End Sub
    End Module
End Namespace
