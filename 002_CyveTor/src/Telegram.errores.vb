' registra_falla_Whatsapp and SimpleExceptionHandling, called by the Telegram files: the fault is
' recorded as the receivers record theirs (005 registra_falla_grps, 009 registra_falla_ip3) and errors
' go to module1's errors_log.
Partial Public Class Telegram

    ''' <summary>
    ''' Thread target: records a failure of the WhatsApp relay server svr_whats as an alarm event in
    ''' temporales, under master account '0000' and partition '001'.
    ''' </summary>
    Private Sub registra_falla_Whatsapp(ByVal svr_whats As Object)
        Dim rs_parti As New ADODB.Recordset
        Try
            Dim nom_cuenta As String = "SISTEMA DE MONITOREO"
            Dim particion As String = "RECEPTOR"
            Dim num_part As String = "001"
            Dim falla As String = "FALLA DE SERVIDOR WHATSAPP"
            If idioma = "English" Then
                nom_cuenta = "MONITORING SYSTEM"
                particion = "RECEIVER"
                falla = "FAILURE WHATSAPP SERVER"
            End If
            rs_parti.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_parti.EOF Then
                nom_cuenta = rs_parti.Fields("nom_cuenta").Value.ToString
                particion = rs_parti.Fields("particion").Value.ToString
                num_part = rs_parti.Fields("num_part").Value.ToString
            End If
            rs_parti.Close()
            ejecuta_con_parametros(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES (?,?,'0000',?,?,?,'1','FPRI',?,?,'0','','','01','000')",
                                   Format(Now, "dd/MM/yyyy"), Format(Now, "HH:mm:ss"), nom_cuenta, particion, falla, falla & " " & svr_whats.ToString, num_part)
        Catch ex As Exception
            eventlog_siss.WriteEntry("Error Registra Falla Whatsapp - " & ex.Message)
            errors_log(ex.Message, "Servicio Telegram - Telegram - registra_falla_Whatsapp")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Logs an error of a Telegram Bot API reply (getMe, sendChatAction, sendMessage).
    ''' </summary>
    Private Sub SimpleExceptionHandling(ByVal ex As Exception)
        eventlog_siss.WriteEntry("Error Telegram - " & ex.Message)
        errors_log(ex.Message, "Servicio Telegram - Telegram - SimpleExceptionHandling")
    End Sub

End Class
