' Handles incoming call-detection events and records them per account and partition. event_call
' finds the account's station, pads the partition number to three digits and checks the
' deshabilitada table. A disabled account is handed to cuenta_desh on a new thread, which writes a
' history record and may reset the account's autotest row. Any other event is matched against
' particiones and deshabilita_est and sent either to temp_dat_id_m0 or to hist_dat_id_m0, with
' English or Spanish text chosen by idioma. Every query runs on the shared ADO connection dbs, and
' failures go to errors_log.
Imports System.Threading
Imports Microsoft.VisualBasic
Imports ADODB
Imports System.Security.Cryptography
Imports System.IO.Ports


Partial Module Module2

    ''' <summary>
    ''' Module-level reference to the thread started by event_call for disabled accounts; each new
    ''' disabled event overwrites it, so it holds only the most recently started thread while
    ''' earlier ones run on unaffected.
    ''' </summary>
    Dim thread_evento_m0 As Thread
    ''' <summary>
    ''' Runs on its own thread; the argument is the array built in event_call, read by position:
    ''' account, padded partition, code, user/zone, channel, receiver, line. It writes one history
    ''' record with the fixed code 9, then touches the autotest row for the same account and
    ''' partition.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m0 As Object())
        Dim ADOR_m0_desh As Recordset
        Dim ADOR_desh As Recordset
        Dim cuenta_desh_m0 = array_desh_m0(0)
        Dim num_part_m0_desh = array_desh_m0(1)
        Dim codigo_m0_desh = array_desh_m0(2)
        Dim us_zn_m0_desh = array_desh_m0(3)
        Dim canal_m0_desh = array_desh_m0(4)
        Dim receptor_m0_desh = array_desh_m0(5)
        Dim linea_m0_desh = array_desh_m0(6)

        ADOR_m0_desh = New Recordset
        ADOR_desh = New Recordset
        ' The outer Try guards two independent inner blocks, so a failure in the partition lookup
        ' is logged and the autotest step still runs afterwards.
        Try
            Try
                ' Quotes in the account are doubled for the SQL literal; num_part is compared as
                ' text, so it must be in the padded form event_call produces, e.g. "001".
                ADOR_m0_desh.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(cuenta_desh_m0), "'", "''") & "' and num_part = '" & num_part_m0_desh & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' A matching partition row supplies the account name and partition label; without
                ' one, both slots get a "not found" placeholder instead, and every other field
                ' stays the same.
                If ADOR_m0_desh.EOF = False Then
                    If idioma = "English" Then
                        ' Dim arr(13) gives 14 slots, of which 0 to 12 are filled: account,
                        ' partition, code, event text twice (3 and 5), code 9, name, partition
                        ' label, time, date, dispatcher text, receiver and line; slot 13 stays
                        ' Nothing.
                        Dim arr(13) As String
                        arr(0) = cuenta_desh_m0
                        arr(1) = num_part_m0_desh
                        arr(2) = codigo_m0_desh
                        arr(3) = "ACCOUNT DISABLED"
                        arr(4) = "9"
                        arr(5) = "ACCOUNT DISABLED"
                        arr(6) = ADOR_m0_desh.Fields("nom_cuenta").Value.ToString
                        arr(7) = ADOR_m0_desh.Fields("particion").Value.ToString
                        ' Converting to UTC and back yields the current local time; time is
                        ' formatted HH:mm:ss and the date dd/MM/yyyy, the same formats the
                        ' autotest update below writes.
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Automatic Dispatch System"
                        arr(11) = receptor_m0_desh
                        arr(12) = linea_m0_desh
                        hist_dat_id_m0(arr)
                    Else
                        Dim arr(13) As String
                        arr(0) = cuenta_desh_m0
                        arr(1) = num_part_m0_desh
                        arr(2) = codigo_m0_desh
                        arr(3) = "CUENTA DESHABILITADA"
                        arr(4) = "9"
                        arr(5) = "CUENTA DESHABILITADA"
                        arr(6) = ADOR_m0_desh.Fields("nom_cuenta").Value.ToString
                        arr(7) = ADOR_m0_desh.Fields("particion").Value.ToString
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Despacho Automático del Sistema"
                        arr(11) = receptor_m0_desh
                        arr(12) = linea_m0_desh
                        hist_dat_id_m0(arr)
                    End If
                Else
                    If idioma = "English" Then
                        Dim arr(13) As String
                        arr(0) = cuenta_desh_m0
                        arr(1) = num_part_m0_desh
                        arr(2) = codigo_m0_desh
                        arr(3) = "ACCOUNT DISABLED"
                        arr(4) = "9"
                        arr(5) = "ACCOUNT DISABLED"
                        arr(6) = "NO FOUND"
                        arr(7) = "NO FOUND"
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Automatic Dispatch System"
                        arr(11) = receptor_m0_desh
                        arr(12) = linea_m0_desh
                        hist_dat_id_m0(arr)
                    Else
                        Dim arr(13) As String
                        arr(0) = cuenta_desh_m0
                        arr(1) = num_part_m0_desh
                        arr(2) = codigo_m0_desh
                        arr(3) = "CUENTA DESHABILITADA"
                        arr(4) = "9"
                        arr(5) = "CUENTA DESHABILITADA"
                        arr(6) = "NO ENCONTRADO"
                        arr(7) = "NO ENCONTRADO"
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Despacho Automático del Sistema"
                        arr(11) = receptor_m0_desh
                        arr(12) = linea_m0_desh
                        hist_dat_id_m0(arr)
                    End If
                End If
                ' The recordset is closed and released before the autotest query so only one is
                ' open at a time on this thread.
                ADOR_m0_desh.Close()
                ADOR_m0_desh = Nothing

            Catch ex As Exception
                ' Err.Clear resets the legacy Err object; the failure is written both to
                ' errors_log, with account, partition and code, and to the Windows event log.
                Err.Clear()
                If ADOR_m0_desh IsNot Nothing AndAlso ADOR_m0_desh.State > 0 Then ADOR_m0_desh.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - particiones cuenta_desh -  " & cuenta_desh_m0 & " num_part: " & num_part_m0_desh & " codigo: " & codigo_m0_desh)
                eventlog_control.WriteEntry("Module2.0 - particiones cuenta_desh " & codigo_m0_desh)
            End Try
            Try
                ' Looks up the account's autotest row by the same account and padded partition
                ' used for the partition query.
                ADOR_desh.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(cuenta_desh_m0), "'", "''") & "' and num_part = '" & num_part_m0_desh & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If ADOR_desh.EOF = False Then
                    ' The update runs only when sincronico is not null and its text is "False", as
                    ' a Boolean column prints; rows with True or null are left unchanged.
                    If IsDBNull(ADOR_desh.Fields("sincronico").Value) = False Then
                        If ADOR_desh.Fields("sincronico").Value.ToString = "False" Then
                            ' Resets temp1 to '0' and stamps hor_ini and fecha with the current
                            ' local time and date, restarting that row's timing from this event.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(cuenta_desh_m0), "'", "''") & "' and num_part = '" & num_part_m0_desh & "'")
                        End If

                    End If
                End If
                ADOR_desh.Close()
                ADOR_desh = Nothing
            Catch ex As Exception
                Err.Clear()
                If ADOR_desh IsNot Nothing AndAlso ADOR_desh.State > 0 Then ADOR_desh.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - autotest cuenta_desh -  " & cuenta_desh_m0 & " num_part: " & num_part_m0_desh & " codigo: " & codigo_m0_desh)
                eventlog_control.WriteEntry("Module2.0 - autotest cuenta_desh " & codigo_m0_desh)
            End Try
        Catch ex As Exception
            Err.Clear()
            If ADOR_m0_desh IsNot Nothing Then
                If ADOR_m0_desh.State > 0 Then
                    ADOR_m0_desh.Close()
                End If
                ADOR_m0_desh = Nothing
            End If
            If ADOR_desh IsNot Nothing Then
                If ADOR_desh.State > 0 Then
                    ADOR_desh.Close()
                End If
                ADOR_desh = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - cuenta_desh -  " & cuenta_desh_m0 & " num_part: " & num_part_m0_desh & " codigo: " & codigo_m0_desh)
            eventlog_control.WriteEntry("Module2.0 - cuenta_desh " & codigo_m0_desh)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for one call event. Order matters: station lookup, partition normalisation,
    ''' disabled-account check (which exits early), then partition and station-disable lookups that
    ''' pick the output routine and the event code, 3 for an unknown partition and 8 for a known
    ''' one.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim estab_call_m0 As String
        Dim num_part_evt_call0_int As Integer
        Dim ADOR_estab_call_m0 As Recordset
        Dim ADOR_desh_estab_call_m0 As Recordset
        Dim ADOR_evt_call0 As Recordset
        Dim ADOR_desh_tst As Recordset = Nothing
        ADOR_estab_call_m0 = New Recordset
        ADOR_desh_estab_call_m0 = New Recordset
        ADOR_evt_call0 = New Recordset

        Try
            ' The station number comes from cliente.estacion and is kept only if estaciones has a
            ' row with that number; a missing client, an empty or null station, or an unknown
            ' station all give "0".
            ADOR_estab_call_m0.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If ADOR_estab_call_m0.EOF = False Then
                If IsDBNull(ADOR_estab_call_m0.Fields("estacion").Value) = False And ADOR_estab_call_m0.Fields("estacion").Value.ToString <> "" Then
                    Dim ADOR_estab_call_m0_test As New Recordset
                    ' The station value is concatenated without quotes, so estaciones.numero is
                    ' compared as a number here.
                    ADOR_estab_call_m0_test.Open("select * from estaciones where numero = " & ADOR_estab_call_m0.Fields("estacion").Value.ToString, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If ADOR_estab_call_m0_test.EOF = False Then
                        estab_call_m0 = ADOR_estab_call_m0.Fields("estacion").Value.ToString
                    Else
                        estab_call_m0 = "0"
                    End If
                    ADOR_estab_call_m0_test.Close()
                Else
                    estab_call_m0 = "0"
                End If

            Else
                estab_call_m0 = "0"
            End If

            ADOR_estab_call_m0.Close()

            ' CInt throws on non-numeric text, which lands in the Catch and is logged. Partition 0
            ' is treated as 1, then padded to three digits: "0" gives "001", "12" gives "012", and
            ' values over 999 keep all their digits.
            num_part_evt_call0_int = CInt(num_part_evt_call0)
            If num_part_evt_call0_int = 0 Then
                num_part_evt_call0_int = 1
            End If
            num_part_evt_call0 = Format(num_part_evt_call0_int, "000")

            ' Any row in deshabilitada for the account diverts the event: it is handed to
            ' cuenta_desh on a new thread and the function returns without looking up the
            ' partition or the station.
            ADOR_desh_estab_call_m0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If ADOR_desh_estab_call_m0.EOF = False Then
                ' Dim arr(7) gives eight slots; 0 to 6 carry the padded partition and the raw
                ' event fields in the order cuenta_desh reads them.
                Dim arr(7) As String
                arr(0) = cuenta_evt_call0
                arr(1) = num_part_evt_call0
                arr(2) = codigo_evt_call0
                arr(3) = us_zn_evt_call0
                arr(4) = canal_evt_call0
                arr(5) = receptor_evt_call0
                arr(6) = linea_evt_call0
                thread_evento_m0 = New Thread(AddressOf cuenta_desh)
                thread_evento_m0.Start(arr)
                ADOR_desh_estab_call_m0.Close()
                Exit Function
            End If
            ADOR_desh_estab_call_m0.Close()

            ' Selects only the columns the branches below read, nom_cuenta and particion; this
            ' recordset stays open until all branches have finished with it.
            ADOR_evt_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "' and num_part = '" & num_part_evt_call0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' No matching partition means placeholders instead of the account name and label, plus
            ' event code 3; a match uses the row's values and code 8.
            If ADOR_evt_call0.EOF = True Then

                ADOR_desh_tst = New Recordset
                ' deshabilita_est is keyed by station number as text, including "0" when no
                ' station was resolved. No row sends the event to temp_dat_id_m0; a row records it
                ' straight to history through hist_dat_id_m0 with the automatic dispatch text.
                ADOR_desh_tst.Open("select * from deshabilita_est where numero = '" & estab_call_m0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If ADOR_desh_tst.EOF = True Then
                    If idioma = "English" Then
                        ' This layout differs from the history one: 0 account, 1 name, 2 partition
                        ' label, 3 event text, 4 code, 5 "code - (channel)", 6 "CALL ID - code", 7
                        ' padded partition, 8 station, 11 receiver, 12 line; 9, 10 and 13 are
                        ' empty and slot 14 stays Nothing.
                        Dim arr(14) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = "NO FOUND"
                        arr(2) = "NO FOUND"
                        arr(3) = "DETECTION PHONE"
                        arr(4) = "3"
                        arr(5) = codigo_evt_call0 & " - (" & canal_evt_call0 & ")"
                        arr(6) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(7) = num_part_evt_call0
                        arr(8) = estab_call_m0
                        arr(9) = ""
                        arr(10) = ""
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        arr(13) = ""
                        temp_dat_id_m0(arr)
                    Else
                        Dim arr(14) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = "NO ENCONTRADO"
                        arr(2) = "NO ENCONTRADO"
                        arr(3) = "DETECCION TELEFONICA"
                        arr(4) = "3"
                        arr(5) = codigo_evt_call0 & " - (" & canal_evt_call0 & ")"
                        arr(6) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(7) = num_part_evt_call0
                        arr(8) = estab_call_m0
                        arr(9) = ""
                        arr(10) = ""
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        arr(13) = ""
                        temp_dat_id_m0(arr)
                    End If

                Else
                    If idioma = "English" Then
                        ' Same 14-slot history layout as cuenta_desh, with code 3 and the call ID
                        ' as the event description in slot 5.
                        Dim arr(13) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = num_part_evt_call0
                        arr(2) = codigo_evt_call0
                        arr(3) = "DETECTION PHONE"
                        arr(4) = "3"
                        arr(5) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(6) = "NO FOUND"
                        arr(7) = "NO FOUND"
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        hist_dat_id_m0(arr)
                    Else
                        Dim arr(13) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = num_part_evt_call0
                        arr(2) = codigo_evt_call0
                        arr(3) = "DETECCION TELEFONICA"
                        arr(4) = "3"
                        arr(5) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(6) = "NO ENCONTRADO"
                        arr(7) = "NO ENCONTRADO"
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        hist_dat_id_m0(arr)
                    End If

                End If
                ' The station recordset is closed here; the partition recordset stays open until
                ' after the branch.
                ADOR_desh_tst.Close()
            Else
                ADOR_desh_tst = New Recordset
                ADOR_desh_tst.Open("select * from deshabilita_est where numero = '" & estab_call_m0 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If ADOR_desh_tst.EOF = True Then
                    If idioma = "English" Then
                        Dim arr(14) As String
                        arr(0) = cuenta_evt_call0
                        ' Name and partition label are read from the still-open partition row; a
                        ' null column becomes an empty string through ToString.
                        arr(1) = ADOR_evt_call0.Fields("nom_cuenta").Value.ToString
                        arr(2) = ADOR_evt_call0.Fields("particion").Value.ToString
                        arr(3) = "DETECTION PHONE"
                        arr(4) = "8"
                        arr(5) = codigo_evt_call0 & " - (" & canal_evt_call0 & ")"
                        arr(6) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(7) = num_part_evt_call0
                        arr(8) = estab_call_m0
                        arr(9) = ""
                        arr(10) = ""
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        arr(13) = ""
                        temp_dat_id_m0(arr)
                    Else
                        Dim arr(14) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = ADOR_evt_call0.Fields("nom_cuenta").Value.ToString
                        arr(2) = ADOR_evt_call0.Fields("particion").Value.ToString
                        arr(3) = "DETECCION TELEFONICA"
                        arr(4) = "8"
                        arr(5) = codigo_evt_call0 & " - (" & canal_evt_call0 & ")"
                        arr(6) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(7) = num_part_evt_call0
                        arr(8) = estab_call_m0
                        arr(9) = ""
                        arr(10) = ""
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        arr(13) = ""
                        temp_dat_id_m0(arr)
                    End If

                Else
                    If idioma = "English" Then
                        ' Known-partition history record: like the unknown case but with code 8
                        ' and the real name and label in slots 6 and 7.
                        Dim arr(13) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = num_part_evt_call0
                        arr(2) = codigo_evt_call0
                        arr(3) = "DETECTION PHONE"
                        arr(4) = "8"
                        arr(5) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(6) = ADOR_evt_call0.Fields("nom_cuenta").Value.ToString
                        arr(7) = ADOR_evt_call0.Fields("particion").Value.ToString
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        hist_dat_id_m0(arr)
                    Else
                        Dim arr(13) As String
                        arr(0) = cuenta_evt_call0
                        arr(1) = num_part_evt_call0
                        arr(2) = codigo_evt_call0
                        arr(3) = "DETECCION TELEFONICA"
                        arr(4) = "8"
                        arr(5) = "CALL ID - " & CStr(codigo_evt_call0)
                        arr(6) = ADOR_evt_call0.Fields("nom_cuenta").Value.ToString
                        arr(7) = ADOR_evt_call0.Fields("particion").Value.ToString
                        arr(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        arr(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        arr(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        arr(11) = receptor_evt_call0
                        arr(12) = linea_evt_call0
                        hist_dat_id_m0(arr)
                    End If
                End If
                ADOR_desh_tst.Close()
            End If
            ' Closed only after every branch that reads its fields has run.
            ADOR_evt_call0.Close()
        Catch ex As Exception
            ' Closes whichever recordsets were left open at the point of failure before logging;
            ' the partition number in the log message is padded only if the failure came after
            ' normalisation.
            Err.Clear()
            If ADOR_desh_tst IsNot Nothing AndAlso ADOR_desh_tst.State > 0 Then ADOR_desh_tst.Close()
            If ADOR_desh_estab_call_m0 IsNot Nothing Then
                If ADOR_desh_estab_call_m0.State > 0 Then
                    ADOR_desh_estab_call_m0.Close()
                End If
                ADOR_desh_estab_call_m0 = Nothing
            End If
            If ADOR_evt_call0 IsNot Nothing Then
                If ADOR_evt_call0.State > 0 Then
                    ADOR_evt_call0.Close()
                End If
                ADOR_evt_call0 = Nothing
            End If
            If ADOR_estab_call_m0 IsNot Nothing Then
                If ADOR_estab_call_m0.State > 0 Then
                    ADOR_estab_call_m0.Close()
                End If
                ADOR_estab_call_m0 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try

    End Function


    ''' <summary>
    ''' Returns True only for an exact, case-sensitive match with one of seven four-letter codes
    ''' (ATNR, APNR, CINR, TIEX, CINB, INOP, CIOP). Any other text, and Nothing, gives False, and an
    ''' error in the comparison also gives False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m0 As String) As Boolean
        Try
            If text_m0 = "ATNR" Then
                Return True
            End If
            If text_m0 = "APNR" Then
                Return True
            End If
            If text_m0 = "CINR" Then
                Return True
            End If
            If text_m0 = "TIEX" Then
                Return True
            End If
            If text_m0 = "CINB" Then
                Return True
            End If

            If text_m0 = "INOP" Then
                Return True
            End If

            If text_m0 = "CIOP" Then
                Return True
            End If
            ' Falls through to False once none of the seven codes matched.
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try

    End Function


End Module
