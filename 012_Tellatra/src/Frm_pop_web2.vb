''' <summary>
''' On closing, deletes the vt_pop_up row whose indice_vt matches the first four characters of the
''' form's name, then stops any AxVLCPlugin21 player found among its nested controls. Errors from
''' both steps are cleared silently.
''' </summary>
Public Class Frm_pop_web2
    Private Sub Frm_pop_web2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try

            Try
                Dim cmd As New ADODB.Command
                cmd.ActiveConnection = dbs
                cmd.CommandText = "delete from vt_pop_up where indice_vt = ?"
                cmd.Parameters.Append(cmd.CreateParameter("indice_vt", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 4, Strings.Left(Me.Name, 4)))
                cmd.Execute()
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim cts As Control() = Me.Controls.Find("AxVLCPlugin21", True)

            If cts.Length > 0 Then

                DirectCast(cts(0), AxAXVLC.AxVLCPlugin2).playlist.stop()

            End If
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub
End Class
