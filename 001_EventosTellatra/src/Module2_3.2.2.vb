' Records GPS event reports in a historia table and builds the extra text and camera pop-up
' entries tied to events. hist_dat_gps unpacks a positional object array and rewrites its date and
' time. It passes the event to hist_cuenta and replaces the account with the result of
' val_cuenta_id. It then makes sure the hst_gps schema exists through the shared base_ver
' connection, opens it with carga_db, adds the table and columns if needed, and inserts the row.
' mensaje_bosch and verifica_camera_ip_m3 query the shared dbs connection, and escapa_sql_m3
' prepares the values spliced into the SQL strings.
Imports System.Globalization
Imports ADODB

Partial Module Module2_3


    '############################################################
    '############################################################
    '##
    '## SERVICIO DE EVENTOS 
    '## IP Server
    '## Modulo de servicio
    '##
    '############################################################
    Private Function fecha_format(ByVal fecha_m3 As String) As String
        ' Parses day/month/year with the invariant culture, so the slash separators are matched
        ' literally whatever the server locale is, and emits year-month-day for the fecha_d
        ' column. Text in any other shape throws FormatException, which hist_dat_gps catches in
        ' its outer handler.
        Return DateTime.ParseExact(fecha_m3, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' The result stays at its default False unless the insert succeeds. Every failure after
    ''' unpacking is logged rather than raised.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m3 As Object()) As Boolean
        ' Positions 0 to 14 are fixed. An array with fewer than 15 elements throws
        ' IndexOutOfRangeException here, outside any Try, so the exception reaches the caller.
        Dim cont_vehi As Object = array_hist_dat_gps_m3(0)
        Dim num_part_gps As Object = array_hist_dat_gps_m3(1)
        Dim nombre_gps As Object = array_hist_dat_gps_m3(2)
        Dim particion_gps As Object = array_hist_dat_gps_m3(3)
        Dim hora_gps As Object = array_hist_dat_gps_m3(4)
        Dim fecha_gps As Object = array_hist_dat_gps_m3(5)
        Dim latitud_gps As Object = array_hist_dat_gps_m3(6)
        Dim longitud_gps As Object = array_hist_dat_gps_m3(7)
        Dim codigo_gps As Object = array_hist_dat_gps_m3(8)
        Dim tipo_gps As Object = array_hist_dat_gps_m3(9)
        Dim descripcion_gps As Object = array_hist_dat_gps_m3(10)
        Dim prioridad_gps As Object = array_hist_dat_gps_m3(11)
        Dim receptor_gps As Object = array_hist_dat_gps_m3(12)
        Dim linea_gps As Object = array_hist_dat_gps_m3(13)
        Dim id_disp_gps As Object = array_hist_dat_gps_m3(14)

        Dim registra_datex As String
        Dim registra_timex As String

        Dim dbs_nom As New ADODB.Connection
        Try
            registra_datex = fecha_format(fecha_gps)
            ' Date.Parse uses the current culture, and the output is in 24-hour form, so "2:05:09
            ' PM" becomes "14:05:09".
            registra_timex = Format(Date.Parse(hora_gps), "HH:mm:ss")
            ' hist_cuenta must receive cont_vehi before the next line replaces it with the value
            ' from val_cuenta_id.
            Call hist_cuenta(registra_datex, registra_timex, cont_vehi, nombre_gps, particion_gps, num_part_gps, codigo_gps, tipo_gps, descripcion_gps)
            ' The value returned here is what is stored in cuenta_mst and written to the error
            ' logs below.
            cont_vehi = val_cuenta_id(cont_vehi)

            ' The name is checked against schemata, so it names a schema (database) rather than a
            ' table.
            Dim nom_tabla As String = "hst_gps"
            Dim lista_lector_max As Recordset

' Target of the retry jump from the Catch below. The schema check runs again after each reconnect
' of base_ver, with no limit on attempts.
intento_0103:
            lista_lector_max = New Recordset
            Try
                ' An empty result (EOF) means the schema does not exist yet.
                lista_lector_max.Open("select schema_name from schemata WHERE schema_name = '" & nom_tabla & "'", base_ver)

                If lista_lector_max.EOF = True Then
                    ' dbs_nom is opened only when crear_basdat returns True. Otherwise it stays
                    ' unopened, and each Execute below fails into its own Catch, so the function
                    ' returns False.
                    If crear_basdat(base_ver, nom_tabla) = True Then
                        If carga_db(dbs_nom, nom_tabla) = True Then
                        End If
                    End If
                Else
                    Call carga_db(dbs_nom, nom_tabla)
                End If

                lista_lector_max.Close()
                lista_lector_max = Nothing
            Catch ex As Exception
                Err.Clear()
                If IsNothing(lista_lector_max) = False Then
                    If lista_lector_max.State > 0 Then
                        lista_lector_max.Close()
                    Else
                        lista_lector_max = Nothing
                    End If
                End If
                If IsNothing(base_ver) = False Then
                    If base_ver.State > 0 Then
                        base_ver.Close()
                    Else
                        base_ver = Nothing
                    End If
                End If
                ' Rebuilds base_ver before the check is tried again.
                Call base_datver()
                GoTo intento_0103
            End Try

            Try
                ' id is a serial column, so every inserted event gets its own key. The other
                ' columns accept NULL.
                dbs_nom.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_gps - Crear tabla -  " & cont_vehi & " - " & nombre_gps & " num_part: " & num_part_gps & " codigo: " & codigo_gps & " particion:" & particion_gps & " descrip: " & descripcion_gps)
            End Try

            Try
                ' Adds a column that tables created without it would lack. Any error, such as the
                ' column already existing, is ignored.
                dbs_nom.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try

            Try
                dbs_nom.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception

            End Try

            Try
                dbs_nom.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception

            End Try

            Try
                ' fecha and hora take the module-level fecha_mon and hora_mon, while fecha_d and
                ' hora_d hold the date and time from the GPS report.
                dbs_nom.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" & escapa_sql_m3(cont_vehi) & "','" & fecha_mon & "','" & escapa_sql_m3(prioridad_gps) & "','" & hora_mon & "','" & escapa_sql_m3(nombre_gps) & "','" & escapa_sql_m3(particion_gps) & "','" & escapa_sql_m3(tipo_gps) & "','" & escapa_sql_m3(codigo_gps) & "','" & escapa_sql_m3(descripcion_gps) & "','" & escapa_sql_m3(num_part_gps) & "','" & registra_timex & "','" & registra_datex & "','" & "Registro Automático del Sistema" & "','" & escapa_sql_m3(receptor_gps) & "','" & escapa_sql_m3(linea_gps) & "','" & escapa_sql_m3(latitud_gps) & "','" & escapa_sql_m3(longitud_gps) & "','" & escapa_sql_m3(id_disp_gps) & "')", , CommandTypeEnum.adCmdText)
                ' This is the only place the result becomes True.
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_gps - Salvar Registro -  " & cont_vehi & " - " & nombre_gps & " num_part: " & num_part_gps & " codigo: " & codigo_gps & " particion:" & particion_gps & " descrip: " & descripcion_gps)
            End Try

            ' Normal-path cleanup. The connection is closed only if its State shows it open.
            If IsNothing(dbs_nom) = False Then
                If dbs_nom.State > 0 Then
                    dbs_nom.Close()
                End If
                dbs_nom = Nothing
            End If
        Catch ex As Exception
            ' Reached on a date or time parse failure or on an exception from hist_cuenta or
            ' val_cuenta_id. Nothing is inserted in those cases.
            Err.Clear()
            If IsNothing(dbs_nom) = False Then
                If dbs_nom.State > 0 Then
                    dbs_nom.Close()
                End If
                dbs_nom = Nothing
            End If
            Call errors_log(ex.Message, "Servidor - Module2.3 - hist_dat_gps" & cont_vehi & " - " & nombre_gps & " num_part: " & num_part_gps & " codigo: " & codigo_gps & " particion:" & particion_gps & " descrip: " & descripcion_gps)
        End Try

    End Function

    ''' <summary>
    ''' Only the first matching branch adds text, in the order ID, RG, SDI, TIME, SKED, LEVEL, PH,
    ''' ICF, PT. When every value is 0 or less, the result is an empty string. After an exception,
    ''' which is logged, the function returns the text built so far.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m3 As String, ByVal num_part_m3 As Integer, ByVal id_bosh_m3 As Integer, ByVal level_bosh_m3 As Integer, ByVal value_bosh_m3 As Integer, ByVal ph_bosch_m3 As Integer, ByVal cf_bosch_m3 As Integer, ByVal rg_bosch_m3 As Integer, ByVal pi_bosch_m3 As Integer, ByVal ai_bosch_m3 As Integer, ByVal ti_bosch_m3 As Integer, ByVal pa_bosch_m3 As Integer, ByVal pt_bosch_m3 As Integer) As String
        ' Starting empty lets the Catch return whatever text had been appended before the failure.
        Dim bosch_msj As String = ""
        Dim lista_bosch As New Recordset
        Try
            ' A positive id always adds the CRD part, even when no user matches. TIME and SKED are
            ' added alongside the ID only in this branch. With id 0, rg 2 and pi 5 the result is "
            ' - RG:2 - SDI:5".
            If id_bosh_m3 > 0 Then
                ' The numeric id is compared as quoted text against usr. Only the first matching
                ' row supplies the name.
                lista_bosch.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m3 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If lista_bosch.EOF = False Then
                    bosch_msj += " - ID: " & lista_bosch.Fields("nombre").Value.ToString & " - " & id_bosh_m3
                End If
                lista_bosch.Close()
                lista_bosch = Nothing
                bosch_msj += " - CRD: " & id_bosh_m3
                If ti_bosch_m3 > 0 Then
                    bosch_msj += " - TIME:" & ti_bosch_m3
                End If
                If ai_bosch_m3 > 0 Then
                    bosch_msj += " - SKED:" & ai_bosch_m3
                End If
            ElseIf rg_bosch_m3 > 0 Then
                bosch_msj += " - RG:" & rg_bosch_m3
                If pi_bosch_m3 > 0 Then
                    bosch_msj += " - SDI:" & pi_bosch_m3
                End If
            ElseIf pi_bosch_m3 > 0 Then
                bosch_msj += " - SDI:" & pi_bosch_m3
            ElseIf ti_bosch_m3 > 0 Then
                bosch_msj += " - TIME:" & ti_bosch_m3
            ElseIf ai_bosch_m3 > 0 Then
                bosch_msj += " - SKED:" & ai_bosch_m3
            ElseIf level_bosh_m3 > 0 Then
                bosch_msj += " - LEVEL:" & level_bosh_m3
                ' VALUE takes precedence over PATH. With level 4, value 0 and pa 7 the result is "
                ' - LEVEL:4 - PATH:7".
                If value_bosh_m3 > 0 Then
                    bosch_msj += " - VALUE:" & value_bosh_m3
                ElseIf pa_bosch_m3 > 0 Then
                    bosch_msj += " - PATH:" & pa_bosch_m3
                End If
            ElseIf ph_bosch_m3 > 0 Then
                bosch_msj += " - PH:" & ph_bosch_m3
            ElseIf cf_bosch_m3 > 0 Then
                bosch_msj += " - ICF:" & cf_bosch_m3
            ElseIf pt_bosch_m3 > 0 Then
                bosch_msj += " - PT:" & pt_bosch_m3
            End If

            Return bosch_msj
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - mensaje_bosch - " & cuenta_mst_m3)
            ' Closes the lookup recordset only if the exception left it open.
            If lista_bosch IsNot Nothing AndAlso lista_bosch.State > 0 Then lista_bosch.Close()
            Return bosch_msj
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of the pop_up_cam row for this account and zone as text. It returns "0" when
    ''' no camera is configured, when no pop-up row is found, or when a query fails.
    ''' </summary>
    Private Function verifica_camera_ip_m3(ByVal cuenta_m3 As String, ByVal us_zn_m3 As String) As String
        ' Runs outside the Try, so a zone that is not numeric throws to the caller. "007" becomes
        ' 7, which matches the SQL cast of a stored "7" or "007".
        Dim camera_cuenta_m3 As Integer = CInt(us_zn_m3)
        verifica_camera_ip_m3 = "0"
        Try
            Dim lista_cuenta_camera As New Recordset
            ' Only the first camera row for the account and zone is used.
            lista_cuenta_camera.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & escapa_sql_m3(cuenta_m3) & "' and CAST(zona AS SIGNED) = " & camera_cuenta_m3, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If lista_cuenta_camera.EOF = False Then

                Try
                    If IsDBNull(lista_cuenta_camera.Fields("vlc_player").Value) = False Then
                        ' A pop-up row is queued only when the stored vlc_player text is exactly
                        ' "True".
                        If lista_cuenta_camera.Fields("vlc_player").Value.ToString = "True" Then
                            ' The SELECT ... WHERE NOT EXISTS form inserts the row only when an
                            ' identical pop-up row is not already present, so repeated events for
                            ' the same camera add nothing. The zone is written as the value cast
                            ' to a signed number.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & escapa_sql_m3(lista_cuenta_camera.Fields("cuenta_mst").Value.ToString) & "','" & escapa_sql_m3(lista_cuenta_camera.Fields("direccion_IP").Value.ToString) & "','" & escapa_sql_m3(lista_cuenta_camera.Fields("chrome").Value.ToString) & "' as a,'" & escapa_sql_m3(lista_cuenta_camera.Fields("vlc_player").Value.ToString) & "' as b,'" & escapa_sql_m3(lista_cuenta_camera.Fields("usuario").Value.ToString) & "' as c,'" & escapa_sql_m3(lista_cuenta_camera.Fields("password").Value.ToString) & "' as d,'" & escapa_sql_m3(lista_cuenta_camera.Fields("grabador").Value.ToString) & "' as e,'" & escapa_sql_m3(lista_cuenta_camera.Fields("area").Value.ToString) & "','" & escapa_sql_m3(lista_cuenta_camera.Fields("tmp_zone").Value.ToString) & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & escapa_sql_m3(lista_cuenta_camera.Fields("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & escapa_sql_m3(lista_cuenta_camera.Fields("direccion_IP").Value.ToString) & "' and chrome = '" & escapa_sql_m3(lista_cuenta_camera.Fields("chrome").Value.ToString) & "' and vlc_player = '" & escapa_sql_m3(lista_cuenta_camera.Fields("vlc_player").Value.ToString) & "' and usuario = '" & escapa_sql_m3(lista_cuenta_camera.Fields("usuario").Value.ToString) & "' and password = '" & escapa_sql_m3(lista_cuenta_camera.Fields("password").Value.ToString) & "' and grabador = '" & escapa_sql_m3(lista_cuenta_camera.Fields("grabador").Value.ToString) & "' and area = '" & escapa_sql_m3(lista_cuenta_camera.Fields("area").Value.ToString) & "' and zona = '" & escapa_sql_m3(lista_cuenta_camera.Fields("tmp_zone").Value.ToString) & "') limit 1")
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m3  - insert into    - " & ex.Message)
                End Try


                Dim lista_camera As New Recordset
                Try
                    ' Looks up the pop-up row by account and zone alone, so it can return the id
                    ' of a row that existed before this call, even when vlc_player was not "True".
                    lista_camera.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & escapa_sql_m3(cuenta_m3) & "' and CAST(zona AS SIGNED) = " & camera_cuenta_m3, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If lista_camera.EOF = False Then
                        Dim cam_ip_ids As String = lista_camera.Fields("id").Value.ToString
                        lista_camera.Close()
                        lista_camera = Nothing
                        lista_cuenta_camera.Close()
                        lista_cuenta_camera = Nothing
                        ' Both recordsets are closed before this early return.
                        Return cam_ip_ids
                    Else
                        If IsNothing(lista_camera) = False Then
                            If lista_camera.State > 0 Then
                                lista_camera.Close()
                            End If
                            lista_camera = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m3  - select popupcam    - " & ex.Message)
                    If IsNothing(lista_camera) = False Then
                        If lista_camera.State > 0 Then
                            lista_camera.Close()
                        End If
                        lista_camera = Nothing
                    End If
                End Try

            End If
            ' Reached when there is no camera row, when no pop-up row matched, or after a pop-up
            ' query failed. The result then stays "0".
            lista_cuenta_camera.Close()
            lista_cuenta_camera = Nothing

        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m3  - consulta    - " & ex.Message)
        End Try


    End Function

    Private Function escapa_sql_m3(ByVal valor As Object) As String
        ' Concatenating with "" turns Nothing into an empty string. Backslashes are doubled before
        ' quotes, so "it's a\b" becomes "it''s a\\b".
        Return Replace(Replace("" & valor, "\", "\\"), "'", "''")
    End Function


End Module
