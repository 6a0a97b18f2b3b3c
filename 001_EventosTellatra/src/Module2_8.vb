Partial Module Module2_8

    Private Function fecha_format(fecha_m8 As String) As String

        ' Only an exact two-digit day and month with a four-digit year is accepted, so
        ' "31/12/1999" becomes "1999-12-31". Any other shape throws a FormatException, and because
        ' hist_dat_gps calls this before its Try block, that exception reaches hist_dat_gps's
        ' caller.
        Return Date.ParseExact(fecha_m8, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Builds a text command whose positional ? markers are filled, in order, by the values in
    ''' valores_m8. Each value is bound as a wide-character input parameter holding its string form,
    ''' and DBNull becomes an empty string.
    ''' </summary>
    Private Function comando_m8(cn_m8 As ADODB.Connection, sql_m8 As String, ParamArray valores_m8() As Object) As ADODB.Command

        Dim cmd_m8 As New ADODB.Command
        cmd_m8.ActiveConnection = cn_m8
        cmd_m8.CommandText = sql_m8
        cmd_m8.CommandType = ADODB.CommandTypeEnum.adCmdText

        For Each valor_m8 As Object In valores_m8
            Dim texto_m8 As String = ""
            If Not IsDBNull(valor_m8) Then
                texto_m8 = CStr(valor_m8)
            End If
            ' The declared size is the text length but never less than 1, so "abc" gets size 3 and
            ' an empty string still gets size 1.
            cmd_m8.Parameters.Append(cmd_m8.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto_m8), 1), texto_m8))
        Next

        Return cmd_m8

    End Function

    ''' <summary>
    ''' Expects a 15-element array in the callers' order: account, partition number, account name,
    ''' partition, device time, device date, latitude, longitude, code, type, description, priority,
    ''' receiver, line, device id. The local names do not follow that order, but the insert puts
    ''' each value in its own column. It logs the account through hist_cuenta, makes sure the
    ''' hst_gps database, the historia table and its later columns exist, inserts one row, then
    ''' closes the connection.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m8() As Object) As Boolean

        Dim cuenta_mst_x, descrip_x, num_part_x, codigo_x, hr_x, fc_x, part_x, opr_x, receptor_x, linea_x, lat_x, lon_x, speed_x, head_x, alti_x As Object
        Dim infor_x, type_x As String

        cuenta_mst_x = array_hist_dat_gps_m8(0)
        descrip_x = array_hist_dat_gps_m8(1)
        num_part_x = array_hist_dat_gps_m8(2)
        codigo_x = array_hist_dat_gps_m8(3)
        hr_x = array_hist_dat_gps_m8(4)
        fc_x = array_hist_dat_gps_m8(5)
        part_x = array_hist_dat_gps_m8(6)
        opr_x = array_hist_dat_gps_m8(7)
        receptor_x = array_hist_dat_gps_m8(8)
        linea_x = array_hist_dat_gps_m8(9)
        lat_x = array_hist_dat_gps_m8(10)
        lon_x = array_hist_dat_gps_m8(11)
        speed_x = array_hist_dat_gps_m8(12)
        head_x = array_hist_dat_gps_m8(13)
        alti_x = array_hist_dat_gps_m8(14)

        Dim cn_historia As New ADODB.Connection

        Try
            infor_x = fecha_format(fc_x)
            type_x = Format(Date.Parse(hr_x), "HH:mm:ss")

            ' hist_cuenta receives the account value exactly as it came in. The next line then
            ' replaces it with the result of val_cuenta_id, and every later step, including the
            ' insert and the error messages, uses that converted value.
            hist_cuenta(infor_x, type_x, cuenta_mst_x, num_part_x, codigo_x, descrip_x, receptor_x, linea_x, lat_x)
            cuenta_mst_x = val_cuenta_id(cuenta_mst_x)

            Dim nombre10 As String = "hst_gps"

            Dim base4 As ADODB.Recordset

            ' Retries without an attempt limit, and the only way out of the loop is Exit Do after
            ' the schema check and connection step finish without an exception.
            Do
                base4 = New ADODB.Recordset

                Try

                    ' Searches the schemata table through base_ver for a schema named hst_gps. EOF
                    ' means it is absent, so crear_basdat creates it before carga_db opens
                    ' cn_historia on it. Otherwise carga_db is called directly.
                    base4.Open("select schema_name from schemata WHERE schema_name = '" & nombre10 & "'", base_ver)

                    If base4.EOF = True Then

                        If crear_basdat(base_ver, nombre10) Then

                            If carga_db(cn_historia, nombre10) Then

                            End If

                        End If

                    Else

                        carga_db(cn_historia, nombre10)

                    End If

                    base4.Close()
                    base4 = Nothing

                    Exit Do
                Catch ex_s8 As Exception
                    ' On failure, base4 and base_ver are closed if they are open, or released if
                    ' not, and base_datver is called before the loop tries again.
                    Err.Clear()

                    If Not base4 Is Nothing Then
                        If base4.State > 0 Then
                            base4.Close()
                        Else
                            base4 = Nothing
                        End If
                    End If

                    If Not base_ver Is Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If

                    base_datver()
                End Try
            Loop

            Try

                ' The IF NOT EXISTS clause makes this a no-op when the table is already there. A
                ' failure is logged along with the event's values and does not stop the insert
                ' attempt.
                cn_historia.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")

            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.8 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_x & " - " & num_part_x & " num_part: " & descrip_x & " codigo: " & receptor_x & " particion:" & codigo_x & " descrip: " & lat_x)

            End Try

            Try

                ' The three ALTER statements add receptor, linea and id_disp to tables that lack
                ' them. When a column already exists, MySQL rejects the ALTER and the empty Catch
                ' ignores it. They must run before the insert, which names all three columns.
                cn_historia.Execute("alter table historia  add receptor VARCHAR(5) NULL")

            Catch ex0 As Exception

            End Try

            Try

                cn_historia.Execute("alter table historia  add linea VARCHAR(5) NULL")

            Catch ex0 As Exception

            End Try

            Try

                cn_historia.Execute("alter table historia  add id_disp VARCHAR(45) NULL")

            Catch ex0 As Exception

            End Try


            Try

                ' Each ? takes the argument at the same position after the SQL text, so the column
                ' list and the argument list have to be changed together. fecha_mon and hora_mon
                ' are module values and are not read from the array.
                comando_m8(cn_historia, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) " & "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                           cuenta_mst_x, fecha_mon, lon_x, hora_mon, num_part_x, codigo_x, linea_x, receptor_x, lat_x, descrip_x, type_x, infor_x, "Registro Automático del Sistema", speed_x, head_x, part_x, opr_x, alti_x).Execute(, , ADODB.CommandTypeEnum.adCmdText)

                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.8 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_x & " - " & num_part_x & " num_part: " & descrip_x & " codigo: " & receptor_x & " particion:" & codigo_x & " descrip: " & lat_x)

            End Try

            ' The connection is closed and released here on success. The outer Catch does the same
            ' on failure, so cn_historia is not left open on either path.
            If Not cn_historia Is Nothing Then
                If cn_historia.State > 0 Then
                    cn_historia.Close()
                End If
                cn_historia = Nothing
            End If

        Catch ex As Exception
            Err.Clear()

            If Not cn_historia Is Nothing Then
                If cn_historia.State > 0 Then
                    cn_historia.Close()
                End If
                cn_historia = Nothing
            End If

            errors_log(ex.Message, "Servidor - Module2.8 - hist_dat_gps" & cuenta_mst_x & " - " & num_part_x & " num_part: " & descrip_x & " codigo: " & receptor_x & " particion:" & codigo_x & " descrip: " & lat_x)

        End Try

    End Function

    ''' <summary>
    ''' Builds a suffix of " - KEY:value" fragments from panel fields. Zero or negative values count
    ''' as absent. cuenta_mst_m8 and num_part_m8 are not read.
    ''' </summary>
    Private Function mensaje_bosch(cuenta_mst_m8 As String, num_part_m8 As Integer, id_bosh_m8 As Integer, level_bosh_m8 As Integer, value_bosh_m8 As Integer,
                                                      ph_bosch_m8 As Integer, cf_bosch_m8 As Integer, rg_bosch_m8 As Integer,
                                                        pi_bosch_m8 As Integer, ai_bosch_m8 As Integer, ti_bosch_m8 As Integer,
                                                        pa_bosch_m8 As Integer, pt_bosch_m8 As Integer) As String

        Dim mensaje_id As String = ""

        Dim base_x61 As New ADODB.Recordset
        Try

            ' A positive user id looks up the name in usuarios. If the lookup finds a row, " - ID:
            ' name - id" is added. " - CRD: id" is always added, followed by TIME and SKED when
            ' they are positive.
            If id_bosh_m8 > 0 Then

                base_x61.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m8 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If base_x61.EOF = False Then
                    mensaje_id = mensaje_id & " - ID: " & base_x61.Fields("nombre").Value.ToString & " - " & id_bosh_m8
                End If
                base_x61.Close()
                base_x61 = Nothing

                mensaje_id = mensaje_id & " - CRD: " & id_bosh_m8

                If ti_bosch_m8 > 0 Then
                    mensaje_id = mensaje_id & " - TIME:" & ti_bosch_m8
                End If

                If ai_bosch_m8 > 0 Then
                    mensaje_id = mensaje_id & " - SKED:" & ai_bosch_m8
                End If

            Else

                ' Without a user id, a positive RG is written, followed by SDI if that is also
                ' positive.
                If rg_bosch_m8 > 0 Then
                    mensaje_id = mensaje_id & " - RG:" & rg_bosch_m8

                    If pi_bosch_m8 > 0 Then
                        mensaje_id = mensaje_id & " - SDI:" & pi_bosch_m8
                    End If

                Else

                    ' When RG is absent, only the first positive field in the order SDI, TIME,
                    ' SKED, LEVEL, PH, ICF, PT is reported. With level 2, value 0 and path 5 and
                    ' every earlier field zero, the result is " - LEVEL:2 - PATH:5".
                    If pi_bosch_m8 > 0 Then
                        mensaje_id = mensaje_id & " - SDI:" & pi_bosch_m8
                    Else
                        If ti_bosch_m8 > 0 Then
                            mensaje_id = mensaje_id & " - TIME:" & ti_bosch_m8
                        Else
                            If ai_bosch_m8 > 0 Then
                                mensaje_id = mensaje_id & " - SKED:" & ai_bosch_m8
                            Else
                                If level_bosh_m8 > 0 Then
                                    mensaje_id = mensaje_id & " - LEVEL:" & level_bosh_m8
                                    ' VALUE takes precedence over PATH. When VALUE is positive,
                                    ' PATH is not reported.
                                    If value_bosh_m8 > 0 Then
                                        mensaje_id = mensaje_id & " - VALUE:" & value_bosh_m8
                                    Else
                                        If pa_bosch_m8 > 0 Then
                                            mensaje_id = mensaje_id & " - PATH:" & pa_bosch_m8
                                        End If
                                    End If
                                Else

                                    If ph_bosch_m8 > 0 Then
                                        mensaje_id = mensaje_id & " - PH:" & ph_bosch_m8
                                    Else
                                        If cf_bosch_m8 > 0 Then
                                            mensaje_id = mensaje_id & " - ICF:" & cf_bosch_m8
                                        Else
                                            If pt_bosch_m8 > 0 Then
                                                mensaje_id = mensaje_id & " - PT:" & pt_bosch_m8
                                            End If
                                        End If
                                    End If

                                End If

                            End If
                        End If
                    End If

                End If
            End If

            Return mensaje_id

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - mensaje_bosch - " & cuenta_mst_m8)
            If base_x61 IsNot Nothing AndAlso base_x61.State > 0 Then base_x61.Close()
            Return mensaje_id
        End Try

    End Function

    ''' <summary>
    ''' Finds the camera configured for this account and zone and, when that camera uses the VLC
    ''' player, queues it in pop_up_cam. It returns the id of the first pop_up_cam row for the
    ''' account and zone, or "0" when there is no camera, no queued row, or an error.
    ''' </summary>
    Private Function verifica_camera_ip_m8(cuenta_m8 As String, us_zn_m8 As String) As String

        Dim base0 As ADODB.Recordset
        Dim user_zone As Integer

        ' The zone text is converted implicitly to an Integer before the Try block, so non-numeric
        ' text throws to the caller. Both queries compare against CAST(zona AS SIGNED), which
        ' makes a stored "05" match zone 5.
        user_zone = us_zn_m8
        verifica_camera_ip_m8 = "0"

        Try

            base0 = New ADODB.Recordset
            base0.Open(comando_m8(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & user_zone, cuenta_m8), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Only the first matching camera row is read.
            If base0.EOF = False Then

                With base0

                    Dim base90 As ADODB.Recordset

                    Try
                        If IsDBNull(base0.Fields("vlc_player").Value) = False Then
                            ' The value must be exactly the text "True" for a pop-up to be queued.
                            ' Other values skip the insert, but the pop_up_cam lookup below still
                            ' runs, so a row queued earlier is still returned.
                            If base0.Fields("vlc_player").Value.ToString = "True" Then
                                ' INSERT ... SELECT with NOT EXISTS adds the row only when no
                                ' existing row has all nine equal values. The first nine arguments
                                ' supply the new row and the second nine, in the same order, feed
                                ' the existence check. The cast zone is stored, so "05" is saved
                                ' as "5".
                                comando_m8(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1",
                                           base0.Fields("cuenta_mst").Value.ToString, base0.Fields("direccion_IP").Value.ToString, base0.Fields("chrome").Value.ToString, base0.Fields("vlc_player").Value.ToString, base0.Fields("usuario").Value.ToString, base0.Fields("password").Value.ToString, base0.Fields("grabador").Value.ToString, base0.Fields("area").Value.ToString, base0.Fields("tmp_zone").Value.ToString,
                                           base0.Fields("cuenta_mst").Value.ToString, base0.Fields("direccion_IP").Value.ToString, base0.Fields("chrome").Value.ToString, base0.Fields("vlc_player").Value.ToString, base0.Fields("usuario").Value.ToString, base0.Fields("password").Value.ToString, base0.Fields("grabador").Value.ToString, base0.Fields("area").Value.ToString, base0.Fields("tmp_zone").Value.ToString).Execute()
                            End If
                        End If

                    Catch ex2 As Exception
                        Err.Clear()

                        eventlog_control.WriteEntry("verifica camera ip m8  - insert into    - " & ex2.Message)
                    End Try

                    base90 = New ADODB.Recordset

                    Try

                        ' When a row matches, its id is read and returned at once.
                        base90.Open(comando_m8(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & user_zone, cuenta_m8), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If base90.EOF = False Then

                            Dim val_camraip_x As String
                            val_camraip_x = base90.Fields("id").Value.ToString

                            With base90

                                .Close()
                            End With
                            base90 = Nothing

                            base0.Close()
                            base0 = Nothing
                            Return val_camraip_x
                        Else

                            If Not base90 Is Nothing Then

                                If base90.State > 0 Then
                                    base90.Close()
                                End If

                                base90 = Nothing

                            End If

                        End If

                    Catch ex0 As Exception

                        Err.Clear()

                        eventlog_control.WriteEntry("verifica camera ip m8  - select popupcam    - " & ex0.Message)

                        If Not base90 Is Nothing Then

                            If base90.State > 0 Then
                                base90.Close()
                            End If

                            base90 = Nothing

                        End If

                    End Try

                End With

            End If

            ' This point is reached when no camera row matched, or when the pop_up_cam lookup
            ' found nothing or failed. The function's value stays "0" in each of those cases.
            base0.Close()
            base0 = Nothing

        Catch ex As Exception

            Err.Clear()

            eventlog_control.WriteEntry("verifica camera ip m8  - consulta    - " & ex.Message)

        End Try

    End Function

End Module
