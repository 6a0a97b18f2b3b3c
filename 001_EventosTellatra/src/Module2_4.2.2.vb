' Stores GPS alarm events in a history table and supports that with small text and lookup helpers.
' hist_dat_gps unpacks a 15-slot object array and reformats its date and time. It then hands the
' event to hist_cuenta and ensures the hst_gps schema and its historia table exist on dbc_log_m4
' before inserting one row. Every free-text value is passed through sql_txt_m4 before being
' spliced into SQL. A second helper turns numeric event fields into a readable suffix, and
' verifica_camera_ip_m4 copies a matching camera row into pop_up_cam at most once and returns that
' row's id, or "0".
Imports System.Globalization

Partial Module Module2_4

    ''' <summary>
    ''' Converts day/month/year text with slashes into year-month-day with hyphens, using the
    ''' invariant culture on both sides so the server's regional settings never change the result.
    ''' Input not in exactly dd/MM/yyyy form makes ParseExact throw, and the exception reaches the
    ''' caller.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m4 As String) As String

        Dim fechaho As String
        Dim fech_f As DateTime
        fech_f = DateTime.ParseExact(fecha_m4, "dd/MM/yyyy", CultureInfo.InvariantCulture)
        fechaho = fech_f.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        fecha_format = fechaho

    End Function

    ''' <summary>
    ''' Nothing and DBNull both become an empty string. Otherwise each backslash and each single
    ''' quote is doubled, so "it's" becomes "it''s" and "a\b" becomes "a\\b".
    ''' </summary>
    Private Function sql_txt_m4(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return CStr(valor).Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Slots 0 to 14 of the array are read by position before the Try, so an array with fewer than
    ''' 15 items throws to the caller. The result stays False unless the insert itself succeeds.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m4() As Object) As Boolean

        Dim cuenta_mst As Object = array_hist_dat_gps_m4(0)

        Dim num_part As Object = array_hist_dat_gps_m4(1)
        Dim nombre As Object = array_hist_dat_gps_m4(2)
        Dim particion As Object = array_hist_dat_gps_m4(3)

        Dim hora_d As Object = array_hist_dat_gps_m4(4)
        Dim fecha_d As Object = array_hist_dat_gps_m4(5)

        Dim latitud As Object = array_hist_dat_gps_m4(6)
        Dim longitud As Object = array_hist_dat_gps_m4(7)

        Dim cod_evento As Object = array_hist_dat_gps_m4(8)
        Dim tipo_evento As Object = array_hist_dat_gps_m4(9)
        Dim descrip_evento As Object = array_hist_dat_gps_m4(10)

        Dim tipo_us As Object = array_hist_dat_gps_m4(11)

        Dim receptor As Object = array_hist_dat_gps_m4(12)
        Dim linea As Object = array_hist_dat_gps_m4(13)

        Dim id_disp As Object = array_hist_dat_gps_m4(14)


        Dim fechpr As String
        Dim horapr As String

        Dim dbc_log_m4 As New ADODB.Connection

        Try
            ' A date or time that cannot be parsed jumps to the outer Catch. The event is logged,
            ' the connection is released and nothing is stored, and hist_cuenta is not called.
            fechpr = fecha_format(fecha_d)
            ' DateTime.Parse reads the time with the current culture, and the pattern writes it
            ' back as 24-hour text, so "3:07:09 PM" becomes "15:07:09".
            horapr = Format(DateTime.Parse(hora_d), "HH:mm:ss")


            ' hist_cuenta receives the account exactly as it arrived, because the reassignment
            ' through val_cuenta_id happens only afterwards.
            hist_cuenta(fechpr, horapr, cuenta_mst, nombre, particion, num_part, cod_evento, tipo_evento, descrip_evento)

            ' From here on the insert and every error message use the value returned by
            ' val_cuenta_id, not the original account.
            cuenta_mst = val_cuenta_id(cuenta_mst)

            Dim db_log_m4 As String = "hst_gps"
            Dim vrf_dbs_m4 As ADODB.Recordset
            ' Each pass checks for the schema through base_ver. A pass that throws closes or drops
            ' base_ver, calls base_datver and starts again, and the loop ends only when a pass
            ' completes without an exception.
            Do
                vrf_dbs_m4 = New ADODB.Recordset
                Try
                    ' An empty result (EOF) means the schema is absent and has to be created
                    ' before dbc_log_m4 can be loaded against it.
                    vrf_dbs_m4.Open("select schema_name from schemata WHERE schema_name = '" & db_log_m4 & "'", base_ver)
                    If vrf_dbs_m4.EOF Then
                        ' If crear_basdat returns False, carga_db is never called for this event,
                        ' so the later Execute calls on dbc_log_m4 throw and are logged by their
                        ' own Catch blocks.
                        If crear_basdat(base_ver, db_log_m4) = True Then
                            If carga_db(dbc_log_m4, db_log_m4) = True Then
                            End If
                        End If
                    Else
                        ' The return value is ignored; a failed load surfaces later as logged
                        ' errors on the table statements.
                        carga_db(dbc_log_m4, db_log_m4)

                    End If
                    vrf_dbs_m4.Close()
                    vrf_dbs_m4 = Nothing
                    Exit Do
                Catch ex As Exception
                    Err.Clear()
                    If vrf_dbs_m4 IsNot Nothing Then
                        If vrf_dbs_m4.State > 0 Then
                            vrf_dbs_m4.Close()
                        Else
                            vrf_dbs_m4 = Nothing
                        End If
                    End If
                    If base_ver IsNot Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    ' base_datver runs on every failed pass, after base_ver has been closed or
                    ' cleared, so the retry does not reuse the connection that just failed.
                    base_datver()
                End Try
            Loop

            Try
                ' "if not exists" makes this a no-op on an existing table, so it can run on every
                ' event, and id serial gives each row its own key.
                dbc_log_m4.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_gps - Crear tabla -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip_evento)
            End Try

            Try
                ' These three ALTERs add columns that older historia tables may lack. On a table
                ' that already has the column the statement fails and the empty Catch discards the
                ' error, so running them on every call is harmless.
                dbc_log_m4.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                dbc_log_m4.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception


            End Try

            Try
                dbc_log_m4.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception

            End Try


            Try
                ' fecha and hora take the module's fecha_mon and hora_mon, while fecha_d and
                ' hora_d take the event's own date and time.
                dbc_log_m4.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" & sql_txt_m4(cuenta_mst) & "','" & fecha_mon & "','" & sql_txt_m4(tipo_us) & "','" & hora_mon & "','" & sql_txt_m4(nombre) & "','" & sql_txt_m4(particion) & "','" & sql_txt_m4(tipo_evento) & "','" & sql_txt_m4(cod_evento) & "','" & sql_txt_m4(descrip_evento) & "','" & sql_txt_m4(num_part) & "','" & horapr & "','" & fechpr & "','" & "Registro Automático del Sistema" & "','" & sql_txt_m4(receptor) & "','" & sql_txt_m4(linea) & "','" & sql_txt_m4(latitud) & "','" & sql_txt_m4(longitud) & "','" & sql_txt_m4(id_disp) & "')", , ADODB.CommandTypeEnum.adCmdText)
                ' Reached only when the insert ran without error. Note that prioridad receives the
                ' value from slot 11 (tipo_us), and opr always gets the fixed system text.
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip_evento)
            End Try
            ' Runs whether or not the insert succeeded, because the inner Catch blocks log errors
            ' instead of rethrowing.
            If dbc_log_m4 IsNot Nothing Then
                If dbc_log_m4.State > 0 Then
                    dbc_log_m4.Close()
                End If
                dbc_log_m4 = Nothing
            End If

        Catch ex As Exception
            Err.Clear()
            If dbc_log_m4 IsNot Nothing Then
                If dbc_log_m4.State > 0 Then
                    dbc_log_m4.Close()
                End If
                dbc_log_m4 = Nothing
            End If
            ' This Catch covers failures outside the inner Try blocks, such as date parsing,
            ' hist_cuenta, val_cuenta_id or carga_db throwing.
            errors_log(ex.Message, "Servidor - Module2.4 - hist_dat_gps" & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & cod_evento & " particion:" & particion & " descrip: " & descrip_evento)
        End Try


    End Function

    ''' <summary>
    ''' Builds a suffix that always starts with " - ", or is empty when no field is positive. If the
    ''' user lookup throws, the error is logged and the text built so far is returned.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m4 As String, ByVal num_part_m4 As Integer,
                            ByVal id_bosh_m4 As Integer, ByVal level_bosh_m4 As Integer,
                            ByVal value_bosh_m4 As Integer, ByVal ph_bosch_m4 As Integer,
                            ByVal cf_bosch_m4 As Integer, ByVal rg_bosch_m4 As Integer, ByVal pi_bosch_m4 As Integer,
                            ByVal ai_bosch_m4 As Integer, ByVal ti_bosch_m4 As Integer, ByVal pa_bosch_m4 As Integer, ByVal pt_bosch_m4 As Integer) As String

        Dim namebosch As String = ""

        Dim rs_idbosch_m4 As New ADODB.Recordset
        Try
            ' Only the first positive field in this order contributes: id, rg, pi, ti, ai, level,
            ' ph, cf, pt, together with that branch's own sub-fields. For example, with id 0, rg 3
            ' and pi 7 the result is " - RG:3 - SDI:7". With only level 2 and pa 5 it is " -
            ' LEVEL:2 - PATH:5", and value takes precedence over pa when both are positive.
            If id_bosh_m4 > 0 Then

                ' The numeric id is compared as quoted text against usuarios.usr on the shared dbs
                ' connection.
                rs_idbosch_m4.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m4 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_idbosch_m4.EOF = False Then
                    namebosch = namebosch & " - ID: " & rs_idbosch_m4.Fields("nombre").Value.ToString & " - " & id_bosh_m4
                End If
                rs_idbosch_m4.Close()
                rs_idbosch_m4 = Nothing
                ' " - CRD:" is appended whether or not a user row was found. With id 12 and a
                ' matching user the text is " - ID: <nombre> - 12 - CRD: 12"; without a match it
                ' is just " - CRD: 12".
                namebosch = namebosch & " - CRD: " & id_bosh_m4

                ' Inside the id branch TIME and SKED can both be appended, unlike the later
                ' branches, which add at most one of them.
                If ti_bosch_m4 > 0 Then
                    namebosch = namebosch & " - TIME:" & ti_bosch_m4
                End If

                If ai_bosch_m4 > 0 Then
                    namebosch = namebosch & " - SKED:" & ai_bosch_m4
                End If
            ElseIf rg_bosch_m4 > 0 Then
                namebosch = namebosch & " - RG:" & rg_bosch_m4
                If pi_bosch_m4 > 0 Then
                    namebosch = namebosch & " - SDI:" & pi_bosch_m4
                End If
            ElseIf pi_bosch_m4 > 0 Then
                namebosch = namebosch & " - SDI:" & pi_bosch_m4
            ElseIf ti_bosch_m4 > 0 Then
                namebosch = namebosch & " - TIME:" & ti_bosch_m4
            ElseIf ai_bosch_m4 > 0 Then
                namebosch = namebosch & " - SKED:" & ai_bosch_m4
            ElseIf level_bosh_m4 > 0 Then
                namebosch = namebosch & " - LEVEL:" & level_bosh_m4
                If value_bosh_m4 > 0 Then
                    namebosch = namebosch & " - VALUE:" & value_bosh_m4
                ElseIf pa_bosch_m4 > 0 Then
                    namebosch = namebosch & " - PATH:" & pa_bosch_m4
                End If
            ElseIf ph_bosch_m4 > 0 Then
                namebosch = namebosch & " - PH:" & ph_bosch_m4
            ElseIf cf_bosch_m4 > 0 Then
                namebosch = namebosch & " - ICF:" & cf_bosch_m4
            ElseIf pt_bosch_m4 > 0 Then
                namebosch = namebosch & " - PT:" & pt_bosch_m4
            End If
            mensaje_bosch = namebosch
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - mensaje_bosch - " & cuenta_mst_m4)
            If rs_idbosch_m4 IsNot Nothing AndAlso rs_idbosch_m4.State > 0 Then rs_idbosch_m4.Close()
            Return namebosch
        End Try


    End Function
    Private Function verifica_camera_ip_m4(ByVal cuenta_m4 As String, ByVal us_zn_m4 As String) As String
        ' The zone text is converted to Integer outside the Try, so non-numeric input throws to
        ' the caller instead of returning "0".
        Dim zone_m4 As Integer = us_zn_m4
        ' "0" is the result whenever no pop_up_cam id is found or a query fails.
        verifica_camera_ip_m4 = "0"
        Try
            Dim rs_pop_cam_m4 As New ADODB.Recordset
            ' Casting zona to a signed number makes zone text such as "03" match zone 3.
            rs_pop_cam_m4.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & sql_txt_m4(cuenta_m4) & "' and CAST(zona AS SIGNED) = " & zone_m4.ToString & "", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_pop_cam_m4.EOF = False Then
                Try
                    ' Only cameras whose vlc_player value reads exactly "True" are copied into
                    ' pop_up_cam.
                    If Not IsDBNull(rs_pop_cam_m4.Fields("vlc_player").Value) AndAlso rs_pop_cam_m4.Fields("vlc_player").Value.ToString = "True" Then
                        ' The insert selects from a one-row derived table guarded by NOT EXISTS on
                        ' every copied column, so calling it repeatedly for the same camera adds
                        ' at most one pop_up_cam row.
                        dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & sql_txt_m4(rs_pop_cam_m4.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt_m4(rs_pop_cam_m4.Fields("direccion_IP").Value.ToString) & "','" & sql_txt_m4(rs_pop_cam_m4.Fields("chrome").Value.ToString) & "' as a,'" & sql_txt_m4(rs_pop_cam_m4.Fields("vlc_player").Value.ToString) & "' as b,'" & sql_txt_m4(rs_pop_cam_m4.Fields("usuario").Value.ToString) & "' as c,'" & sql_txt_m4(rs_pop_cam_m4.Fields("password").Value.ToString) & "' as d,'" & sql_txt_m4(rs_pop_cam_m4.Fields("grabador").Value.ToString) & "' as e,'" & sql_txt_m4(rs_pop_cam_m4.Fields("area").Value.ToString) & "','" & sql_txt_m4(rs_pop_cam_m4.Fields("tmp_zone").Value.ToString) & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & sql_txt_m4(rs_pop_cam_m4.Fields("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & sql_txt_m4(rs_pop_cam_m4.Fields("direccion_IP").Value.ToString) & "' and chrome = '" & sql_txt_m4(rs_pop_cam_m4.Fields("chrome").Value.ToString) & "' and vlc_player = '" & sql_txt_m4(rs_pop_cam_m4.Fields("vlc_player").Value.ToString) & "' and usuario = '" & sql_txt_m4(rs_pop_cam_m4.Fields("usuario").Value.ToString) & "' and password = '" & sql_txt_m4(rs_pop_cam_m4.Fields("password").Value.ToString) & "' and grabador = '" & sql_txt_m4(rs_pop_cam_m4.Fields("grabador").Value.ToString) & "' and area = '" & sql_txt_m4(rs_pop_cam_m4.Fields("area").Value.ToString) & "' and zona = '" & sql_txt_m4(rs_pop_cam_m4.Fields("tmp_zone").Value.ToString) & "') limit 1")
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m4  - insert into    - " & ex.Message)
                End Try
                Dim rs_pop_cam_id_m4 As New ADODB.Recordset
                Try
                    ' The id lookup runs even when no copy was made, so an existing pop_up_cam row
                    ' for this account and zone is still returned. If several rows match, the
                    ' first one the recordset yields is used.
                    rs_pop_cam_id_m4.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & sql_txt_m4(cuenta_m4) & "' and CAST(zona AS SIGNED) = " & zone_m4.ToString & "", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_pop_cam_id_m4.EOF = False Then
                        Dim us_pp_id_prcs As String = rs_pop_cam_id_m4.Fields("id").Value.ToString
                        rs_pop_cam_id_m4.Close()
                        rs_pop_cam_id_m4 = Nothing
                        verifica_camera_ip_m4 = us_pp_id_prcs
                        rs_pop_cam_m4.Close()
                        rs_pop_cam_m4 = Nothing
                        ' Both recordsets are closed before leaving, because the code after the If
                        ' is skipped on this path.
                        Exit Function
                    Else
                        If rs_pop_cam_id_m4 IsNot Nothing Then
                            If rs_pop_cam_id_m4.State > 0 Then
                                rs_pop_cam_id_m4.Close()
                            End If
                            rs_pop_cam_id_m4 = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m4  - select popupcam    - " & ex.Message)
                    If rs_pop_cam_id_m4 IsNot Nothing Then
                        If rs_pop_cam_id_m4.State > 0 Then
                            rs_pop_cam_id_m4.Close()
                        End If
                        rs_pop_cam_id_m4 = Nothing
                    End If
                End Try

            End If
            ' Reached when no camera or no pop_up_cam row matched, so the function returns "0".
            ' Errors in this helper go to eventlog_control, not to errors_log.
            rs_pop_cam_m4.Close()
            rs_pop_cam_m4 = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m4  - consulta    - " & ex.Message)
        End Try
    End Function
End Module
