''' <summary>
''' Camera viewer for streams that Frm_lst_IP marks vlc_player (Frm_web1 is the browser one): a VLC
''' player named AxVLCPlugin21, as in the alarm pop-ups, plays the camera's address.
''' </summary>
Public Class Frm_web2
    Inherits Form

    Public Sub cargar_web(direccion_ip As String, cuenta_mst As String, nom_cuenta As String, area As String)
        Try
            If idioma = "English" Then
                Me.Text = "ACCOUNT = " & cuenta_mst & " - CLIENT = " & nom_cuenta & " - " & area
            Else
                Me.Text = "CUENTA = " & cuenta_mst & " - CLIENTE = " & nom_cuenta & " - " & area
            End If
            Me.Size = New Size(1200, 780)
            Dim reproductor As New AxAXVLC.AxVLCPlugin2
            reproductor.Name = "AxVLCPlugin21"
            reproductor.Dock = DockStyle.Fill
            reproductor.CreateControl()
            reproductor.Toolbar = True
            Me.Controls.Add(reproductor)
            reproductor.playlist.add(Trim(direccion_ip))
            reproductor.playlist.play()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Frm_web2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dim cts As Control() = Me.Controls.Find("AxVLCPlugin21", True)
        If cts.Length > 0 Then DirectCast(cts(0), AxAXVLC.AxVLCPlugin2).playlist.stop()
    End Sub
End Class
