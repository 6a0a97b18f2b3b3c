' Opens a new Frm_web1 window from a string array, always on the thread that owns the given form.
' The first four entries go to cargar_web and the fifth becomes the window's Name. The caller form
' shows a wait cursor until the new window is shown.
Imports System.Windows.Forms

Namespace Delegates_pop_up_cam.pop_up_cam_frm1
Public Module Container_pop_up

    Private Delegate Sub delappendtext(ByVal frm1 As Form, ByVal variables As String())
    Public Sub appendtext(ByVal frm1 As Form, ByVal variables As String())

        Try
            If frm1 Is Nothing = True Then
                Exit Sub
            ElseIf frm1.IsDisposed = True Then
                Exit Sub
            End If

            ' From another thread the method calls itself again through Invoke. Invoke blocks
            ' until the form's thread has run it with the same arguments.
            If frm1.InvokeRequired Then
                Dim d As New delappendtext(AddressOf appendtext)
                frm1.Invoke(d, New Object() {frm1, variables})
            Else
                frm1.Cursor = Cursors.WaitCursor
                Dim frm_cam_web1 As New Frm_web1
                ' All five entries must exist. A shorter array throws here, and the catch below
                ' only resets the cursor.
                Dim src As String = variables(0)
                Dim usr As String = variables(1)
                Dim psw As String = variables(2)
                Dim cuenta As String = variables(3)
                Dim _name As String = variables(4)
                frm_cam_web1.cargar_web(src, usr, psw, cuenta)
                frm_cam_web1.Name = _name
                frm_cam_web1.Show()
                frm1.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            If frm1 IsNot Nothing AndAlso Not frm1.IsDisposed AndAlso Not frm1.InvokeRequired Then frm1.Cursor = Cursors.Default
        End Try

    End Sub
End Module
End Namespace
