' Plays a stream URI in a new window that hosts the VLC ActiveX player. appendtext moves to the
' thread owning the given form and builds a CustomBorderlessForm titled with the account values,
' in the language chosen by idioma. It then adds a player named "AxVLCPlugin21" that fills the
' window, replaces the player's playlist with the source and starts it. When that window closes,
' its FormClosed handler finds the player by that same name and disposes it, so the two names must
' stay equal.
Imports System.Windows.Forms
Imports AxAXVLC

Namespace Delegates_pop_up_cam.pop_up_cam_frm2
Public Class CustomBorderlessForm
    Inherits Form
    Private _form As Form = Nothing
    Public Sub New(ByVal form As Form)
        _form = form
    End Sub

    ''' <summary>
    ''' Runs on this window's own FormClosed event. A failure while disposing the player is cleared
    ''' so the loop and Close still run.
    ''' </summary>
    Private Sub CloseOwnerFormButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.FormClosed
        For Each c As Control In Controls
            If c.Name = "AxVLCPlugin21" Then
                Try
                    With CType(c, AxVLCPlugin2)
                        .Dispose()
                    End With
                Catch ex As Exception

                    Err.Clear()
                End Try

            End If
        Next
        Close()
    End Sub

End Class
Public Class axvlc_control
    Inherits AxVLCPlugin2
    Private _axvlc As AxVLCPlugin2 = Nothing

    Public Sub New(ByVal axvlc As AxVLCPlugin2)
        _axvlc = axvlc
    End Sub
End Class
Public Module Container_pop_up

    Private Delegate Sub delappendtext(ByVal frm2 As Form, ByVal variables As String())
    Public Sub appendtext(ByVal frm2 As Form, ByVal variables As String())

        Try

            If frm2 Is Nothing = True Then
                Exit Sub
            ElseIf frm2.IsDisposed = True Then
                Exit Sub
            End If
            ' Invoke blocks the calling thread until the form's thread has run this method with
            ' the same arguments.
            If frm2.InvokeRequired Then
                Dim d As New delappendtext(AddressOf appendtext)
                frm2.Invoke(d, New Object() {frm2, variables})
            Else
                ' Entries 0 to 4 must all exist. A shorter array throws here, and the outer catch
                ' ends the call before any window is built.
                Dim src As String = variables(0)
                Dim usr As String = variables(1)
                Dim psw As String = variables(2)
                Dim cuenta As String = variables(3)
                Dim _name As String = variables(4)
                Dim frm_cam_web2 As New CustomBorderlessForm(frm2)
                frm_cam_web2.Cursor = Cursors.WaitCursor
                Try

                    ' Only the exact text "English" selects the English labels. With usr "A1", psw
                    ' "B2" and cuenta "0001", the title is "ACCOUNT = A1 - CLIENT = B2 - 0001".
                    If idioma = "English" Then
                        frm_cam_web2.Text = "ACCOUNT = " & usr & " - CLIENT = " & psw & " - " & cuenta
                    Else
                        frm_cam_web2.Text = "CUENTA = " & usr & " - CLIENTE = " & psw & " - " & cuenta
                    End If
                    ' A relative or malformed src throws here. The inner catch then skips the
                    ' player, but the window is still named and shown, empty.
                    Dim direccion As New Uri(src)
                    Dim reproductor As New AxVLCPlugin2
                    With reproductor
                        .Name = "AxVLCPlugin21"
                        .Dock = DockStyle.Fill
                        .Size = New Size(1200, 780)
                        ' The ActiveX control is created before its toolbar and playlist are
                        ' touched, since those calls go to the live control.
                        .CreateControl()
                        .Toolbar = True
                        frm_cam_web2.Controls.Add(reproductor)
                        If .playlist.itemCount > 0 Then
                            .playlist.items.clear()
                        End If
                        .playlist.add(direccion.AbsoluteUri)
                        .playlist.play()
                    End With

                Catch ex As Exception

                    Err.Clear()
                End Try
                frm_cam_web2.Name = _name
                frm_cam_web2.Show()
                frm_cam_web2.Cursor = Cursors.Default

            End If
        Catch ex As Exception

        End Try
    End Sub
End Module
End Namespace
