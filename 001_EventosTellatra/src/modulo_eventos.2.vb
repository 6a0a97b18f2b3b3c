' Records monitoring events into a history table and builds supporting text and lookups for them.
' hist_dat_gps takes a fixed-position event array and normalises its date and time. It passes the
' event to hist_cuenta, makes sure the hst_gps schema and its historia table exist, and then
' inserts a row through a connection set up by carga_db. mensaje_bosch turns numeric event
' attributes into a " - KEY:value" suffix, resolving a user name through the shared dbs
' connection, and verifica_camera_ip_m2 copies a matching camera entry into pop_up_cam and returns
' that row's id. Text values go through sql_texto_m2 before being placed inside quoted SQL
' literals, and most failures are logged rather than rethrown.
Imports System.ServiceProcess
Imports ADODB
Imports System.Globalization


Partial Public Class modulo_eventos


    ''' <summary>
    ''' Converts a day/month/four-digit-year string into year-month-day form using the invariant
    ''' culture; any other layout, such as a one-digit day, makes ParseExact throw, which in
    ''' hist_dat_gps lands in its outer Catch.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m2 As String) As String
        Return Date.ParseExact(fecha_m2, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function


    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal: appending "" turns Nothing into an empty
    ''' string, then backslashes are doubled and then single quotes, so a value like O'Neil\A
    ''' becomes O''Neil\\A.
    ''' </summary>
    Private Function sql_texto_m2(ByVal valor_m2 As Object) As String
        Return Replace(Replace(valor_m2 & "", "\", "\\"), "'", "''")
    End Function


    ''' <summary>
    ''' Saves one event into historia and returns True only when the insert runs; every other path
    ''' leaves the default False.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m2() As Object) As Boolean


        ' The array must hold at least 15 items in this fixed order; indexing happens before the
        ' Try, so a shorter array throws out to the caller instead of being logged.
        Dim cuenta_mst_m2 As Object = array_hist_dat_gps_m2(0)
        Dim num_part_m2 As Object = array_hist_dat_gps_m2(1)
        Dim nombre_m2 As Object = array_hist_dat_gps_m2(2)
        Dim particion_m2 As Object = array_hist_dat_gps_m2(3)
        Dim hora_m2 As Object = array_hist_dat_gps_m2(4)
        Dim fecha_m2 As Object = array_hist_dat_gps_m2(5)
        Dim latitud_m2 As Object = array_hist_dat_gps_m2(6)
        Dim longitud_m2 As Object = array_hist_dat_gps_m2(7)
        Dim codigo_m2 As Object = array_hist_dat_gps_m2(8)
        Dim tipo_m2 As Object = array_hist_dat_gps_m2(9)
        Dim descrip_m2 As Object = array_hist_dat_gps_m2(10)
        Dim prioridad_m2 As Object = array_hist_dat_gps_m2(11)
        Dim receptor_m2 As Object = array_hist_dat_gps_m2(12)
        Dim linea_m2 As Object = array_hist_dat_gps_m2(13)
        Dim id_disp_m2 As Object = array_hist_dat_gps_m2(14)

        Dim fecha_hist_dat_gps_m2 As String
        Dim hora_hist_dat_gps_m2 As String

        Dim dbs_hist_dat_gps_m2 As New Connection
        Dim hist_dat_gps_m2 As Recordset
        Try
            fecha_hist_dat_gps_m2 = fecha_format(fecha_m2)
            ' The time text is parsed with the current culture and reduced to 24-hour HH:mm:ss,
            ' e.g. "3:05 PM" becomes "15:05:00".
            hora_hist_dat_gps_m2 = Format(Date.Parse(hora_m2), "HH:mm:ss")
            ' hist_cuenta receives the account as it arrived; only afterwards is it replaced by
            ' val_cuenta_id's result, which is what the historia row stores.
            hist_cuenta(fecha_hist_dat_gps_m2, hora_hist_dat_gps_m2, cuenta_mst_m2, nombre_m2, particion_m2, num_part_m2, codigo_m2, tipo_m2, descrip_m2)
            cuenta_mst_m2 = val_cuenta_id(cuenta_mst_m2)

            Dim table_hist_dat_gps_m2 As String = "hst_gps"

            ' Retries until the schema check and connection setup finish without an exception: on
            ' failure both the recordset and the shared base_ver are closed, base_datver is called
            ' and the loop starts over, so a persistent error keeps this loop running.
            Do
                hist_dat_gps_m2 = New Recordset
                Try
                    hist_dat_gps_m2.Open("select schema_name from schemata WHERE schema_name = '" & table_hist_dat_gps_m2 & "'", Module1.base_ver)
                    ' No row means the hst_gps schema is missing, so it is created first, and the
                    ' connection is loaded only if creation reports success.
                    If hist_dat_gps_m2.EOF Then
                        If crear_basdat(base_ver, table_hist_dat_gps_m2) Then
                            If carga_db(dbs_hist_dat_gps_m2, table_hist_dat_gps_m2) Then
                            End If
                        End If
                    Else
                        carga_db(dbs_hist_dat_gps_m2, table_hist_dat_gps_m2)
                    End If
                    hist_dat_gps_m2.Close()

                Catch ex As Exception
                    Err.Clear()
                    If hist_dat_gps_m2 IsNot Nothing Then
                        If hist_dat_gps_m2.State > 0 Then hist_dat_gps_m2.Close()
                    End If
                    If base_ver IsNot Nothing Then
                        If base_ver.State > 0 Then base_ver.Close()
                    End If
                    base_datver()
                    Continue Do
                Finally
                    ' Finally runs on both the Continue Do and the Exit Do path, so each pass
                    ' builds a fresh Recordset.
                    hist_dat_gps_m2 = Nothing
                End Try

                Exit Do

            Loop

            Try
                ' The column list already includes receptor, linea and id_disp; a failure here is
                ' logged with the event details, but the insert is still attempted.
                dbs_hist_dat_gps_m2.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m2 & " - " & nombre_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descrip_m2)
            End Try

            ' These three ALTERs bring an existing historia table that lacks these columns up to
            ' the layout above; where a column is already present the statement fails and the
            ' empty Catch ignores it.
            Try
                dbs_hist_dat_gps_m2.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception
            End Try

            Try
                dbs_hist_dat_gps_m2.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception
            End Try

            Try
                dbs_hist_dat_gps_m2.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception
            End Try

            Try
                ' fecha and hora take the class-level fecha_mon and hora_mon values, while fecha_d
                ' and hora_d hold the event's own converted date and time; opr is a fixed marker
                ' for rows written by this routine.
                dbs_hist_dat_gps_m2.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" & sql_texto_m2(cuenta_mst_m2) & "','" & fecha_mon & "','" & sql_texto_m2(prioridad_m2) & "','" & hora_mon & "','" & sql_texto_m2(nombre_m2) & "','" & sql_texto_m2(particion_m2) & "','" & sql_texto_m2(tipo_m2) & "','" & sql_texto_m2(codigo_m2) & "','" & sql_texto_m2(descrip_m2) & "','" & sql_texto_m2(num_part_m2) & "','" & hora_hist_dat_gps_m2 & "','" & fecha_hist_dat_gps_m2 & "','Registro Automático del Sistema','" & sql_texto_m2(receptor_m2) & "','" & sql_texto_m2(linea_m2) & "','" & sql_texto_m2(latitud_m2) & "','" & sql_texto_m2(longitud_m2) & "','" & sql_texto_m2(id_disp_m2) & "')", , CommandTypeEnum.adCmdText)
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m2 & " - " & nombre_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descrip_m2)
            End Try

            ' State is checked before closing so a connection that was never opened is not closed;
            ' the outer Catch repeats the same guard.
            If dbs_hist_dat_gps_m2 IsNot Nothing Then
                If dbs_hist_dat_gps_m2.State > 0 Then
                    dbs_hist_dat_gps_m2.Close()
                End If
            End If

        Catch ex As Exception
            Err.Clear()
            If dbs_hist_dat_gps_m2 IsNot Nothing Then
                If dbs_hist_dat_gps_m2.State > 0 Then
                    dbs_hist_dat_gps_m2.Close()
                End If
            End If
            errors_log(ex.Message, "Servidor - Module2.2 - hist_dat_gps" & cuenta_mst_m2 & " - " & nombre_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descrip_m2)
        Finally
            dbs_hist_dat_gps_m2 = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a text suffix from event attributes, each piece in the form " - KEY:value"; zero or
    ''' negative values count as absent, and when nothing applies the result is an empty string.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m2 As String, ByVal num_part_m2 As Integer, ByVal id_bosh_m2 As Integer, ByVal level_bosh_m2 As Integer, ByVal value_bosh_m2 As Integer, ByVal ph_bosch_m2 As Integer, ByVal cf_bosch_m2 As Integer, ByVal rg_bosch_m2 As Integer, ByVal pi_bosch_m2 As Integer, ByVal ai_bosch_m2 As Integer, ByVal ti_bosch_m2 As Integer, ByVal pa_bosch_m2 As Integer, ByVal pt_bosch_m2 As Integer) As String

        Dim mensaje_bosch_m2 As String = ""

        Dim rst_zn_cnt_m2 As New Recordset
        Try

            ' With an ID present, the user name (if found) comes first, then CRD, and then TIME
            ' and SKED each whenever positive; e.g. id 12 for a user whose nombre is X, with ti 3,
            ' gives " - ID: X - 12 - CRD: 12 - TIME:3".
            If id_bosh_m2 > 0 Then

                ' The ID is compared as a quoted text value against usr on the shared dbs
                ' connection.
                rst_zn_cnt_m2.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m2 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If Not rst_zn_cnt_m2.EOF Then
                    mensaje_bosch_m2 = mensaje_bosch_m2 & " - ID: " & rst_zn_cnt_m2.Fields("nombre").Value.ToString & " - " & id_bosh_m2
                End If

                rst_zn_cnt_m2.Close()
                ' Setting the recordset to Nothing here lets the Catch skip closing it; in the
                ' no-ID branch it is never opened, so its State stays closed.
                rst_zn_cnt_m2 = Nothing

                mensaje_bosch_m2 = mensaje_bosch_m2 & " - CRD: " & id_bosh_m2

                If ti_bosch_m2 > 0 Then
                    mensaje_bosch_m2 = mensaje_bosch_m2 & " - TIME:" & ti_bosch_m2
                End If

                If ai_bosch_m2 > 0 Then
                    mensaje_bosch_m2 = mensaje_bosch_m2 & " - SKED:" & ai_bosch_m2
                End If

            Else
                ' Without an ID only one attribute chain is reported, by priority: RG (optionally
                ' followed by SDI), else SDI, TIME, SKED, LEVEL (followed by VALUE, or PATH when
                ' VALUE is absent), PH, ICF and finally PT; e.g. rg 0, pi 0, ti 0 and ai 4 gives "
                ' - SKED:4" even if LEVEL is also set.
                If rg_bosch_m2 > 0 Then
                    mensaje_bosch_m2 = mensaje_bosch_m2 & " - RG:" & rg_bosch_m2

                    If pi_bosch_m2 > 0 Then
                        mensaje_bosch_m2 = mensaje_bosch_m2 & " - SDI:" & pi_bosch_m2
                    End If
                Else
                    If pi_bosch_m2 > 0 Then
                        mensaje_bosch_m2 = mensaje_bosch_m2 & " - SDI:" & pi_bosch_m2
                    Else
                        If ti_bosch_m2 > 0 Then
                            mensaje_bosch_m2 = mensaje_bosch_m2 & " - TIME:" & ti_bosch_m2
                        Else
                            If ai_bosch_m2 > 0 Then
                                mensaje_bosch_m2 = mensaje_bosch_m2 & " - SKED:" & ai_bosch_m2
                            Else
                                If level_bosh_m2 > 0 Then
                                    mensaje_bosch_m2 = mensaje_bosch_m2 & " - LEVEL:" & level_bosh_m2

                                    If value_bosh_m2 > 0 Then
                                        mensaje_bosch_m2 = mensaje_bosch_m2 & " - VALUE:" & value_bosh_m2
                                    Else
                                        If pa_bosch_m2 > 0 Then
                                            mensaje_bosch_m2 = mensaje_bosch_m2 & " - PATH:" & pa_bosch_m2
                                        End If
                                    End If

                                Else
                                    If ph_bosch_m2 > 0 Then
                                        mensaje_bosch_m2 = mensaje_bosch_m2 & " - PH:" & ph_bosch_m2
                                    Else
                                        If cf_bosch_m2 > 0 Then
                                            mensaje_bosch_m2 = mensaje_bosch_m2 & " - ICF:" & cf_bosch_m2
                                        Else
                                            If pt_bosch_m2 > 0 Then
                                                mensaje_bosch_m2 = mensaje_bosch_m2 & " - PT:" & pt_bosch_m2
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            mensaje_bosch = mensaje_bosch_m2

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - mensaje_bosch - " & cuenta_mst_m2)
            If rst_zn_cnt_m2 IsNot Nothing AndAlso rst_zn_cnt_m2.State > 0 Then rst_zn_cnt_m2.Close()
            ' On an exception the partial text built so far is returned after logging.
            Return mensaje_bosch_m2
        End Try

    End Function

    ''' <summary>
    ''' Returns the pop_up_cam id for the account's camera on the given zone, or "0" when there is
    ''' none or a query fails.
    ''' </summary>
    Private Function verifica_camera_ip_m2(ByVal cuenta_m2 As String, ByVal us_zn_m2 As String) As String

        ' Converted before the Try, so a non-numeric zone throws to the caller; the number is then
        ' placed directly in the SQL.
        Dim zn_m2 As Integer = CInt(us_zn_m2)

        verifica_camera_ip_m2 = "0"

        Dim camrs_m2 As Recordset
        Dim crud_m2 As String

        Try

            camrs_m2 = New Recordset
            ' Zones are compared after CAST to SIGNED, so stored text such as "05" matches zone 5;
            ' only the first matching camera row is used.
            camrs_m2.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & sql_texto_m2(cuenta_m2) & "' and CAST(zona AS SIGNED) = " & zn_m2, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)


            If Not camrs_m2.EOF Then

                Try

                    If Not IsDBNull(camrs_m2.Fields("vlc_player").Value) Then

                        ' The string comparison is case-sensitive: only the exact text "True",
                        ' which is what a Boolean field converts to, triggers the copy.
                        If camrs_m2.Fields("vlc_player").Value.ToString = "True" Then


                            ' INSERT ... SELECT ... WHERE NOT EXISTS adds the camera to pop_up_cam
                            ' only when no row with identical values is already there, so repeated
                            ' events for the same camera do not duplicate it.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & sql_texto_m2(camrs_m2.Fields("cuenta_mst").Value.ToString()) & "','" & sql_texto_m2(camrs_m2.Fields("direccion_IP").Value.ToString()) & "','" & sql_texto_m2(camrs_m2.Fields("chrome").Value.ToString()) & "' as a,'" & sql_texto_m2(camrs_m2.Fields("vlc_player").Value.ToString()) & "' as b,'" & sql_texto_m2(camrs_m2.Fields("usuario").Value.ToString()) & "' as c,'" & sql_texto_m2(camrs_m2.Fields("password").Value.ToString()) & "' as d,'" & sql_texto_m2(camrs_m2.Fields("grabador").Value.ToString()) & "' as e,'" & sql_texto_m2(camrs_m2.Fields("area").Value.ToString()) & "','" & sql_texto_m2(camrs_m2.Fields("tmp_zone").Value.ToString()) & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & sql_texto_m2(camrs_m2.Fields("cuenta_mst").Value.ToString()) & "' and direccion_ip = '" & sql_texto_m2(camrs_m2.Fields("direccion_IP").Value.ToString()) & "' and chrome = '" & sql_texto_m2(camrs_m2.Fields("chrome").Value.ToString()) & "' and vlc_player = '" & sql_texto_m2(camrs_m2.Fields("vlc_player").Value.ToString()) & "' and usuario = '" & sql_texto_m2(camrs_m2.Fields("usuario").Value.ToString()) & "' and password = '" & sql_texto_m2(camrs_m2.Fields("password").Value.ToString()) & "' and grabador = '" & sql_texto_m2(camrs_m2.Fields("grabador").Value.ToString()) & "' and area = '" & sql_texto_m2(camrs_m2.Fields("area").Value.ToString()) & "' and zona = '" & sql_texto_m2(camrs_m2.Fields("tmp_zone").Value.ToString()) & "') limit 1")



                        End If


                    End If
                Catch ex As Exception
                    ' Insert failures go to the event log, and the lookup below still runs.
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m2  - insert into    - " & ex.Message)
                End Try


                Dim cam_m2 As New Recordset
                Try
                    ' This lookup runs even when nothing was inserted, so a pop_up_cam row left by
                    ' an earlier call is returned regardless of vlc_player.
                    cam_m2.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & sql_texto_m2(cuenta_m2) & "' and  CAST(zona AS SIGNED) = " & zn_m2, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If Not cam_m2.EOF Then
                        crud_m2 = cam_m2.Fields("id").Value.ToString
                        cam_m2.Close()
                        cam_m2 = Nothing
                        camrs_m2.Close()
                        ' Exiting here still runs the outer Finally, which releases camrs_m2 after
                        ' it was closed just above.
                        verifica_camera_ip_m2 = crud_m2
                        Exit Function
                    Else
                        If cam_m2 IsNot Nothing Then
                            If cam_m2.State > 0 Then
                                cam_m2.Close()
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m2  - select popupcam    - " & ex.Message)
                    If cam_m2 IsNot Nothing Then
                        If cam_m2.State > 0 Then
                            cam_m2.Close()
                        End If
                    End If
                Finally
                    cam_m2 = Nothing
                End Try


            End If
            ' Reached when no pop_up_cam row matched or no camera row existed; the return value
            ' stays "0".
            camrs_m2.Close()

        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m2  - consulta    - " & ex.Message)
        Finally
            camrs_m2 = Nothing
        End Try

    End Function



End Class
