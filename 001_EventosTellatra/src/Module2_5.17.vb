Imports System.Net.Mail
Imports System.Threading
Imports ADODB

Partial Module Module2_5

    ''' <summary>
    ''' Holds the worker thread started for the most recent disabled-account event. Each such event
    ''' overwrites it, so only the latest reference is kept, and no thread is ever joined.
    ''' </summary>
    Private thread_evento_m5 As Thread

    ''' <summary>
    ''' Builds an ADODB command on the shared dbs connection and binds each value to the positional
    ''' ? markers in the order given. Every value goes in as a varchar input of size 255 through
    ''' Convert.ToString, so numbers are passed as text and a Nothing value becomes an empty string.
    ''' </summary>
    Private Function comando_sql(texto_sql As String, ParamArray valores() As Object) As ADODB.Command
        Dim cmd_sql As New ADODB.Command
        cmd_sql.ActiveConnection = dbs
        cmd_sql.CommandText = texto_sql
        For Each valor As Object In valores
            cmd_sql.Parameters.Append(cmd_sql.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Convert.ToString(valor)))
        Next
        Return cmd_sql
    End Function

    ''' <summary>
    ''' Runs on its own thread from event_call. It writes the disabled-account event to history with
    ''' the partition's name when that partition exists, then resets the autotest timer for that
    ''' account and partition.
    ''' </summary>
    Private Sub cuenta_desh(array_desh_m5 As Object())
        ' The array is the datos array built in event_call, with account, partition, code,
        ' user/zone, channel, receiver and line at indices 0 to 6. The partition arrives already
        ' padded, for example "002".
        Dim cuenta_desh_m5 As Object = array_desh_m5(0)
        Dim num_part_desh_m5 As Object = array_desh_m5(1)
        Dim codigo_desh_m5 As Object = array_desh_m5(2)
        Dim us_zna_desh_m5 As Object = array_desh_m5(3)
        Dim canal_desh_m5 As Object = array_desh_m5(4)
        Dim receptor_desh_m5 As Object = array_desh_m5(5)
        Dim linea_desh_m5 As Object = array_desh_m5(6)
        Dim rec_cta_desh_m5 As New Recordset
        Dim rec_aut_desh_m5 As New Recordset
        Try
            ' The history write and the autotest reset each have their own Try. A failure in the
            ' partition lookup is logged, and the autotest reset still runs afterwards.
            Try
                ' The command already carries its connection, so the connection argument of Open
                ' is left empty.
                rec_cta_desh_m5.Open(comando_sql("select * from particiones where cuenta_mst = ? and num_part = ?", cuenta_desh_m5, num_part_desh_m5), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' When no partition row matches, the event is still written to history, with the
                ' literal not-found text in place of the account and partition names.
                If Not rec_cta_desh_m5.EOF Then
                    If idioma = "English" Then
                        hist_dat_id(cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rec_cta_desh_m5.Fields("nom_cuenta").Value.ToString, rec_cta_desh_m5.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m5, linea_desh_m5, Nothing)
                    Else
                        hist_dat_id(cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rec_cta_desh_m5.Fields("nom_cuenta").Value.ToString, rec_cta_desh_m5.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m5, linea_desh_m5, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh_m5, linea_desh_m5, Nothing)
                    Else
                        hist_dat_id(cuenta_desh_m5, num_part_desh_m5, codigo_desh_m5, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh_m5, linea_desh_m5, Nothing)
                    End If
                End If
                rec_cta_desh_m5.Close()
                rec_cta_desh_m5 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rec_cta_desh_m5 IsNot Nothing AndAlso rec_cta_desh_m5.State > 0 Then rec_cta_desh_m5.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - particiones cuenta_desh -  " & cuenta_desh_m5 & " num_part: " & num_part_desh_m5 & " codigo: " & codigo_desh_m5)
                eventlog_control.WriteEntry("Module2.5 - particiones cuenta_desh " & codigo_desh_m5)
            End Try
            ' A missing autotest row, or one whose sincronico is null, leaves the timer untouched.
            ' Only a row whose sincronico reads exactly "False" is reset.
            Try
                rec_aut_desh_m5.Open(comando_sql("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_desh_m5, num_part_desh_m5), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rec_aut_desh_m5.EOF Then
                    If Not IsDBNull(rec_aut_desh_m5.Fields("sincronico").Value) Then
                        If rec_aut_desh_m5.Fields("sincronico").Value.ToString = "False" Then
                            ' The current time (HH:mm:ss) and date (dd/MM/yyyy) are written into
                            ' the SQL text. The two bound values fill only the two ? markers in
                            ' the where clause, so the reset applies to this account and partition
                            ' alone.
                            comando_sql("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = ? and num_part = ?", cuenta_desh_m5, num_part_desh_m5).Execute()
                        End If
                    End If
                End If
                rec_aut_desh_m5.Close()
                rec_aut_desh_m5 = Nothing
            Catch ex As Exception
                Err.Clear()
                If rec_aut_desh_m5 IsNot Nothing AndAlso rec_aut_desh_m5.State > 0 Then rec_aut_desh_m5.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - autotest cuenta_desh -  " & cuenta_desh_m5 & " num_part: " & num_part_desh_m5 & " codigo: " & codigo_desh_m5)
                eventlog_control.WriteEntry("Module2.5 - autotest cuenta_desh " & codigo_desh_m5)
            End Try
        Catch ex As Exception
            ' Closes each recordset only if it is still open (State greater than 0), then logs the
            ' failure to both the error log and the event log.
            Err.Clear()
            If rec_cta_desh_m5 IsNot Nothing Then
                If rec_cta_desh_m5.State > 0 Then
                    rec_cta_desh_m5.Close()
                End If
                rec_cta_desh_m5 = Nothing
            End If
            If rec_aut_desh_m5 IsNot Nothing Then
                If rec_aut_desh_m5.State > 0 Then
                    rec_aut_desh_m5.Close()
                End If
                rec_aut_desh_m5 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - cuenta_desh -  " & cuenta_desh_m5 & " num_part: " & num_part_desh_m5 & " codigo: " & codigo_desh_m5)
            eventlog_control.WriteEntry("Module2.5 - cuenta_desh " & codigo_desh_m5)
        End Try
    End Sub

    ''' <summary>
    ''' Routes a phone-detection call. It first resolves the account's station, normalises the
    ''' partition number, and hands disabled accounts to cuenta_desh on a new thread. It then writes
    ''' the call either to the pending list through temp_dat_id_m5 or straight to history, depending
    ''' on the station.
    ''' </summary>
    Friend Function event_call(cuenta_evt_call0 As String, num_part_evt_call0 As String, codigo_evt_call0 As String, us_zn_evt_call0 As String, canal_evt_call0 As String, receptor_evt_call0 As String, linea_evt_call0 As String) As Boolean
        Dim rec_cta_evt_call0 As New Recordset
        Dim rec_dhb_call As New Recordset
        Dim rec_ptc_call As New Recordset
        Dim rec_desp_auto_call As RecordsetClass = Nothing
        Dim estacion_evt_call0 As String
        Dim num_part_int_0 As Integer
        Try
            ' The station falls back to "0" in three cases: the account is missing, its station is
            ' null or empty, or that station number has no row in estaciones.
            rec_cta_evt_call0.Open(comando_sql("select cuenta,estacion from cliente where cuenta = ?", cuenta_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rec_cta_evt_call0.EOF Then
                If Not IsDBNull(rec_cta_evt_call0.Fields("estacion").Value) And Not rec_cta_evt_call0.Fields("estacion").Value.ToString = "" Then
                    Dim rec_estc_evt_call0 As New RecordsetClass
                    ' This query only confirms that the station exists. When it does, the value
                    ' kept is the one read from the account's cliente row.
                    rec_estc_evt_call0.Open("select * from estaciones where numero = " & rec_cta_evt_call0.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rec_estc_evt_call0.EOF Then
                        estacion_evt_call0 = "0"
                    Else
                        estacion_evt_call0 = rec_cta_evt_call0.Fields("estacion").Value.ToString
                    End If
                    rec_estc_evt_call0.Close()

                Else
                    estacion_evt_call0 = "0"
                End If
            Else
                estacion_evt_call0 = "0"
            End If
            rec_cta_evt_call0.Close()

            ' The partition text is converted to an integer and written back zero-padded to three digits.
            ' For example, "2" gives "002", "0" becomes 1 and gives "001", and "12" gives "012".
            ' Text that is not a number throws here and ends in the catch block.
            num_part_int_0 = num_part_evt_call0
            If num_part_int_0 = 0 Then
                num_part_int_0 = 1
            End If
            num_part_evt_call0 = Format(num_part_int_0, "000")
            ' Any row in deshabilitada for this account sends the call down the disabled path,
            ' whatever the partition.
            rec_dhb_call.Open(comando_sql("select cuenta_mst from deshabilitada where cuenta_mst = ?", cuenta_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rec_dhb_call.EOF Then
                ' The array holds eight slots, but only indices 0 to 6 are filled. cuenta_desh
                ' reads only those seven.
                Dim datos(7) As String
                datos(0) = cuenta_evt_call0
                datos(1) = num_part_evt_call0
                datos(2) = codigo_evt_call0
                datos(3) = us_zn_evt_call0
                datos(4) = canal_evt_call0
                datos(5) = receptor_evt_call0
                datos(6) = linea_evt_call0
                ' A String array is passed as the Object parameter that cuenta_desh expects. The
                ' thread is not awaited, so event_call returns before the history write and the
                ' autotest reset finish.
                thread_evento_m5 = New Thread(AddressOf cuenta_desh)
                thread_evento_m5.Start(datos)
                rec_dhb_call.Close()
                ' Leaves without setting a return value, so the function returns its default,
                ' False.
                Exit Function
            End If
            rec_dhb_call.Close()

            ' The lookup uses the padded partition, so it only matches rows stored in that same
            ' three-digit form.
            rec_ptc_call.Open(comando_sql("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst = ? and num_part = ?", cuenta_evt_call0, num_part_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rec_ptc_call.EOF Then
                rec_desp_auto_call = New RecordsetClass
                ' The deshabilita_est lookup is keyed by the resolved station, which may be the
                ' fallback "0". A matching row sends the call to history instead of the pending
                ' list.
                rec_desp_auto_call.Open(comando_sql("select * from deshabilita_est where numero = ?", estacion_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' With no partition row, the call is queued with "3" and the literal not-found
                ' names for the account and partition.
                If rec_desp_auto_call.EOF Then
                    If idioma = "English" Then
                        temp_dat_id_m5(cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    Else
                        temp_dat_id_m5(cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    End If
                Else
                    ' The call goes to history, stamped with the current time and date and marked
                    ' as having no procedure selected.
                    If idioma = "English" Then
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)
                    Else
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                    End If
                End If
                rec_desp_auto_call.Close()
            Else
                ' This repeats the station check above, but uses the partition's real nom_cuenta
                ' and particion values and passes "8" instead of "3".
                rec_desp_auto_call = New RecordsetClass
                rec_desp_auto_call.Open(comando_sql("select * from deshabilita_est where numero = ?", estacion_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rec_desp_auto_call.EOF Then
                    If idioma = "English" Then
                        temp_dat_id_m5(cuenta_evt_call0, rec_ptc_call.Fields("nom_cuenta").Value.ToString, rec_ptc_call.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    Else
                        temp_dat_id_m5(cuenta_evt_call0, rec_ptc_call.Fields("nom_cuenta").Value.ToString, rec_ptc_call.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 + " - (" + canal_evt_call0 + ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, rec_ptc_call.Fields("nom_cuenta").Value.ToString, rec_ptc_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)
                    Else
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, rec_ptc_call.Fields("nom_cuenta").Value.ToString, rec_ptc_call.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                    End If
                End If
                rec_desp_auto_call.Close()
            End If
            rec_ptc_call.Close()
        Catch ex As Exception
            Err.Clear()
            If rec_desp_auto_call IsNot Nothing AndAlso rec_desp_auto_call.State > 0 Then rec_desp_auto_call.Close()
            ' Closes only the recordsets that are still open before logging. This catch writes to
            ' the error log only, not to the event log.
            If rec_dhb_call IsNot Nothing Then
                If rec_dhb_call.State > 0 Then
                    rec_dhb_call.Close()
                End If
                rec_dhb_call = Nothing
            End If
            If rec_ptc_call IsNot Nothing Then
                If rec_ptc_call.State > 0 Then
                    rec_ptc_call.Close()
                End If
                rec_ptc_call = Nothing
            End If
            If rec_cta_evt_call0 IsNot Nothing Then
                If rec_cta_evt_call0.State > 0 Then
                    rec_cta_evt_call0.Close()
                End If
                rec_cta_evt_call0 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the text exactly matches one of seven fixed four-letter codes, otherwise
    ''' False. The comparison is case-sensitive, and an empty or Nothing input returns False.
    ''' </summary>
    Private Function val_cuenta_rpt(text_m5 As String) As Boolean
        Try
            If text_m5 = "ATNR" Then
                Return True
            ElseIf text_m5 = "APNR" Then
                Return True
            ElseIf text_m5 = "CINR" Then
                Return True
            ElseIf text_m5 = "TIEX" Then
                Return True
            ElseIf text_m5 = "CINB" Then
                Return True
            ElseIf text_m5 = "INOP" Then
                Return True
            ElseIf text_m5 = "CIOP" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception while matching is treated as a non-match.
            Err.Clear()
            Return False
        End Try
    End Function

End Module
