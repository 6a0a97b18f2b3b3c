' Dispatches incoming events per account, using the shared connection dbs and the idioma setting
' to pick English or Spanish texts. event_call finds the account's station and normalizes the
' partition number, then checks whether the account is listed in deshabilitada. For a listed
' account it hands the event fields to cuenta_desh on a new thread held in the shared
' thread_evento_m7 and returns at once. Otherwise it looks up the account and partition and the
' station's deshabilita_est row, and passes the event either to temp_dat_id_m7 or straight to
' hist_dat_id. sql_texto_m7 escapes every text value placed inside quotes in the SQL strings, and
' val_cuenta_rpt tests a text against a fixed code list.
Imports System.Threading
Imports ADODB

Partial Module Module2_7

#Region "Hilo para detener cuentas con particiones y enviar alarma"

    ''' <summary>
    ''' Thread body for listed accounts; it expects at least seven entries in the order event_call
    ''' fills them: account, zero-padded partition, code, us_zn, channel, receiver, line. All errors
    ''' are caught here because an exception escaping a worker thread would end the .NET process.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m7 As Object())

        Dim cuenta_desh0 As Object = array_desh_m7(0)
        Dim num_part_desh0 As Object = array_desh_m7(1)
        Dim codigo_desh0 As Object = array_desh_m7(2)
        Dim us_zn_desh0 As Object = array_desh_m7(3)
        Dim canal_desh0 As Object = array_desh_m7(4)
        Dim receptor_desh0 As Object = array_desh_m7(5)
        Dim linea_desh0 As Object = array_desh_m7(6)

        Dim part_desh As New Recordset
        Dim rs_autotest As New Recordset

        ' The two inner Try blocks are independent, so a failure in the particiones step is logged
        ' and the autotest step still runs; the outer Catch only sees exceptions raised outside
        ' them.
        Try

            Try

                ' The partition arrives already padded by event_call, for example "005", and is
                ' compared to num_part as text.
                part_desh.Open("select * from particiones where cuenta_mst = '" & sql_texto_m7(cuenta_desh0) & "' and num_part = '" & sql_texto_m7(num_part_desh0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' When no particiones row exists, placeholder texts take the name and
                ' partition-description slots, so hist_dat_id still receives the same
                ' fourteen-element array shape.
                If part_desh.EOF = False Then

                    ' Only the exact value "English" selects English texts; any other idioma value
                    ' gives the Spanish ones.
                    If idioma = "English" Then

                        ' Time and date go in separate slots as 24-hour HH:mm:ss and dd/MM/yyyy;
                        ' the UTC round trip returns local time.
                        Call hist_dat_id(New String() {cuenta_desh0, num_part_desh0, codigo_desh0, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", part_desh.Fields("nom_cuenta").Value.ToString, part_desh.Fields("particion").Value.ToString _
                                 , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh0, linea_desh0, Nothing})

                    Else

                        Call hist_dat_id(New String() {cuenta_desh0, num_part_desh0, codigo_desh0, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", part_desh.Fields("nom_cuenta").Value.ToString, part_desh.Fields("particion").Value.ToString _
                                 , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh0, linea_desh0, Nothing})

                    End If

                Else
                    If idioma = "English" Then
                        Call hist_dat_id(New String() {cuenta_desh0, num_part_desh0, codigo_desh0, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND" _
                                , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_desh0, linea_desh0, Nothing})

                    Else
                        Call hist_dat_id(New String() {cuenta_desh0, num_part_desh0, codigo_desh0, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO" _
                                , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_desh0, linea_desh0, Nothing})

                    End If

                End If

                ' Setting the variable to Nothing after closing makes the outer Catch skip this
                ' recordset.
                part_desh.Close()
                part_desh = Nothing

            Catch ex As Exception
                ' Err.Clear resets the legacy VB Err object so the handled failure leaves no error
                ' state behind.
                Err.Clear()
                ' The State check matters because the exception may come from Open itself, and
                ' closing an unopened ADO recordset raises another error.
                If part_desh IsNot Nothing AndAlso part_desh.State > 0 Then part_desh.Close()
                ' Account, partition and code are logged so the failing event can be found, and a
                ' short entry also goes to the event log.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - particiones cuenta_desh -  " & cuenta_desh0 & " num_part: " & num_part_desh0 & " codigo: " & codigo_desh0)

                eventlog_control.WriteEntry("Module2.7 - particiones cuenta_desh " & codigo_desh0)

            End Try

            Try

                ' Same account and partition keys as the particiones lookup, read from the
                ' autotest table.
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & sql_texto_m7(cuenta_desh0) & "' and num_part = '" & sql_texto_m7(num_part_desh0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                If rs_autotest.EOF = False Then

                    ' The Null check comes first because only a non-null sincronico can be
                    ' compared as text; a Null value leaves autotest untouched.
                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then
                        '***********************************************************
                        ' SI NO ES UN EVENTO SINCRONICO
                        '***********************************************************
                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then

                            ' Resets temp1 to '0' and stamps hor_ini and fecha with the current
                            ' local time and date, in the formats used for hist_dat_id. The
                            ' statement runs directly on dbs with the same WHERE as the select, so
                            ' every autotest row for this account and partition is updated, not
                            ' just the one read.
                            dbs.Execute("update autotest set temp1 = '0', " & _
                                        "hor_ini = '" & Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', " & _
                                        "fecha = '" & Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' " & _
                                        "where cuenta_mst = '" & sql_texto_m7(cuenta_desh0) & "' and num_part = '" & sql_texto_m7(num_part_desh0) & "'")

                        End If

                    End If

                End If

                rs_autotest.Close()
                rs_autotest = Nothing

            Catch ex As Exception
                Err.Clear()
                If rs_autotest IsNot Nothing AndAlso rs_autotest.State > 0 Then rs_autotest.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - autotest cuenta_desh -  " & cuenta_desh0 & " num_part: " & num_part_desh0 & " codigo: " & codigo_desh0)

                eventlog_control.WriteEntry("Module2.7 - autotest cuenta_desh " & codigo_desh0)

            End Try

        Catch ex As Exception
            ' Releases whichever recordset is still referenced; a recordset already closed and set
            ' to Nothing in its own block is skipped.
            Err.Clear()
            If part_desh IsNot Nothing Then
                If part_desh.State > 0 Then
                    part_desh.Close()
                End If
                part_desh = Nothing
            End If
            If rs_autotest IsNot Nothing Then
                If rs_autotest.State > 0 Then
                    rs_autotest.Close()
                End If
                rs_autotest = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - cuenta_desh -  " & cuenta_desh0 & " num_part: " & num_part_desh0 & " codigo: " & codigo_desh0)

            eventlog_control.WriteEntry("Module2.7 - cuenta_desh " & codigo_desh0)

        End Try

    End Sub

#End Region

#Region "FUNCION PARA GENERAR EL DESPACHO DEL EVENTO"

    ''' <summary>
    ''' Runs the dispatch steps in order: station, partition, listed-account check, account lookup,
    ''' station check, then dispatch. Any exception is logged with account, partition and code and
    ''' swallowed, so the event is then not dispatched.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, _
                                ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean

        ' Integer form of the partition, used only to normalize it before padding.
        Dim part_act_evt_call_m7 As Integer
        ' Ends up holding either the client's station number or "0" when no usable station is
        ' found.
        Dim estacion_evt_call As String

        Dim rs_estacion As New Recordset
        Dim rs_deshabilitada As New Recordset
        Dim part_evt_call As New Recordset
        ' Created only on the non-listed path, so it starts as Nothing and the Catch tests it
        ' before closing.
        Dim rs_estacion_3 As Recordset = Nothing

        Try
            '******************************************************************************************
            'PRIMER PASO - CONSULTAR LA ESTACION
            '******************************************************************************************

            rs_estacion.Open("select cuenta,estacion from cliente where cuenta = '" & sql_texto_m7(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' Three cases give station "0": no cliente row, a Null or empty estacion, or a station
            ' number with no estaciones row. For example, estacion 12 with an estaciones row for
            ' 12 gives "12"; without that row it gives "0".
            If rs_estacion.EOF = False Then

                ' The non-short-circuit And evaluates both sides, which does not fail on Null
                ' because a DBNull value's ToString returns an empty string.
                If IsDBNull(rs_estacion.Fields("estacion").Value) = False And rs_estacion.Fields("estacion").Value.ToString <> "" Then

                    Dim rs_estacion_2 As New Recordset

                    ' The station value is inserted without quotes, so numero is compared as a
                    ' number here.
                    rs_estacion_2.Open("select * from estaciones where numero = " & rs_estacion.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    If rs_estacion_2.EOF = True Then

                        estacion_evt_call = "0"

                    Else

                        estacion_evt_call = rs_estacion.Fields("estacion").Value.ToString

                    End If

                    rs_estacion_2.Close()

                Else

                    estacion_evt_call = "0"

                End If

            Else

                estacion_evt_call = "0"

            End If

            rs_estacion.Close()

            '******************************************************************************************
            ' SEGUNDO PASO - CONSULTAR EL NUMERO DE PARTICION
            '******************************************************************************************

            part_act_evt_call_m7 = CInt(num_part_evt_call0)

            ' CInt throws on non-numeric text, which lands in the Catch and stops the dispatch.
            ' Partition 0 is treated as partition 1, so "0" becomes 1 and then "001".
            If part_act_evt_call_m7 = 0 Then

                part_act_evt_call_m7 = 1

            End If

            ' Pads the partition for the particiones lookup and for everything written later. For
            ' example "5" becomes "005" and "12" becomes "012" (zero-padded to three
            ' digits).
            num_part_evt_call0 = Format(part_act_evt_call_m7, "000")

            '******************************************************************************************
            ' CONSULTAMOS SI LA CUENTA ESTA DESHABILITADA
            '******************************************************************************************

            rs_deshabilitada.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & sql_texto_m7(cuenta_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' Any deshabilitada row for the account counts, whatever the partition.
            If rs_deshabilitada.EOF = False Then

                'CUENTA DESHABILITADA HILO PARA GENERAR LOS MOVIMIENTOS

                Dim cuenta_desh_m7(7) As String

                ' The slot order must match the reads at the top of cuenta_desh. The array has
                ' eight slots because the VB bound is an upper index, and only slots 0 to 6 are
                ' filled.
                cuenta_desh_m7(0) = cuenta_evt_call0
                cuenta_desh_m7(1) = num_part_evt_call0
                cuenta_desh_m7(2) = codigo_evt_call0
                cuenta_desh_m7(3) = us_zn_evt_call0
                cuenta_desh_m7(4) = canal_evt_call0
                cuenta_desh_m7(5) = receptor_evt_call0
                cuenta_desh_m7(6) = linea_evt_call0

                ' The shared field is overwritten on every listed event, and event_call never
                ' waits for the thread. The string array reaches cuenta_desh as its Object()
                ' parameter.
                thread_evento_m7 = New Thread(AddressOf cuenta_desh)

                thread_evento_m7.Start(cuenta_desh_m7)

                rs_deshabilitada.Close()

                ' Leaves after closing rs_deshabilitada, so none of the later lookups or dispatch
                ' steps run for a listed account.
                Exit Function

            Else

                rs_deshabilitada.Close()

                '******************************************************************************************
                ' TERCER PASO - CONSULTA SI EXISTE LA CUENTA O CUENTA Y PARTICION
                '******************************************************************************************

                part_evt_call.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & sql_texto_m7(cuenta_evt_call0) & "' and num_part = '" & sql_texto_m7(num_part_evt_call0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' No particiones row for the account and padded partition means the account or
                ' partition is unknown.
                If part_evt_call.EOF = True Then
                    '******************************************************************************************
                    ' CUENTA O CUENTA Y PARTICION NO EXISTE
                    ' CUARTO PASO - VER SI TRAMITA EL EVENTO POR LA ESTACION
                    '******************************************************************************************

                    rs_estacion_3 = New Recordset

                    ' The station, possibly "0", is compared as quoted text in deshabilita_est.
                    rs_estacion_3.Open("select * from deshabilita_est where numero = '" & sql_texto_m7(estacion_evt_call) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    ' Without a deshabilita_est row the event goes to temp_dat_id_m7 as a
                    ' fifteen-element array; with a row it goes straight to hist_dat_id marked as
                    ' dispatched with no procedure. For example, code "1234" on channel "2" gives
                    ' "1234 - (2)" in slot 5 and "CALL ID - 1234" in slot 6.
                    If rs_estacion_3.EOF = True Then

                        If idioma = "English" Then
                            '******************************************************************************************
                            ' QUINTO PASO - SE DESPACHA EL EVENTO
                            ' AGREGAMOS EL EVENTO A LA TABLA TEMP_DAT_ID PARA QUE SE DESPLIEGUE EL NO ENCONTRADO
                            '******************************************************************************************
                            Call temp_dat_id_m7(New String() {cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0 _
                                                            , num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                        Else

                            '******************************************************************************************
                            ' QUINTO PASO - SE DESPACHA EL EVENTO
                            ' AGREGAMOS EL EVENTO A LA TABLA TEMP_DAT_ID PARA QUE SE DESPLIEGUE EL NO ENCONTRADO
                            '******************************************************************************************
                            Call temp_dat_id_m7(New String() {cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0 _
                                                            , num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})

                        End If

                    Else

                        ' Station is listed in deshabilita_est, so the event is recorded through
                        ' hist_dat_id instead of temp_dat_id_m7, with placeholder name texts.
                        If idioma = "English" Then

                            Call hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND" _
                         , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})

                        Else

                            Call hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO" _
                        , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})

                        End If

                    End If

                    ' Closed here, on the not-found path, once the dispatch call has returned.
                    rs_estacion_3.Close()

                Else
                    '******************************************************************************************
                    ' CUENTA O CUENTA Y PARTICION EXISTE
                    ' CUARTO PASO - VER SI TRAMITA EL EVENTO POR LA ESTACION
                    '******************************************************************************************

                    rs_estacion_3 = New Recordset

                    ' Same station check as the not-found branch, now for an account and partition
                    ' that exist.
                    rs_estacion_3.Open("select * from deshabilita_est where numero = '" & sql_texto_m7(estacion_evt_call) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    ' This path differs from the not-found one only in taking the name and
                    ' partition description from the particiones row and passing "8" where that
                    ' branch passes "3".
                    If rs_estacion_3.EOF = True Then

                        If idioma = "English" Then
                            '******************************************************************************************
                            ' QUINTO PASO - SE DESPACHA EL EVENTO
                            ' AGREGAMOS EL EVENTO A LA TABLA TEMP_DAT_ID PARA QUE SE DESPLIEGUE
                            '******************************************************************************************
                            Call temp_dat_id_m7(New String() {cuenta_evt_call0, part_evt_call.Fields("nom_cuenta").Value.ToString, part_evt_call.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0 _
                                                            , num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        Else

                            '******************************************************************************************
                            ' QUINTO PASO - SE DESPACHA EL EVENTO
                            ' AGREGAMOS EL EVENTO A LA TABLA TEMP_DAT_ID PARA QUE SE DESPLIEGUE
                            '******************************************************************************************
                            Call temp_dat_id_m7(New String() {cuenta_evt_call0, part_evt_call.Fields("nom_cuenta").Value.ToString, part_evt_call.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0 _
                                                            , num_part_evt_call0, estacion_evt_call, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                        End If

                    Else
                        ' Same direct hist_dat_id recording as the not-found branch, but with the
                        ' particiones name and description.
                        If idioma = "English" Then

                            Call hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, part_evt_call.Fields("nom_cuenta").Value.ToString, part_evt_call.Fields("particion").Value.ToString _
                         , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})

                        Else

                            Call hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, part_evt_call.Fields("nom_cuenta").Value.ToString, part_evt_call.Fields("particion").Value.ToString _
                        , Format((Now()).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now()).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})

                        End If

                    End If

                    ' rs_estacion_3 is closed first; part_evt_call stays open until its fields
                    ' have been read by the dispatch calls above.
                    rs_estacion_3.Close()

                End If

                ' Closing here ends the non-listed path; no other recordset stays open on normal
                ' exit.
                part_evt_call.Close()

            End If


        Catch ex As Exception
            ' Closes only the recordsets whose State shows them open, since the failure may happen
            ' before any given one was opened.
            Err.Clear()
            ' Tested for Nothing first because it is assigned only on the non-listed path.
            If rs_estacion_3 IsNot Nothing AndAlso rs_estacion_3.State > 0 Then rs_estacion_3.Close()
            If rs_deshabilitada IsNot Nothing Then
                If rs_deshabilitada.State > 0 Then
                    rs_deshabilitada.Close()
                End If
                rs_deshabilitada = Nothing
            End If
            If part_evt_call IsNot Nothing Then
                If part_evt_call.State > 0 Then
                    part_evt_call.Close()
                End If
                part_evt_call = Nothing
            End If
            If rs_estacion IsNot Nothing Then
                If rs_estacion.State > 0 Then
                    rs_estacion.Close()
                End If
                rs_estacion = Nothing
            End If
            ' The logged partition is already padded if the failure happened after the second
            ' step, for example "005" instead of "5".
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try

    End Function

#End Region 'FUNCION PARA TRAMITAR E INGRESAR MOVIMIENTOS

#Region "FUNCION PARA VALIDAR RESTABLECIMIENTO DE NO UTILIZADOS"

    ''' <summary>
    ''' Returns True when the text equals one of seven fixed four-letter codes and False for any
    ''' other text; each If returns at the first match, and the codes are distinct, so their order
    ''' does not change the result.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m7 As String) As Boolean

        Try

            ' A Nothing argument compares as an empty string in VB, so it matches no code and
            ' falls through to False.
            If text_m7 = "ATNR" Then
                Return True
            End If

            If text_m7 = "APNR" Then
                Return True
            End If

            If text_m7 = "CINR" Then
                Return True
            End If

            If text_m7 = "TIEX" Then
                Return True
            End If

            If text_m7 = "CINB" Then
                Return True
            End If

            If text_m7 = "INOP" Then
                Return True
            End If

            If text_m7 = "CIOP" Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Err.Clear()

            Return False

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Converts the value with Convert.ToString, which turns Nothing and DBNull into empty text,
    ''' and doubles each single quote so the result fits inside a quoted SQL literal; for example
    ''' abc'd becomes abc''d.
    ''' </summary>
    Private Function sql_texto_m7(ByVal valor As Object) As String

        Return Replace(Convert.ToString(valor), "'", "''")

    End Function

End Module
