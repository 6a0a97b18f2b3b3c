' Handles two menu commands on the schedule form: one copies a stored schedule into the form from
' an account and partition the user types in, and the other opens the apply-schedules dialog. The
' copy prompts for the account, then the partition, checking each before moving on. It then
' queries the horario table over the shared dbs connection and passes the open recordset to
' leer_horario. Every prompt and message picks English or Spanish text from the shared idioma
' value.
Imports ADODB


Partial Public Class frm_horarios
    Inherits System.Windows.Forms.Form

    Private Sub DateTimePicker8_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker8.ValueChanged

    End Sub

    Private Sub DateTimePicker13_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker13.ValueChanged

    End Sub

    Private Sub DateTimePicker15_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker15.ValueChanged

    End Sub

    Private Sub DateTimePicker28_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker28.ValueChanged

    End Sub

    Private Sub DateTimePicker34_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker34.ValueChanged

    End Sub


    Private Sub CopiarHorariosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopiarHorariosToolStripMenuItem.Click
        ' Declared outside the Try so the Catch block can still close it.
        Dim rs As New Recordset

        Try
            Dim cuenta As String
            If idioma = "English" Then
                ' UCase runs before the length check, so "ab12" becomes "AB12" and passes as four
                ' characters. A cancelled InputBox returns an empty string, which the next check
                ' rejects.
                cuenta = UCase(InputBox("Enter Account Number", "Enter Account"))
            Else
                cuenta = UCase(InputBox("Ingrese el número de Cuenta", "Ingrese Cuenta"))
            End If

            If cuenta = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Acount Number to be Copy", vbCritical, "Error")
                Else
                    MsgBox("Debe Ingresar el número de Cuenta a Copiar", vbCritical, "Error")
                End If
            Else
                ' Only the character count is checked, not the kind of character. "12AB" is
                ' accepted, while "123" or "12345" is rejected.
                If Len(cuenta) <> 4 Then
                    If idioma = "English" Then
                        MsgBox("Account Number must have 4 Digits", vbCritical, "Error")
                    Else
                        MsgBox("El Número de Cuenta debe tener 4 Digitos", vbCritical, "Error")
                    End If
                Else
                    Dim numpart As String

                    If idioma = "English" Then
                        numpart = UCase(InputBox("Enter Partition Number", "Enter Partition"))
                    Else
                        numpart = UCase(InputBox("Ingrese el Número de Partición", "Ingrese Partición"))
                    End If

                    If numpart = "" Then
                        If idioma = "English" Then
                            MsgBox("Enter Partition Numer to be Copy", vbCritical, "Error")
                        Else
                            MsgBox("Debe Ingresar el Número de Partición a Copiar", vbCritical, "Error")
                        End If
                    Else
                        ' The partition needs exactly three characters. "01" is rejected and "001"
                        ' is accepted.
                        If Len(numpart) <> 3 Then
                            If idioma = "English" Then
                                MsgBox("Partition Number must have 3 Digits", vbCritical, "Error")
                            Else
                                MsgBox("El Número de Partición debe tener 3 Digitos", vbCritical, "Error")
                            End If
                        Else
                            Dim cmd As New Command
                            cmd.ActiveConnection = dbs
                            cmd.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
                            ' ADODB binds parameters by position, so this one fills the first ?
                            ' (cuenta_mst) and the next one fills num_part. The sizes 4 and 3
                            ' match the length checks above.
                            cmd.Parameters.Append(cmd.CreateParameter("cuenta", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 4, cuenta))
                            cmd.Parameters.Append(cmd.CreateParameter("numpart", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 3, numpart))
                            ' No connection argument is passed because the recordset uses the one
                            ' already set on cmd.
                            rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            ' If no row matches, leer_horario is not called and no message
                            ' appears, so the user gets no feedback.
                            If Not rs.EOF Then
                                ' Receives the recordset positioned on its first matching row,
                                ' while it is still open.
                                leer_horario(rs)

                                If idioma = "English" Then
                                    MsgBox("Copied Schedule", vbExclamation, "Copied")
                                Else
                                    MsgBox("Horario Copiado", vbExclamation, "Copiado")
                                End If

                            End If

                            rs.Close()
                            ' Setting rs to Nothing here means the Catch block skips closing it if
                            ' a later failure occurs.
                            rs = Nothing
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure ends the copy and shows the error to the user.
            If Not rs Is Nothing AndAlso rs.State > 0 Then rs.Close()
            rs = Nothing
            ' Resets the VB Err object so no stale error remains after the exception is handled.
            Err.Clear()
            If idioma = "English" Then
                MsgBox("Schedule could not be copied; the form may be incomplete: " & ex.Message, vbCritical, "Error")
            Else
                MsgBox("No se pudo copiar el horario; el formulario puede estar incompleto: " & ex.Message, vbCritical, "Error")
            End If
        End Try

    End Sub

    Private Sub AplicarHorariosAToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AplicarHorariosAToolStripMenuItem.Click
        ' The dialog opens only when control_state returns True. Otherwise the user sees the
        ' assignment error instead.
        If control_state() = True Then
            ' Called with "horarios" before the dialog is shown, so the dialog is prepared for
            ' schedules when it opens.
            frm_aplicar_horarios.cargar_evento("horarios")
            frm_aplicar_horarios.TopLevel = True
            ' Modal, so this handler waits until the dialog is closed.
            frm_aplicar_horarios.ShowDialog()
        Else
            If idioma = "English" Then
                MsgBox("Error Assigned Schedule", vbCritical, "Schedule Error")
            Else
                MsgBox("Error en la Asignación de Horario", vbCritical, "Error de Horario")
            End If
        End If

    End Sub

End Class
