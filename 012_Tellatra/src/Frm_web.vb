''' <summary>
''' Map window of frm_img's Mapa menu: the client's maps_google place in a browser, as Frm_web1 shows a camera.
''' </summary>
Public Class Frm_web
    Inherits Form

    Private webbrowser_1 As WebBrowser

    Public Sub cargar_mapa(direccion As String, cuenta_mst As String, nom_cuenta As String, ubicacion As String)
        Try
            If idioma = "English" Then
                Me.Text = "ACCOUNT = " & cuenta_mst & " - CLIENT = " & nom_cuenta & " - " & ubicacion
            Else
                Me.Text = "CUENTA = " & cuenta_mst & " - CLIENTE = " & nom_cuenta & " - " & ubicacion
            End If
            Me.Size = New Size(1016, 750)
            Me.KeyPreview = True
            If webbrowser_1 Is Nothing Then
                webbrowser_1 = New WebBrowser
                webbrowser_1.Dock = DockStyle.Fill
                Me.Controls.Add(webbrowser_1)
            End If
            webbrowser_1.Navigate(Trim(direccion))
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Frm_web_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class
