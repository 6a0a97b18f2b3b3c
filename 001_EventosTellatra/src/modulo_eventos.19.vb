' Routes call ID (phone line detection) events for an account and keeps a latest-event row for
' each account partition. event_call finds the account's station in cliente and pads the partition
' number. It hands accounts listed in deshabilitada to cuenta_desh on a new thread. Otherwise it
' sends the event to temp_dat_id_m2 or hist_dat_id, depending on whether the station has a row in
' deshabilita_est, and takes name and partition from particiones when the account is installed
' there. hist_cuenta inserts or updates hist_cuentas by account and partition, skipping the codes
' that val_cuenta_rpt recognizes. All queries go through the shared connection dbs, and each Try
' block closes the recordsets it opened.
Imports System.ServiceProcess
Imports System.Timers

Partial Public Class modulo_eventos


#Region "saber si hay cuenta y codigo"

    ''' <summary>
    ''' Handles one call ID event. The order of the steps matters. The station is resolved first
    ''' because both deshabilita_est queries use it. The partition is padded before the
    ''' deshabilitada hand-off and the particiones match, so both see the padded form. Each lookup
    ''' block absorbs its own exceptions, so a failed station lookup does not stop the later steps.
    ''' </summary>
    Private Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean

        Dim rs_estacion_party As New ADODB.Recordset
        Dim estacion As String
        Dim rs_codigo_call As ADODB.Recordset
        Dim rs_estaciones_call As New ADODB.Recordset
        Dim rs_select_seg As New ADODB.Recordset
        Dim num_part_int As Integer

        Try

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'SELECCIONAMOS EL Nº DE ESTACION DEL EVENTO A PARTIR DE LA CUENTA
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Try

                rs_estacion_party = New ADODB.Recordset
                ' The account is quoted with apostrophes doubled. A missing account, a null or
                ' blank estacion column, or a station number with no row in estaciones each leave
                ' estacion as "0". Later queries then still have a value to match.
                rs_estacion_party.Open("select cuenta,estacion from cliente where cuenta = '" + Replace(cuenta_evt_call0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_estacion_party.EOF = False Then
                    If Not IsDBNull(rs_estacion_party.Fields("estacion").Value) And rs_estacion_party.Fields("estacion").Value.ToString <> "" Then

                        Dim mirs_estacion As New ADODB.Recordset
                        ' The station value is appended without quotes here. The deshabilita_est
                        ' queries further down compare it as a quoted string.
                        mirs_estacion.Open("select * from estaciones where numero = " + rs_estacion_party.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If mirs_estacion.EOF Then
                            estacion = "0"
                        Else
                            estacion = rs_estacion_party.Fields("estacion").Value.ToString
                        End If
                        mirs_estacion.Close()

                    Else

                        estacion = "0"

                    End If
                Else
                    estacion = "0"
                End If


                ' On success the recordset is closed here. The Finally below only drops the
                ' reference.
                If Not rs_estacion_party Is Nothing Then
                    If rs_estacion_party.State > 0 Then rs_estacion_party.Close()
                End If
            Catch ex As Exception
                ' Failures in this block and the other inner blocks are cleared without being
                ' logged, except the installed-account block below, which logs as the outer Catch does.
                Err.Clear()
                If Not rs_estacion_party Is Nothing Then
                    If rs_estacion_party.State > 0 Then rs_estacion_party.Close()
                End If
            Finally
                rs_estacion_party = Nothing
            End Try







            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'SELECCIONAMOS EL CODIGO PARA VER SI ESTA DETECCION TELEFONICA POR CALL ID
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            num_part_int = CInt(num_part_evt_call0)

            ' A partition of 0 is treated as partition 1, so an input of "0" becomes "001". The
            ' CInt above sits outside any inner Try. Non-numeric partition text therefore jumps
            ' straight to the outer Catch, which logs it and skips every remaining step.
            If num_part_int = 0 Then
                num_part_int = 1
            End If

            ' The partition is zero-padded to three digits. 3 gives "003" and 12 gives
            ' "012", and that string is what the particiones lookup must match.
            num_part_evt_call0 = Format(num_part_int, "000")


            Try

                rs_estaciones_call = New ADODB.Recordset
                ' An account listed in deshabilitada is not dispatched here. cuenta_desh gets the
                ' seven event values, with the partition already padded, plus a trailing Nothing.
                ' The method then leaves through salir1 without the particiones lookup.
                rs_estaciones_call.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" + Replace(cuenta_evt_call0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_estaciones_call.EOF = False Then

                    ' thread_evento_m2 is a class member, so each disabled-account event replaces
                    ' the reference to the previous thread.
                    thread_evento_m2 = New System.Threading.Thread(AddressOf cuenta_desh)
                    thread_evento_m2.Start(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, receptor_evt_call0, linea_evt_call0, Nothing})

                    rs_estaciones_call.Close()
                    ' Jumping out of the Try still runs its Finally, so rs_estaciones_call is set
                    ' to Nothing before the method exits.
                    GoTo salir1

                End If


                If Not rs_estaciones_call Is Nothing Then
                    If rs_estaciones_call.State > 0 Then rs_estaciones_call.Close()
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_estaciones_call Is Nothing Then
                    If rs_estaciones_call.State > 0 Then rs_estaciones_call.Close()
                End If
            Finally
                rs_estaciones_call = Nothing
            End Try



            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'SELECCIONAMOS LA CUENTA PARA VER SI TIENE CODIGO DE CALL ID
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Try

                rs_select_seg = New ADODB.Recordset
                ' The partition needs no apostrophe escaping because Format produced only digits
                ' and a possible sign. A matching row marks the account as installed, and its
                ' nom_cuenta and particion fill the event. With no row, the literal not-found text
                ' fills those fields instead.
                rs_select_seg.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" + Replace(cuenta_evt_call0, "'", "''") + "' and num_part = '" + num_part_evt_call0 + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs_select_seg.EOF Then      'Si la cuenta no ha sido instalada se lanza el evento

                    'se trata el evento de CALL ID

                    Try
                        rs_codigo_call = New ADODB.Recordset
                        ' Both branches look up the station in deshabilita_est. With no row, the
                        ' event goes to temp_dat_id_m2. With a row, it is written directly through
                        ' hist_dat_id with the automatic-dispatch description. A station left at
                        ' "0" only matches a deshabilita_est row numbered "0".
                        rs_codigo_call.Open("select * from deshabilita_est where numero = '" + estacion + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs_codigo_call.EOF Then

                            If idioma = "English" Then
                                ' Array order is: account, name, partition name, event type text,
                                ' "3", code with the channel in parentheses, "CALL ID - " plus
                                ' code, padded partition, station, two empty fields, receptor,
                                ' line, an empty field and a trailing Nothing. "3" is used in this
                                ' not-installed branch, and "8" in the installed branch.
                                temp_dat_id_m2(New String() {cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 + " - " + "(" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estacion, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                            Else
                                temp_dat_id_m2(New String() {cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 + " - " + "(" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estacion, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                            End If
                        Else
                            If idioma = "English" Then
                                ' hist_dat_id takes a different order from temp_dat_id_m2. The
                                ' padded partition and code come second and third, and the time
                                ' and date come after the name fields, formatted HH:mm:ss and
                                ' dd/MM/yyyy. Converting Now to UTC and back to local time yields
                                ' the local time again, for example "14:05:09".
                                hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " + codigo_evt_call0, "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                            Else
                                hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " + codigo_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                            End If
                        End If

                        If Not rs_codigo_call Is Nothing Then
                            If rs_codigo_call.State > 0 Then rs_codigo_call.Close()
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If Not rs_codigo_call Is Nothing Then
                            If rs_codigo_call.State > 0 Then rs_codigo_call.Close()
                        End If
                    Finally
                        rs_codigo_call = Nothing
                    End Try
                Else

                    Try
                        rs_codigo_call = New ADODB.Recordset
                        rs_codigo_call.Open("select * from deshabilita_est where numero = '" + estacion + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs_codigo_call.EOF Then
                            'Es decir, la cuenta ha sido instalada y el código se ha activado
                            If idioma = "English" Then
                                ' rs_select_seg is still open at this point because it is closed
                                ' only after this whole If/Else. Its name and partition fields can
                                ' therefore be read here.
                                temp_dat_id_m2(New String() {cuenta_evt_call0, rs_select_seg.Fields("nom_cuenta").Value.ToString, rs_select_seg.Fields("particion").Value.ToString, "DETECTION PHONE", "8", codigo_evt_call0 + " - " + "(" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estacion, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                            Else
                                temp_dat_id_m2(New String() {cuenta_evt_call0, rs_select_seg.Fields("nom_cuenta").Value.ToString, rs_select_seg.Fields("particion").Value.ToString, "DETECCION TELEFONICA", "8", codigo_evt_call0 + " - " + "(" + canal_evt_call0 + ")", "CALL ID - " + codigo_evt_call0, num_part_evt_call0, estacion, "", "", receptor_evt_call0, linea_evt_call0, "", Nothing})
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " + codigo_evt_call0, rs_select_seg.Fields("nom_cuenta").Value.ToString, rs_select_seg.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing})
                            Else
                                hist_dat_id(New String() {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " + codigo_evt_call0, rs_select_seg.Fields("nom_cuenta").Value.ToString, rs_select_seg.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing})
                            End If
                        End If

                        If Not rs_codigo_call Is Nothing Then
                            If rs_codigo_call.State > 0 Then rs_codigo_call.Close()
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        ' This is the only inner block that logs. The log line carries the
                        ' account, the padded partition and the code.
                        errors_log(ex.Message, "Servicio Eventos - Module2.2 - event_call -  " + cuenta_evt_call0 + " num_part: " + num_part_evt_call0 + " codigo: " + codigo_evt_call0)
                        If Not rs_codigo_call Is Nothing Then
                            If rs_codigo_call.State > 0 Then rs_codigo_call.Close()
                        End If
                    Finally
                        rs_codigo_call = Nothing
                    End Try
                End If

                ' The recordset is closed on the normal path. If an exception is thrown, the Catch
                ' below closes it.
                If Not rs_select_seg Is Nothing Then
                    If rs_select_seg.State > 0 Then rs_select_seg.Close()
                End If

            Catch ex As Exception
                Err.Clear()
                If Not rs_select_seg Is Nothing Then
                    If rs_select_seg.State > 0 Then rs_select_seg.Close()
                End If
            Finally
                rs_codigo_call = Nothing
            End Try

        Catch ex As Exception
            ' This Catch is reached by a bad partition number or any other exception that no inner
            ' block caught. It closes whichever recordsets are still open before logging. The
            ' logged partition is the raw input if CInt failed, and the padded form otherwise.
            Err.Clear()
            If Not rs_estaciones_call Is Nothing Then
                If rs_estaciones_call.State > 0 Then rs_estaciones_call.Close()
                rs_estaciones_call = Nothing
            End If
            If Not rs_select_seg Is Nothing Then
                If rs_select_seg.State > 0 Then rs_select_seg.Close()
                rs_select_seg = Nothing
            End If
            If Not rs_estacion_party Is Nothing Then
                If rs_estacion_party.State > 0 Then rs_estacion_party.Close()
                rs_estacion_party = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.2 - event_call -  " + cuenta_evt_call0 + " num_part: " + num_part_evt_call0 + " codigo: " + codigo_evt_call0)

        End Try

' Both the deshabilitada hand-off and normal completion end here.
salir1:

    End Function


#End Region


#Region "comprobar si es un tecnico o real reporting de reconocimiento"
    ''' <summary>
    ''' Returns True only when the text equals one of the seven codes checked below, jumping to
    ''' salir on the first match. Any other text gives False, and so does Nothing, which compares as
    ''' empty. hist_cuenta relies on this list to keep these codes out of hist_cuentas.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m2 As String) As Boolean
        Try
            If text_m2 = "ATNR" Then
                val_cuenta_rpt = True
                GoTo salir
            End If
            If text_m2 = "APNR" Then
                val_cuenta_rpt = True
                GoTo salir
            End If
            If text_m2 = "CINR" Then
                val_cuenta_rpt = True
                GoTo salir
            End If
            If text_m2 = "TIEX" Then
                val_cuenta_rpt = True
                GoTo salir
            End If

            If text_m2 = "CINB" Then
                val_cuenta_rpt = True
                GoTo salir
            End If

            If text_m2 = "INOP" Then
                val_cuenta_rpt = True
                GoTo salir
            End If

            If text_m2 = "CIOP" Then
                val_cuenta_rpt = True
                GoTo salir
            End If

            ' This line is reached only when none of the seven comparisons matched.
            val_cuenta_rpt = False
salir:
        Catch ex As Exception
            Err.Clear()
            val_cuenta_rpt = False
        End Try
    End Function

#End Region

#Region "cambios para historial"
    ''' <summary>
    ''' Keeps a single hist_cuentas row per cuenta_mst and num_part, holding the date, time, name,
    ''' partition, code, type and description of the most recent qualifying event. Returns True when
    ''' the row was written or the code was skipped. Returns False when any database step threw.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String,
    ByVal cuenta_mst_hst_cta0 As String,
    ByVal nom_cuenta_hst_cta0 As String,
    ByVal particion_hst_cta0 As String,
    ByVal num_part_hst_cta0 As String,
    ByVal codigo_hst_cta0 As String,
    ByVal tipo_hst_cta0 As String,
    ByVal descripcion_hst_cta As String) As Boolean

        Dim rs As New ADODB.Recordset
        Try
            ' A code accepted by val_cuenta_rpt leaves the row untouched, yet the function still
            ' returns True.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then

                Try
                    rs = New ADODB.Recordset
                    ' This select only tests whether the row exists; the writes go through
                    ' dbs.Execute. Every value has its apostrophes doubled, so a name such as ab'c
                    ' is stored as ab'c after SQL sent it as ab''c.
                    rs.Open("select cuenta_mst, num_part from hist_cuentas where cuenta_mst = '" + Replace(cuenta_mst_hst_cta0, "'", "''") + "' and num_part = '" + Replace(num_part_hst_cta0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs.EOF = False Then
                        ' The update overwrites every non-key column. Only the latest event's
                        ' details survive, and older ones are lost.
                        dbs.Execute("update hist_cuentas set fecha = '" + Replace(fecha_hst_cta0, "'", "''") + "', hora = '" + Replace(hora_hst_cta0, "'", "''") + "', nom_cuenta = '" + Replace(nom_cuenta_hst_cta0, "'", "''") + "', particion = '" + Replace(particion_hst_cta0, "'", "''") + "', codigo = '" + Replace(codigo_hst_cta0, "'", "''") + "', tipo = '" + Replace(tipo_hst_cta0, "'", "''") + "', descripcion = '" + Replace(descripcion_hst_cta, "'", "''") + "' where cuenta_mst = '" + Replace(cuenta_mst_hst_cta0, "'", "''") + "' and num_part = '" + Replace(num_part_hst_cta0, "'", "''") + "'")
                    Else
                        ' An insert creates the row the first time this account and partition
                        ' combination is seen.
                        dbs.Execute("insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values('" + Replace(fecha_hst_cta0, "'", "''") + "','" + Replace(hora_hst_cta0, "'", "''") + "','" + Replace(cuenta_mst_hst_cta0, "'", "''") + "','" + Replace(nom_cuenta_hst_cta0, "'", "''") + "','" + Replace(num_part_hst_cta0, "'", "''") + "','" + Replace(particion_hst_cta0, "'", "''") + "','" + Replace(codigo_hst_cta0, "'", "''") + "','" + Replace(tipo_hst_cta0, "'", "''") + "','" + Replace(descripcion_hst_cta, "'", "''") + "')")
                    End If

                    If Not rs Is Nothing Then
                        If rs.State > 0 Then rs.Close()
                    End If
                Catch ex As Exception
                    ' A failed update or insert is passed on to the outer Catch, which logs it,
                    ' and the function returns False.
                    Err.Clear()
                    If Not rs Is Nothing Then
                        If rs.State > 0 Then rs.Close()
                    End If
                    ' Finally runs before the outer Catch, so rs is already Nothing when that
                    ' Catch checks it.
                    Throw
                Finally
                    rs = Nothing
                End Try


            End If


            ' This line is reached both after a successful write and when val_cuenta_rpt skipped
            ' the code.
            hist_cuenta = True

        Catch ex As Exception
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            ' The failure is logged twice: first with a short tag, then with the account, name,
            ' partition number, code, partition name and description.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_cuentas")

            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_cuentas -  " + cuenta_mst_hst_cta0 + " - " + nom_cuenta_hst_cta0 + " num_part: " + num_part_hst_cta0 + " codigo: " + codigo_hst_cta0 + " particion:" + particion_hst_cta0 + " descrip: " + descripcion_hst_cta)
        End Try
    End Function
#End Region


End Class
