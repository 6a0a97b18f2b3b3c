Imports ADODB
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports System.Threading

Partial Module Module2_1

    ''' <summary>
    ''' Screens a telephone-detection event and routes it. event_call first resolves the account's
    ''' station and normalises the partition number. For accounts listed in deshabilitada it stops
    ''' early and hands the work to cuenta_desh on a background thread. Otherwise it files the event
    ''' as pending through temp_dat_id_m1, or straight to history through hist_dat_id, depending on
    ''' whether the station appears in deshabilita_est. Every query goes through comando_m2_1 over
    ''' the shared connection dbs. thread_evento_m1 holds only the most recently started cuenta_desh
    ''' thread; each disabled event replaces it while earlier threads keep running.
    ''' </summary>
    Dim thread_evento_m1 As Threading.Thread

    ''' <summary>
    ''' Builds a command whose parameters fill the ? placeholders by position, so values must be
    ''' passed in the same order the placeholders appear in sql_m2_1. Integers become 4-byte
    ''' adInteger parameters; everything else, including numbers held as strings, is sent as text.
    ''' </summary>
    Private Function comando_m2_1(ByVal sql_m2_1 As String, ByVal ParamArray valores_m2_1() As Object) As ADODB.Command
        Dim cmd_m2_1 As New ADODB.Command
        cmd_m2_1.ActiveConnection = dbs
        cmd_m2_1.CommandText = sql_m2_1
        For Each valor_m2_1 As Object In valores_m2_1
            If TypeOf valor_m2_1 Is Integer Then
                cmd_m2_1.Parameters.Append(cmd_m2_1.CreateParameter("", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 4, valor_m2_1))
            Else
                ' Nothing becomes an empty string, and the declared size is kept at least 1 so an
                ' empty value still has a nonzero length; for example "ABC" gets size 3 and ""
                ' gets size 1.
                Dim texto_m2_1 As String = If(valor_m2_1 Is Nothing, "", valor_m2_1.ToString)
                cmd_m2_1.Parameters.Append(cmd_m2_1.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto_m2_1.Length, 1), texto_m2_1))
            End If
        Next
        Return cmd_m2_1
    End Function

    ''' <summary>
    ''' Runs on its own thread and receives the array event_call builds, reading the values stored
    ''' at indices 0 to 6. The history write and the autotest reset have separate handlers, so a
    ''' failed partition lookup is logged and the autotest reset is still attempted.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m1() As Object)

        Dim cuenta As Object = array_desh_m1(0)
        Dim particion As Object = array_desh_m1(1)
        Dim cod_rx As Object = array_desh_m1(2)
        Dim cod_evt As Object = array_desh_m1(3)
        Dim eve_desc As Object = array_desh_m1(4)
        Dim receptor_rx As Object = array_desh_m1(5)
        Dim linea_rx As Object = array_desh_m1(6)
        Dim rs_evt_ As New ADODB.Recordset
        Dim auto_evt As New ADODB.Recordset

        Try
            Try
                ' The partition row is used only to fetch the account and partition names for the
                ' history record; when no row matches, the record is still written with not-found
                ' placeholders instead.
                rs_evt_.Open(comando_m2_1("select * from particiones where cuenta_mst = ? and num_part = ?", cuenta, particion), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rs_evt_.EOF Then
                    ' Any idioma value other than "English" produces the Spanish labels; the same
                    ' rule applies to every language branch in this module.
                    If idioma = "English" Then
                        hist_dat_id(cuenta, particion, cod_rx, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_evt_.Fields("nom_cuenta").Value.ToString, rs_evt_.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_rx, linea_rx, Nothing)
                    Else
                        hist_dat_id(cuenta, particion, cod_rx, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_evt_.Fields("nom_cuenta").Value.ToString, rs_evt_.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_rx, linea_rx, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(cuenta, particion, cod_rx, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", receptor_rx, linea_rx, Nothing)
                    Else
                        hist_dat_id(cuenta, particion, cod_rx, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor_rx, linea_rx, Nothing)
                    End If
                End If
                ' Closing and setting to Nothing here lets the outer handler skip recordsets
                ' already released, since it checks for Nothing and for an open State first.
                rs_evt_.Close()
                rs_evt_ = Nothing
            Catch ex As Exception
                Err.Clear()
                If Not rs_evt_ Is Nothing Then
                    If rs_evt_.State > 0 Then
                        rs_evt_.Close()
                    End If
                    rs_evt_ = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - particiones cuenta_desh -  " & cuenta & " num_part: " & particion & " codigo: " & cod_rx)
                eventlog_control.WriteEntry("Module2.1 - particiones cuenta_desh " & cod_rx)
            End Try

            Try
                auto_evt.Open(comando_m2_1("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta, particion), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not auto_evt.EOF Then
                    ' The reset happens only when sincronico is present and renders as "False"; a
                    ' null or any other value leaves the autotest row untouched.
                    If IsDBNull(auto_evt.Fields("sincronico").Value) = False Then
                        If auto_evt.Fields("sincronico").Value.ToString = "False" Then
                            ' Sets temp1 to '0' and stamps hor_ini and fecha with the current
                            ' time, in the same HH:mm:ss and dd/MM/yyyy formats used for history
                            ' records; the argument order must match the four placeholders.
                            comando_m2_1("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta, particion).Execute()
                        End If
                    End If
                End If
                auto_evt.Close()
                auto_evt = Nothing
            Catch ex As Exception
                Err.Clear()
                If Not auto_evt Is Nothing AndAlso auto_evt.State > 0 Then auto_evt.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - autotest cuenta_desh -  " & cuenta & " num_part: " & particion & " codigo: " & cod_rx)
                eventlog_control.WriteEntry("Module2.1 - autotest cuenta_desh " & cod_rx)
            End Try
        Catch ex As Exception
            Err.Clear()
            ' State greater than zero means the recordset is still open, so only open recordsets
            ' are closed before the error is logged.
            If Not rs_evt_ Is Nothing Then
                If rs_evt_.State > 0 Then
                    rs_evt_.Close()
                End If
                rs_evt_ = Nothing
            End If
            If Not auto_evt Is Nothing Then
                If auto_evt.State > 0 Then
                    auto_evt.Close()
                End If
                auto_evt = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - cuenta_desh -  " & cuenta & " num_part: " & particion & " codigo: " & cod_rx)
            eventlog_control.WriteEntry("Module2.1 - cuenta_desh " & cod_rx)
        End Try
    End Sub


    ''' <summary>
    ''' Handles one detection event and writes at most one record for it synchronously, or none when
    ''' the account is disabled and the work passes to cuenta_desh. Failures anywhere are logged and
    ''' swallowed, so callers never receive an exception.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean

        Dim testr_call1 As New ADODB.Recordset
        Dim deshabilitada_call1 As New ADODB.Recordset
        Dim particiones_call1 As New ADODB.Recordset
        Dim estacion_call1 As String
        Dim part_evt_call As Integer
        Dim r_dh_m1 As ADODB.Recordset = Nothing

        Try

            ' Resolves the station. It is kept only when the client row exists, its estacion is
            ' non-empty and a matching row exists in estaciones; otherwise "0" is used, and that
            ' value later drives the deshabilita_est lookup.
            testr_call1.Open(comando_m2_1("select cuenta,estacion from cliente where cuenta = ?", cuenta_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If testr_call1.EOF = False Then
                If IsDBNull(testr_call1.Fields("estacion").Value) = False And testr_call1.Fields("estacion").Value.ToString <> "" Then
                    Dim rstest_phone_m1_ As New ADODB.Recordset
                    ' CInt makes a non-numeric estacion value raise here, which ends in the catch
                    ' block with nothing filed for the event.
                    rstest_phone_m1_.Open(comando_m2_1("select * from estaciones where numero = ?", CInt(testr_call1.Fields("estacion").Value)), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rstest_phone_m1_.EOF = True Then
                        estacion_call1 = "0"
                    Else
                        estacion_call1 = testr_call1.Fields("estacion").Value.ToString
                    End If
                    rstest_phone_m1_.Close()
                Else
                    estacion_call1 = "0"
                End If
            Else
                estacion_call1 = "0"
            End If
            testr_call1.Close()

            ' Partition 0 is treated as 1 before it is zero-padded to three digits, so "0" becomes "001" and "3"
            ' becomes "003". The reformatted value is what every later query and record uses.
            part_evt_call = CInt(num_part_evt_call0)
            If part_evt_call = 0 Then
                part_evt_call = 1
            End If
            num_part_evt_call0 = Format(part_evt_call, "000")
            ' Checked before the partition lookup so that disabled accounts never reach the
            ' pending or history paths below; the account alone decides, whatever the partition.
            deshabilitada_call1.Open(comando_m2_1("select cuenta_mst from deshabilitada where cuenta_mst = ?", cuenta_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If deshabilitada_call1.EOF = False Then
                ' Index 7 is left as Nothing; cuenta_desh reads only indices 0 to 6.
                Dim array_desh_m1(7) As String
                array_desh_m1(0) = cuenta_evt_call0
                array_desh_m1(1) = num_part_evt_call0
                array_desh_m1(2) = codigo_evt_call0
                array_desh_m1(3) = us_zn_evt_call0
                array_desh_m1(4) = canal_evt_call0
                array_desh_m1(5) = receptor_evt_call0
                array_desh_m1(6) = linea_evt_call0

                ' The thread is started and not joined, so event_call returns before the
                ' disabled-account history record and autotest reset are written.
                thread_evento_m1 = New Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m1.Start(array_desh_m1)
                deshabilitada_call1.Close()
                Exit Function
            End If
            deshabilitada_call1.Close()

            particiones_call1.Open(comando_m2_1("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst = ? and num_part = ?", cuenta_evt_call0, num_part_evt_call0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' With no partition row, the record is filed with not-found names and passes "3". The
            ' branch below instead passes "8" together with the real names from the row.
            If particiones_call1.EOF Then
                r_dh_m1 = New ADODB.Recordset
                ' estacion_call1 is a string, so comando_m2_1 binds it as text rather than as an
                ' integer. A matching row sends the event straight to history; no row leaves it
                ' pending through temp_dat_id_m1.
                r_dh_m1.Open(comando_m2_1("select * from deshabilita_est where numero = ?", estacion_call1), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)


                If r_dh_m1.EOF = True Then
                    If idioma = "English" Then
                        temp_dat_id_m1(cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call1, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    Else
                        temp_dat_id_m1(cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call1, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    End If

                Else
                    If idioma = "English" Then
                        ' Goes straight to history. The dispatch text records that no procedure
                        ' was selected, and the current time and date are stamped in place of any
                        ' operator action.
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)

                    Else
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                    End If
                End If
                r_dh_m1.Close()

            Else

                r_dh_m1 = New ADODB.Recordset
                r_dh_m1.Open(comando_m2_1("select * from deshabilita_est where numero = ?", estacion_call1), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)


                If r_dh_m1.EOF = True Then
                    If idioma = "English" Then
                        ' Reads the names from the open particiones_call1 row, so that recordset
                        ' must stay open until this branch finishes; it is closed only after the
                        ' If block.
                        temp_dat_id_m1(cuenta_evt_call0, particiones_call1.Fields("nom_cuenta").Value.ToString, particiones_call1.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call1, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    Else
                        temp_dat_id_m1(cuenta_evt_call0, particiones_call1.Fields("nom_cuenta").Value.ToString, particiones_call1.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_call1, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing)
                    End If

                Else
                    If idioma = "English" Then
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, particiones_call1.Fields("nom_cuenta").Value.ToString, particiones_call1.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing)

                    Else
                        hist_dat_id(cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, particiones_call1.Fields("nom_cuenta").Value.ToString, particiones_call1.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing)
                    End If
                End If
                r_dh_m1.Close()

            End If
            particiones_call1.Close()

        Catch ex As Exception
            Err.Clear()
            ' Each recordset is closed only if it is still open, then released, before the error
            ' is logged with the account, partition and code.
            If Not r_dh_m1 Is Nothing Then
                If r_dh_m1.State > 0 Then
                    r_dh_m1.Close()
                End If
                r_dh_m1 = Nothing
            End If
            If Not deshabilitada_call1 Is Nothing Then
                If deshabilitada_call1.State > 0 Then
                    deshabilitada_call1.Close()
                End If
                deshabilitada_call1 = Nothing
            End If
            If Not particiones_call1 Is Nothing Then
                If particiones_call1.State > 0 Then
                    particiones_call1.Close()
                End If
                particiones_call1 = Nothing
            End If

            If Not testr_call1 Is Nothing Then
                If testr_call1.State > 0 Then
                    testr_call1.Close()
                End If
                testr_call1 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
            GoTo salir
        End Try
salir:
    End Function

    ''' <summary>
    ''' Returns True only for the seven exact four-letter codes below, compared as whole strings;
    ''' any other value, including an empty string or Nothing, yields False.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m1 As String) As Boolean

        Try

            If text_m1 = "ATNR" Then
                val_cuenta_rpt = True
                Exit Function
            ElseIf text_m1 = "APNR" Then
                val_cuenta_rpt = True
                Exit Function
            ElseIf text_m1 = "CINR" Then
                val_cuenta_rpt = True
                Exit Function
            ElseIf text_m1 = "TIEX" Then
                val_cuenta_rpt = True
                Exit Function
            ElseIf text_m1 = "CINB" Then
                val_cuenta_rpt = True
                Exit Function
            ElseIf text_m1 = "INOP" Then
                val_cuenta_rpt = True
                Exit Function
            ElseIf text_m1 = "CIOP" Then
                val_cuenta_rpt = True
                Exit Function
            Else
                val_cuenta_rpt = False
            End If


        Catch ex As Exception
            Err.Clear()
            val_cuenta_rpt = False
            GoTo salir
        End Try
salir:
    End Function


End Module
