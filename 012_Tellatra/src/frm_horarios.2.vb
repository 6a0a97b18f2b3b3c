' Edits a weekly schedule of two daily shifts plus four further per-day sets of times (ret_ing,
' ret_sal, ret_cie, ret_ape), and writes it back to one horario row. Choosing the exit menu item
' or pressing Escape runs the save path: control_state checks each shift's opening against its
' closing through ver_hora, and then graba_horario issues a single UPDATE keyed by the text of
' frm_client.Label1 and frm_client.ComboBox3. After a successful save an audit entry is written in
' the language held in idioma, and then the form closes. A failed check leaves the form open with
' an error box. When the form closes, rst83 is closed if it is still open.
Partial Public Class frm_horarios
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes 56 time strings in column order and three check boxes, then overwrites the matching
    ''' horario row. The order is seven days each for ap1, ci1, ap2 and ci2; then ret_ing and
    ''' ret_sal alternating by day; then ret_cie; then ret_ape. Every parameter is a String, so a
    ''' caller that swaps two arguments gets no compile error and stores the times in the wrong
    ''' columns.
    ''' </summary>
    Sub graba_horario(ByVal lun_ap1 As String, ByVal mar_ap1 As String, ByVal mie_ap1 As String, ByVal jue_ap1 As String, ByVal vie_ap1 As String, ByVal sab_ap1 As String, ByVal dom_ap1 As String, _
                      ByVal lun_ci1 As String, ByVal mar_ci1 As String, ByVal mie_ci1 As String, ByVal jue_ci1 As String, ByVal vie_ci1 As String, ByVal sab_ci1 As String, ByVal dom_ci1 As String, _
                      ByVal lun_ap2 As String, ByVal mar_ap2 As String, ByVal mie_ap2 As String, ByVal jue_ap2 As String, ByVal vie_ap2 As String, ByVal sab_ap2 As String, ByVal dom_ap2 As String, _
                      ByVal lun_ci2 As String, ByVal mar_ci2 As String, ByVal mie_ci2 As String, ByVal jue_ci2 As String, ByVal vie_ci2 As String, ByVal sab_ci2 As String, ByVal dom_ci2 As String, _
                      ByVal ret_ing_lun As String, ByVal ret_sal_lun As String, ByVal ret_ing_mar As String, ByVal ret_sal_mar As String, ByVal ret_ing_mie As String, ByVal ret_sal_mie As String, _
                      ByVal ret_ing_jue As String, ByVal ret_sal_jue As String, ByVal ret_ing_vie As String, ByVal ret_sal_vie As String, ByVal ret_ing_sab As String, ByVal ret_sal_sab As String, _
                      ByVal ret_ing_dom As String, ByVal ret_sal_dom As String, ByVal ret_cie_lun As String, ByVal ret_cie_mar As String, ByVal ret_cie_mie As String, ByVal ret_cie_jue As String, _
                      ByVal ret_cie_vie As String, ByVal ret_cie_sab As String, ByVal ret_cie_dom As String, ByVal ret_ape_lun As String, ByVal ret_ape_mar As String, ByVal ret_ape_mie As String, ByVal ret_ape_jue As String, _
                      ByVal ret_ape_vie As String, ByVal ret_ape_sab As String, ByVal ret_ape_dom As String, ByVal ret_cie_activo As CheckBox, ByVal activo1 As CheckBox, ByVal activo2 As CheckBox, ByVal cuenta_mst As String, ByVal num_part As String)

        ' Each value is written as quoted text. Checked is concatenated directly, so the three
        ' flags are stored as the strings True or False. Only the two key values have their single
        ' quotes doubled by Replace. If no row matches both keys, the UPDATE changes nothing.
        Dbs.Execute("UPDATE horario set lun_ap1 = '" & lun_ap1 & "', mar_ap1 = '" & mar_ap1 & "', mie_ap1 = '" & mie_ap1 & "', jue_ap1 = '" & jue_ap1 & "', vie_ap1 = '" & vie_ap1 & "', sab_ap1 = '" & sab_ap1 & "', dom_ap1 = '" & dom_ap1 & _
                    "', lun_ci1 = '" & lun_ci1 & "', mar_ci1 = '" & mar_ci1 & "', mie_ci1 = '" & mie_ci1 & "', jue_ci1 = '" & jue_ci1 & "', vie_ci1 = '" & vie_ci1 & "', sab_ci1 = '" & sab_ci1 & "', dom_ci1 = '" & dom_ci1 & _
                    "', lun_ap2 = '" & lun_ap2 & "', mar_ap2 = '" & mar_ap2 & "', mie_ap2 = '" & mie_ap2 & "', jue_ap2 = '" & jue_ap2 & "', vie_ap2 = '" & vie_ap2 & "', sab_ap2 = '" & sab_ap2 & "', dom_ap2 = '" & dom_ap2 & _
                    "', lun_ci2 = '" & lun_ci2 & "', mar_ci2 = '" & mar_ci2 & "', mie_ci2 = '" & mie_ci2 & "', jue_ci2 = '" & jue_ci2 & "', vie_ci2 = '" & vie_ci2 & "', sab_ci2 = '" & sab_ci2 & "', dom_ci2 = '" & dom_ci2 & _
                    "', ret_ing_lun = '" & ret_ing_lun & "', ret_sal_lun = '" & ret_sal_lun & "', ret_ing_mar = '" & ret_ing_mar & "', ret_sal_mar = '" & ret_sal_mar & "', ret_ing_mie = '" & ret_ing_mie & "', ret_sal_mie = '" & ret_sal_mie & "', ret_ing_jue= '" & ret_ing_jue & "', ret_sal_jue= '" & ret_sal_jue & _
                    "', ret_ing_vie = '" & ret_ing_vie & "', ret_sal_vie = '" & ret_sal_vie & "', ret_ing_sab = '" & ret_ing_sab & "', ret_sal_sab = '" & ret_sal_sab & "', ret_ing_dom = '" & ret_ing_dom & "', ret_sal_dom = '" & ret_sal_dom & "', ret_cie_lun= '" & ret_cie_lun & "', ret_cie_mar= '" & ret_cie_mar & "', ret_cie_mie = '" & ret_cie_mie & "', ret_cie_jue = '" & ret_cie_jue & "', ret_cie_vie = '" & ret_cie_vie & "', ret_cie_sab = '" & ret_cie_sab & "'" & _
                    ", ret_ape_lun = '" & ret_ape_lun & "', ret_ape_mar = '" & ret_ape_mar & "', ret_ape_mie = '" & ret_ape_mie & "', ret_ape_jue = '" & ret_ape_jue & "', ret_ape_vie = '" & ret_ape_vie & "', ret_ape_sab = '" & ret_ape_sab & "', ret_ape_dom = '" & ret_ape_dom & "', ret_cie_dom = '" & ret_cie_dom & "', ret_cie_activo = '" & ret_cie_activo.Checked & "', activo1 = '" & activo1.Checked & "', activo2 = '" & activo2.Checked & "' where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'")

    End Sub
    ''' <summary>
    ''' Saves and then exits. The Escape key also routes here, so Escape saves rather than discards.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            ' Nothing is written unless all fourteen shift pairs pass. The check stops at the
            ' first failing pair.
            If control_state() = True Then

                ' Pickers 1 to 28 fill the shift columns, and pickers 29 to 42 alternate ret_ing
                ' and ret_sal per day. The ret_cie days lun to dom take pickers 48, 49, 47, 46,
                ' 45, 44 and 43, and the ret_ape days take 55, 56, 54, 53, 52, 51 and 50.
                ' CheckBox3 feeds ret_cie_activo, CheckBox1 feeds activo1 and CheckBox2 feeds
                ' activo2.
                graba_horario(Format(Me.DateTimePicker1.Value, "HH:mm:ss"), Format(Me.DateTimePicker2.Value, "HH:mm:ss"), Format(Me.DateTimePicker3.Value, "HH:mm:ss"), Format(Me.DateTimePicker4.Value, "HH:mm:ss"), Format((Me.DateTimePicker5.Value), "HH:mm:ss"), Format(Me.DateTimePicker6.Value, "HH:mm:ss"), Format(Me.DateTimePicker7.Value, "HH:mm:ss"), Format(Me.DateTimePicker8.Value, "HH:mm:ss"), Format(Me.DateTimePicker9.Value, "HH:mm:ss"), Format(Me.DateTimePicker10.Value, "HH:mm:ss"), Format(Me.DateTimePicker11.Value, "HH:mm:ss"), Format(Me.DateTimePicker12.Value, "HH:mm:ss"), Format(Me.DateTimePicker13.Value, "HH:mm:ss"), Format(Me.DateTimePicker14.Value, "HH:mm:ss"), Format(Me.DateTimePicker15.Value, "HH:mm:ss"), Format(Me.DateTimePicker16.Value, "HH:mm:ss"), Format(Me.DateTimePicker17.Value, "HH:mm:ss"), Format(Me.DateTimePicker18.Value, "HH:mm:ss"), Format(Me.DateTimePicker19.Value, "HH:mm:ss"), Format(Me.DateTimePicker20.Value, "HH:mm:ss"), Format(Me.DateTimePicker21.Value, "HH:mm:ss"), Format(Me.DateTimePicker22.Value, "HH:mm:ss"), Format(Me.DateTimePicker23.Value, "HH:mm:ss"), Format(Me.DateTimePicker24.Value, "HH:mm:ss"), Format(Me.DateTimePicker25.Value, "HH:mm:ss"), Format(Me.DateTimePicker26.Value, "HH:mm:ss"), Format(Me.DateTimePicker27.Value, "HH:mm:ss"), Format(Me.DateTimePicker28.Value, "HH:mm:ss"), Format(Me.DateTimePicker29.Value, "HH:mm:ss"), Format(Me.DateTimePicker30.Value, "HH:mm:ss"), Format(Me.DateTimePicker31.Value, "HH:mm:ss"), Format(Me.DateTimePicker32.Value, "HH:mm:ss"), Format(Me.DateTimePicker33.Value, "HH:mm:ss"), Format(Me.DateTimePicker34.Value, "HH:mm:ss"), Format(Me.DateTimePicker35.Value, "HH:mm:ss"), Format(Me.DateTimePicker36.Value, "HH:mm:ss"), Format(Me.DateTimePicker37.Value, "HH:mm:ss"), Format(Me.DateTimePicker38.Value, "HH:mm:ss"), Format(Me.DateTimePicker39.Value, "HH:mm:ss"), Format(Me.DateTimePicker40.Value, "HH:mm:ss"), Format(Me.DateTimePicker41.Value, "HH:mm:ss"), Format(Me.DateTimePicker42.Value, "HH:mm:ss"), Format(Me.DateTimePicker48.Value, "HH:mm:ss"), Format(Me.DateTimePicker49.Value, "HH:mm:ss"), Format(Me.DateTimePicker47.Value, "HH:mm:ss"), Format(Me.DateTimePicker46.Value, "HH:mm:ss"), Format(Me.DateTimePicker45.Value, "HH:mm:ss"), Format(Me.DateTimePicker44.Value, "HH:mm:ss"), Format(Me.DateTimePicker43.Value, "HH:mm:ss"), Format(Me.DateTimePicker55.Value, "HH:mm:ss"), Format(Me.DateTimePicker56.Value, "HH:mm:ss"), Format(Me.DateTimePicker54.Value, "HH:mm:ss"), Format(Me.DateTimePicker53.Value, "HH:mm:ss"), Format(Me.DateTimePicker52.Value, "HH:mm:ss"), Format(Me.DateTimePicker51.Value, "HH:mm:ss"), Format(Me.DateTimePicker50.Value, "HH:mm:ss"), CheckBox3, CheckBox1, CheckBox2, frm_client.Label1.Text, frm_client.ComboBox3.Text)

                ' The audit entry is written only after the UPDATE returns, using the same two
                ' keys and a text built from hora_mon and operador_trn. An exception in either
                ' call jumps to the Catch, and the form stays open.
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT SCHEDULES", hora_mon & " - " & operador_trn & " - " & " Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA HORARIOS", hora_mon & " - " & operador_trn & " - " & " Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If

                ' Closing raises FormClosed, which releases rst83.
                Me.Close()
            Else
                ' Reached when any closing time falls before its opening time. The message does
                ' not say which day or shift failed.
                If idioma = "English" Then
                    MsgBox("Error Assigned Schedule", MsgBoxStyle.Critical, "Schedule Error")
                Else
                    MsgBox("Error en la Asignación de Horario", MsgBoxStyle.Critical, "Error de Horario")
                End If
            End If
        Catch ex As Exception
            ' Any exception from the save or the audit is shown as its raw message, and the form
            ' stays open. If the UPDATE succeeded but hist_aud threw, the schedule is stored
            ' without an audit entry.
            MsgBox(ex.Message)
            ' Resets the Err object, which the Catch also fills, so later code does not see this
            ' error.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when hora1 is at a later hour and minute than hora2, meaning an invalid pair where closing
    ''' comes before opening.
    ''' </summary>
    Private Function ver_hora(ByVal hora1 As DateTime, ByVal hora2 As DateTime) As Boolean
        ' The hour and minute are compared and seconds are ignored. For example, opening 08:50 with
        ' closing 08:10 is rejected, and 22:00 to 06:00 is also rejected, so a
        ' shift cannot cross midnight.
        Dim minutos1 = Hour(hora1) * 60 + Minute(hora1)
        Dim minutos2 = Hour(hora2) * 60 + Minute(hora2)
        ' Example: 08:50 gives 8*60+50 = 530 and 08:10 gives 490, and since 530 > 490 the pair is
        ' flagged. Equal times such as 09:00 and 09:00 (540 each) return False, so a zero-length
        ' shift passes.
        If minutos1 > minutos2 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns False at the first shift whose opening picker is later than its closing picker, and
    ''' True otherwise. Pickers 1 to 7 open and pickers 8 to 14 close the first shift; 15 to 21 and
    ''' 22 to 28 do the same for the second shift. Each pair matches by a day offset of seven.
    ''' Pickers 29 to 56 and the check boxes are not examined here.
    ''' </summary>
    Private Function control_state() As Boolean

        ' The first-shift pairs come first, so a first-shift error is reported before any
        ' second-shift one. The message does not tell them apart.
        If ver_hora(Me.DateTimePicker1.Value, Me.DateTimePicker8.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker2.Value, Me.DateTimePicker9.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker3.Value, Me.DateTimePicker10.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker4.Value, Me.DateTimePicker11.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker5.Value, Me.DateTimePicker12.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker6.Value, Me.DateTimePicker13.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker7.Value, Me.DateTimePicker14.Value) = True Then
            Return False
        End If
        ' The second-shift pairs start here. Each opening picker n is paired with closing picker
        ' n+7.
        If ver_hora(Me.DateTimePicker15.Value, Me.DateTimePicker22.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker16.Value, Me.DateTimePicker23.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker17.Value, Me.DateTimePicker24.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker18.Value, Me.DateTimePicker25.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker19.Value, Me.DateTimePicker26.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker20.Value, Me.DateTimePicker27.Value) = True Then
            Return False
        End If
        If ver_hora(Me.DateTimePicker21.Value, Me.DateTimePicker28.Value) = True Then
            Return False
        End If


        ' Reached only when all fourteen pairs passed ver_hora.
        Return True
    End Function

    Private Sub frm_horarios_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A State of 0 means rst83 is already closed, so Close is called only when it is open.
        If rst83.State > 0 Then
            rst83.Close()
        End If
    End Sub
    Private Sub frm_horarios_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Passes Nothing as the event arguments, which the handler never reads. The same
            ' validation, save, audit and close then run as from the menu.
            Call SalirToolStripMenuItem_Click(SalirToolStripMenuItem, Nothing)
        End If
    End Sub

End Class
