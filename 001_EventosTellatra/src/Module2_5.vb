Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Reflection

Partial Module Module2_5

    ''' <summary>
    ''' Converts a day-first date to year-first form: a value with day 31 and month 12 comes out as
    ''' year, then 12, then 31. ParseExact throws on any other layout, and hist_dat_gps calls this
    ''' outside its Try, so a bad date reaches that function's caller.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m5 As String) As String

        Dim fecha_normal As String = System.DateTime.ParseExact(fecha_m5, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)

        Return fecha_normal
    End Function

    ''' <summary>
    ''' Each element of the array has a fixed position: account, partition number, user/zone id,
    ''' partition, event time, event date, latitude, longitude, code, type, description, priority,
    ''' receiver, line and device id.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m5() As Object) As Boolean


        ' With fewer than 15 elements, the unpacking throws before the Try starts, so nothing is
        ' logged here.
        Dim cuenta_mst_m5 = array_hist_dat_gps_m5(0)
        Dim num_part_m5 = array_hist_dat_gps_m5(1)
        Dim id_m5 = array_hist_dat_gps_m5(2)
        Dim particion_m5 = array_hist_dat_gps_m5(3)
        Dim hora_d_m5 = array_hist_dat_gps_m5(4)
        Dim fecha_d_m5 = array_hist_dat_gps_m5(5)
        Dim latitud_m5 = array_hist_dat_gps_m5(6)
        Dim longitud_m5 = array_hist_dat_gps_m5(7)
        Dim code_m5 = array_hist_dat_gps_m5(8)
        Dim tipo_m5 = array_hist_dat_gps_m5(9)
        Dim descripcion_m5 = array_hist_dat_gps_m5(10)
        Dim opr_m5 = array_hist_dat_gps_m5(11)
        Dim receptor_m5 = array_hist_dat_gps_m5(12)
        Dim linea_m5 = array_hist_dat_gps_m5(13)
        Dim id_disp_m5 = array_hist_dat_gps_m5(14)

        Dim fecha_format_m5 As String
        Dim hora_format_m5 As String

        Dim conem As New ADODB.Connection

        Try
            fecha_format_m5 = fecha_format(fecha_d_m5)
            hora_format_m5 = Format(DateTime.Parse(hora_d_m5), "HH:mm:ss")
            ' The account log entry gets the account exactly as passed in. The history row written
            ' later uses the value that val_cuenta_id returns, because the variable is replaced on
            ' the next line.
            hist_cuenta(fecha_format_m5, hora_format_m5, cuenta_mst_m5, id_m5, particion_m5, num_part_m5, code_m5, tipo_m5, descripcion_m5)
            cuenta_mst_m5 = val_cuenta_id(cuenta_mst_m5)

            ' The schema that holds the historia table.
            Dim titulo_tmp_m5 As String = "hst_gps"
            Dim ra_m5 As ADODB.Recordset

            ' Repeats until the schema check and carga_db finish without an exception. There is no
            ' attempt limit, so a base_ver that keeps failing keeps this loop running.
            While True
                ra_m5 = New ADODB.Recordset

                Try

                    ' No row back means the schema does not exist yet.
                    ra_m5.Open("select schema_name from schemata WHERE schema_name = '" & titulo_tmp_m5 & "'", base_ver)

                    If ra_m5.EOF Then
                        ' carga_db runs only when crear_basdat reports success. Its own result is
                        ' ignored in both branches, so the table steps below run either way.
                        If crear_basdat(base_ver, titulo_tmp_m5) Then
                            If carga_db(conem, titulo_tmp_m5) Then

                            End If
                        End If
                    Else

                        carga_db(conem, titulo_tmp_m5)

                    End If

                    ra_m5.Close()
                    ra_m5 = Nothing

                    ' Leaves the retry loop only after a pass with no exception.
                    Exit While

                Catch ex As Exception
                    Err.Clear()
                    If ra_m5 IsNot Nothing Then
                        ' An open recordset is closed but kept. Each pass builds a fresh one at
                        ' the top of the loop anyway.
                        If ra_m5.State > 0 Then
                            ra_m5.Close()
                        Else : ra_m5 = Nothing
                        End If
                    End If

                    If base_ver IsNot Nothing Then
                        ' The shared base_ver connection is closed, or dropped if it was not open.
                        ' base_datver is then called before the next attempt.
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else : base_ver = Nothing
                        End If
                    End If

                    base_datver()

                End Try
            End While

            Try

                ' The historia table is created only when missing. A failure is logged with the
                ' event's fields, and the steps after it still run.
                conem.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m5 & " - " & id_m5 & " num_part: " & num_part_m5 & " codigo: " & code_m5 & " particion:" & particion_m5 & " descrip: " & descripcion_m5)
            End Try

            Try

                ' These three ALTERs add columns that some historia tables may lack. Each has its
                ' own empty Catch, so an error such as the column already existing is swallowed
                ' and the next step still runs.
                conem.Execute("alter table historia  add receptor VARCHAR(5) NULL")

            Catch ex As Exception

            End Try

            Try

                conem.Execute("alter table historia  add linea VARCHAR(5) NULL")

            Catch ex As Exception

            End Try

            Try

                conem.Execute("alter table historia  add id_disp VARCHAR(45) NULL")

            Catch ex As Exception

            End Try

            Try

                ' fecha/hora take the module-wide fecha_mon and hora_mon, while fecha_d/hora_d
                ' take the event's own converted date and time. The priority element goes into
                ' prioridad, and opr always gets the fixed system text. Element values pass
                ' through texto_sql_m5, but the date and time strings are concatenated directly.
                conem.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" & texto_sql_m5(cuenta_mst_m5) & "','" & fecha_mon & "','" & texto_sql_m5(opr_m5) & "','" & hora_mon & "','" & texto_sql_m5(id_m5) & "','" & texto_sql_m5(particion_m5) & "','" & texto_sql_m5(tipo_m5) & "','" & texto_sql_m5(code_m5) & "','" & texto_sql_m5(descripcion_m5) & "','" & texto_sql_m5(num_part_m5) & "','" & hora_format_m5 & "','" & fecha_format_m5 & "','" & "Registro Automático del Sistema" & "','" & texto_sql_m5(receptor_m5) & "','" & texto_sql_m5(linea_m5) & "','" & texto_sql_m5(latitud_m5) & "','" & texto_sql_m5(longitud_m5) & "','" & texto_sql_m5(id_disp_m5) & "')", , ADODB.CommandTypeEnum.adCmdText)

                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m5 & " - " & id_m5 & " num_part: " & num_part_m5 & " codigo: " & code_m5 & " particion:" & particion_m5 & " descrip: " & descripcion_m5)
            End Try

            ' The connection is closed here on the normal path. The outer Catch does the same if
            ' an earlier step threw.
            If conem IsNot Nothing Then
                If conem.State > 0 Then
                    conem.Close()
                End If
                conem = Nothing
            End If

        Catch ex As Exception
            Err.Clear()
            If conem IsNot Nothing Then
                If conem.State > 0 Then
                    conem.Close()
                End If
                conem = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.5 - hist_dat_gps" & cuenta_mst_m5 & " - " & id_m5 & " num_part: " & num_part_m5 & " codigo: " & code_m5 & " particion:" & particion_m5 & " descrip: " & descripcion_m5)
        End Try

    End Function

    ''' <summary>
    ''' Builds a suffix for panel event text from the numeric fields. Only values above zero count.
    ''' The first field that is set picks the branch, in this order: user id, RG, SDI, TIME, SKED,
    ''' LEVEL, PH, ICF, PT. For example, id 0 with RG 2 and SDI 5 gives " - RG:2 - SDI:5". If every
    ''' field is zero the result is an empty string.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m5 As String, ByVal num_part_m5 As Integer, ByVal id_bosh_m5 As Integer, ByVal level_bosh_m5 As Integer, ByVal value_bosh_m5 As Integer, ByVal ph_bosch_m5 As Integer, ByVal cf_bosch_m5 As Integer, ByVal rg_bosch_m5 As Integer, ByVal pi_bosch_m5 As Integer, ByVal ai_bosch_m5 As Integer, ByVal ti_bosch_m5 As Integer, ByVal pa_bosch_m5 As Integer, ByVal pt_bosch_m5 As Integer) As String

        Dim temp_user As String = ""

        Dim ra_tmp_user As New ADODB.Recordset
        Try

            If id_bosh_m5 > 0 Then

                ' Looks up the user's name by its number. The cursor type is 2 and the lock type
                ' is 1, which means read-only.
                ra_tmp_user.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m5 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If Not ra_tmp_user.EOF Then
                    ' The name part is added only when a user row exists. " - CRD: id" below is
                    ' always added, so user 7 with TIME 3 and no row gives " - CRD: 7 - TIME:3".
                    temp_user = temp_user & " - ID: " & ra_tmp_user.Fields("nombre").Value.ToString & " - " & id_bosh_m5
                End If

                ra_tmp_user.Close()
                ra_tmp_user = Nothing

                temp_user = temp_user & " - CRD: " & id_bosh_m5

                If ti_bosch_m5 > 0 Then
                    temp_user = temp_user & " - TIME:" & ti_bosch_m5
                End If

                If ai_bosch_m5 > 0 Then
                    temp_user = temp_user & " - SKED:" & ai_bosch_m5
                End If

            ElseIf rg_bosch_m5 > 0 Then

                temp_user = temp_user & " - RG:" & rg_bosch_m5

                If pi_bosch_m5 > 0 Then
                    temp_user = temp_user & " - SDI:" & pi_bosch_m5
                End If

            ElseIf pi_bosch_m5 > 0 Then

                temp_user = temp_user & " - SDI:" & pi_bosch_m5

            ElseIf ti_bosch_m5 > 0 Then

                temp_user = temp_user & " - TIME:" & ti_bosch_m5

            ElseIf ai_bosch_m5 > 0 Then

                temp_user = temp_user & " - SKED:" & ai_bosch_m5

            ElseIf level_bosh_m5 > 0 Then

                temp_user = temp_user & " - LEVEL:" & level_bosh_m5

                ' VALUE wins over PATH. When both are zero, only LEVEL is shown.
                If value_bosh_m5 > 0 Then
                    temp_user = temp_user & " - VALUE:" & value_bosh_m5

                ElseIf pa_bosch_m5 > 0 Then
                    temp_user = temp_user & " - PATH:" & pa_bosch_m5
                End If

            ElseIf ph_bosch_m5 > 0 Then

                temp_user = temp_user & " - PH:" & ph_bosch_m5

            ElseIf cf_bosch_m5 > 0 Then

                temp_user = temp_user & " - ICF:" & cf_bosch_m5

            ElseIf pt_bosch_m5 > 0 Then

                temp_user = temp_user & " - PT:" & pt_bosch_m5

            End If

            Return temp_user

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - mensaje_bosch - " & cuenta_mst_m5)
            If ra_tmp_user IsNot Nothing AndAlso ra_tmp_user.State > 0 Then ra_tmp_user.Close()
            Return temp_user
        End Try

    End Function

    ''' <summary>
    ''' Returns the pop_up_cam row id for the account and zone as text, or "0" when there is no
    ''' camera or no pop-up row.
    ''' </summary>
    Private Function verifica_camera_ip_m5(ByVal cuenta_m5 As String, ByVal us_zn_m5 As String) As String

        ' The implicit conversion throws before the Try on non-numeric zone text. A zone of "007"
        ' becomes 7.
        Dim us_zn_tmp_m5 As Integer = us_zn_m5
        verifica_camera_ip_m5 = "0"

        Try

            Dim ra_cmr_m5 As New ADODB.Recordset
            ' Casting zona to a signed number lets "07" and "7" match the same zone. Only the
            ' first matching camera row is used.
            ra_cmr_m5.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & texto_sql_m5(cuenta_m5) & "' and CAST(zona AS SIGNED) = " & us_zn_tmp_m5, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not ra_cmr_m5.EOF Then

                Try
                    If Not IsDBNull(ra_cmr_m5.Fields("vlc_player").Value) Then
                        ' A pop-up row is added only when vlc_player reads exactly "True". The
                        ' insert's NOT EXISTS check skips it when an identical row is already
                        ' there, so repeated alarms for the same zone add only one row.
                        If ra_cmr_m5.Fields("vlc_player").Value.ToString = "True" Then

                            'insertar en pop_up_cam
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & texto_sql_m5(ra_cmr_m5.Fields("cuenta_mst").Value.ToString) & "','" & texto_sql_m5(ra_cmr_m5.Fields("direccion_IP").Value.ToString) & "','" & texto_sql_m5(ra_cmr_m5.Fields("chrome").Value.ToString) & "' as a,'" & texto_sql_m5(ra_cmr_m5.Fields("vlc_player").Value.ToString) & "' as b,'" & texto_sql_m5(ra_cmr_m5.Fields("usuario").Value.ToString) & "' as c,'" & texto_sql_m5(ra_cmr_m5.Fields("password").Value.ToString) & "' as d,'" & texto_sql_m5(ra_cmr_m5.Fields("grabador").Value.ToString) & "' as e,'" & texto_sql_m5(ra_cmr_m5.Fields("area").Value.ToString) & "','" & texto_sql_m5(ra_cmr_m5.Fields("tmp_zone").Value.ToString) & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & texto_sql_m5(ra_cmr_m5.Fields("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & texto_sql_m5(ra_cmr_m5.Fields("direccion_IP").Value.ToString) & "' and chrome = '" & texto_sql_m5(ra_cmr_m5.Fields("chrome").Value.ToString) & "' and vlc_player = '" & texto_sql_m5(ra_cmr_m5.Fields("vlc_player").Value.ToString) & "' and usuario = '" & texto_sql_m5(ra_cmr_m5.Fields("usuario").Value.ToString) & "' and password = '" & texto_sql_m5(ra_cmr_m5.Fields("password").Value.ToString) & "' and grabador = '" & texto_sql_m5(ra_cmr_m5.Fields("grabador").Value.ToString) & "' and area = '" & texto_sql_m5(ra_cmr_m5.Fields("area").Value.ToString) & "' and zona = '" & texto_sql_m5(ra_cmr_m5.Fields("tmp_zone").Value.ToString) & "') limit 1")

                        End If
                    End If

                Catch ex As Exception
                    Err.Clear()
                    ' A failed insert is logged to the event log, but the lookup below still runs.
                    eventlog_control.WriteEntry("verifica camera ip m5  - insert into    - " & ex.Message)
                End Try

                Dim ra_cmr_m5_2 As New ADODB.Recordset
                Try

                    ' This lookup does not depend on the insert above. A pop-up row left from an
                    ' earlier alarm is returned even when vlc_player is not "True".
                    ra_cmr_m5_2.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & texto_sql_m5(cuenta_m5) & "' and CAST(zona AS SIGNED) = " & us_zn_tmp_m5, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not ra_cmr_m5_2.EOF Then

                        ' The first matching row's id becomes the result, and the function exits
                        ' at once.
                        verifica_camera_ip_m5 = ra_cmr_m5_2.Fields("id").Value.ToString

                        ra_cmr_m5_2.Close()
                        ra_cmr_m5_2 = Nothing
                        ra_cmr_m5.Close()
                        ra_cmr_m5 = Nothing
                        Exit Function

                    Else

                        If ra_cmr_m5_2 IsNot Nothing Then

                            If ra_cmr_m5_2.State > 0 Then
                                ra_cmr_m5_2.Close()
                            End If
                            ra_cmr_m5_2 = Nothing

                        End If

                    End If

                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m5  - select popupcam    - " & ex.Message)
                    If ra_cmr_m5_2 IsNot Nothing Then

                        If ra_cmr_m5_2.State > 0 Then
                            ra_cmr_m5_2.Close()
                        End If
                        ra_cmr_m5_2 = Nothing

                    End If
                End Try


            End If

            ra_cmr_m5.Close()
            ra_cmr_m5 = Nothing

        Catch ex As Exception
            Err.Clear()
            ' Any failure of the camera query leaves the result at "0".
            eventlog_control.WriteEntry("verifica camera ip m5  - consulta    - " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Nothing becomes an empty string. Backslashes are doubled and single quotes are doubled, so
    ''' O'Neil becomes O''Neil and a\b becomes a\\b.
    ''' </summary>
    Private Function texto_sql_m5(ByVal valor_m5 As Object) As String
        Dim texto_m5 As String = "" & valor_m5
        Return texto_m5.Replace("\", "\\").Replace("'", "''")
    End Function

End Module
