''' <summary>
''' Shows a web address in a browser control created at run time, with a title naming the account,
''' client and area in the current language. Closing the form blanks the page, removes and disposes
''' of the control, and shows Frm_lst_IP again when it is hidden and this form is not a pop-up.
''' Errors during loading or closing are discarded without a message.
''' </summary>
Public Class Frm_web1 

    Private webbrowser_1 As WebBrowser
    Public Sub cargar_web(direccion_ip As String, cuenta_mst As String, nom_cuenta As String, area As String)

        Try

            If idioma = "English" Then
                Me.Text = "ACCOUNT = " & cuenta_mst & " - CLIENT = " & nom_cuenta & " - " & area
            Else
                Me.Text = "CUENTA = " & cuenta_mst & " - CLIENTE = " & nom_cuenta & " - " & area
            End If

            ' Each call creates a new browser docked to fill the form, and the address is trimmed
            ' before navigating.
            webbrowser_1 = New WebBrowser
            Me.Controls.Add(webbrowser_1)
            webbrowser_1.Dock = DockStyle.Fill 

            webbrowser_1.Navigate((Trim(direccion_ip))) 

        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    Private Sub Frm_web_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try

            ' If cargar_web never ran, webbrowser_1 is Nothing. The error is swallowed and the
            ' address list is not shown again. A camera pop-up (named ..._pop_up_frm) does not show it.
            webbrowser_1.Navigate("about:Blank")
            Me.Controls.Remove(webbrowser_1)
            webbrowser_1.Dispose()
            If Frm_lst_IP.Visible = False And InStr(Me.Name, "pop_up_frm") = 0 Then
                Call Frm_lst_IP.Show()
            End If

        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    Private Sub Frm_web_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form, which runs the cleanup in FormClosed.
        If (e.KeyCode = Keys.Escape) Then
            Call Me.Close()
        End If
    End Sub

End Class
