Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System
Imports System.Globalization

Partial Module Module2_6

    ''' <summary>
    ''' Files one GPS device alarm in the hst_gps history database, builds detail text for an alarm
    ''' panel event, and queues a camera pop-up for an alarmed zone. hist_dat_gps unpacks a
    ''' fifteen-item event array and converts its date and time. It makes sure the schema exists
    ''' through base_ver, ensures the historia table and its later columns on the connection
    ''' prepared by carga_db, then inserts the row through comando_param. verifica_camera_ip_m6 also
    ''' binds through comando_param against dbs, as does the user lookup in mensaje_bosch.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m6 As String) As String

        ' ParseExact accepts only day/month/four-digit-year text with two-digit day and month, so
        ' a value such as a single-digit day throws FormatException to the caller; the result is
        ' reordered to year-month-day for the database.
        Dim fecha_final_m6 As DateTime = DateTime.ParseExact(fecha_m6, "dd/MM/yyyy", CultureInfo.InvariantCulture)
        Return fecha_final_m6.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)

    End Function

    Private Function comando_param(ByVal conexion As ADODB.Connection, ByVal consulta As String, ByVal ParamArray valores As Object()) As ADODB.Command

        ' Builds a text command whose parameters are positional: each value fills the next ?
        ' marker in the order given, since every parameter is created with an empty name.
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = consulta
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull both become empty text, so a missing value is stored as an empty
            ' string rather than SQL NULL.
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then
                texto = CStr(valor)
            End If
            ' Every value is sent as adVarWChar sized to its own text, with a floor of 1 because a
            ' zero size is not accepted for an empty string; for example "ABC" gets size 3 and
            ' Nothing gets size 1.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return comando

    End Function

    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m6() As Object) As Boolean


        ' The caller's array must hold at least fifteen items in this fixed order; index 4 is the
        ' event time text and index 5 the event date text.
        Dim id = array_hist_dat_gps_m6(0)
        Dim num_part = array_hist_dat_gps_m6(1)
        Dim nombre = array_hist_dat_gps_m6(2)
        Dim particion = array_hist_dat_gps_m6(3)
        Dim hora_d_m6 = array_hist_dat_gps_m6(4)
        Dim fecha_d_m6 = array_hist_dat_gps_m6(5)
        Dim latitud = array_hist_dat_gps_m6(6)
        Dim longitud = array_hist_dat_gps_m6(7)
        Dim codigo = array_hist_dat_gps_m6(8)
        Dim tipo = array_hist_dat_gps_m6(9)
        Dim descrip = array_hist_dat_gps_m6(10)
        Dim prioridad = array_hist_dat_gps_m6(11)
        Dim recep = array_hist_dat_gps_m6(12)
        Dim linea = array_hist_dat_gps_m6(13)
        Dim id_disp = array_hist_dat_gps_m6(14)

        Dim fechas As String
        Dim hora As String
        Dim base_consulta As New ADODB.Connection
        Try
            fechas = fecha_format(fecha_d_m6)
            ' Date.Parse uses the current culture, then the time is rewritten in 24-hour form, so
            ' "2:05 PM" becomes "14:05:00".
            hora = Format(Date.Parse(hora_d_m6), "HH:mm:ss")

            ' hist_cuenta receives the id exactly as it arrived; only afterwards is id replaced by
            ' the value from val_cuenta_id, and that replaced value is what goes into cuenta_mst.
            hist_cuenta(fechas, hora, id, nombre, particion, num_part, codigo, tipo, descrip)
            id = val_cuenta_id(id)
            Dim val_schema As String = "hst_gps"

BanderaSQL1:
            Dim rs_sql1 As New ADODB.Recordset
            Try
                ' Looks up the hst_gps schema through base_ver; an empty result means the schema
                ' must be created before carga_db can prepare base_consulta on it.
                rs_sql1.Open("select schema_name from schemata WHERE schema_name = '" & val_schema & "'", base_ver)
                If rs_sql1.EOF Then
                    ' carga_db runs only when crear_basdat reports success, so a failed creation
                    ' leaves base_consulta unprepared and the table statements below fail into
                    ' their own handlers.
                    If crear_basdat(base_ver, val_schema) = True Then
                        If carga_db(base_consulta, val_schema) = True Then
                        End If
                    End If
                Else
                    carga_db(base_consulta, val_schema)
                End If
                rs_sql1.Close()
                rs_sql1 = Nothing

            Catch ex_sql1 As Exception
                ' Any failure of the schema check closes the recordset and base_ver, calls
                ' base_datver, and jumps back to the label to repeat the whole check.
                Err.Clear()
                If rs_sql1 IsNot Nothing Then
                    If rs_sql1.State > 0 Then
                        rs_sql1.Close()
                    Else
                        rs_sql1 = Nothing
                    End If
                End If

                If base_ver IsNot Nothing Then
                    If base_ver.State > 0 Then
                        base_ver.Close()
                    Else
                        base_ver = Nothing
                    End If
                End If
                Call base_datver()

                GoTo BanderaSQL1
            End Try


            Try
                ' The if-not-exists form lets this run on every event without failing once the
                ' table is present; id is a serial column, so the insert below never supplies it.
                base_consulta.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_gps - Crear tabla -  " & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try
            Try
                ' These three statements add receptor, linea and id_disp to a historia table that
                ' lacks them; when a column already exists the statement fails and the empty Catch
                ' swallows it, so they are safe to repeat on every call.
                base_consulta.Execute("alter table historia  add receptor VARCHAR(5) NULL")

            Catch ex As Exception
            End Try
            Try
                base_consulta.Execute("alter table historia  add linea VARCHAR(5) NULL")

            Catch ex As Exception
            End Try
            Try
                base_consulta.Execute("alter table historia  add id_disp VARCHAR(45) NULL")

            Catch ex As Exception
            End Try

            Try
                ' The eighteen ? markers match the eighteen values in column order: fecha and hora
                ' take fecha_mon and hora_mon, while fecha_d and hora_d take the converted event
                ' date and time, and opr is always the fixed automatic-record text.
                Dim cmd_insert As ADODB.Command = comando_param(base_consulta, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", id, fecha_mon, prioridad, hora_mon, nombre, particion, tipo, codigo, descrip, num_part, hora, fechas, "Registro Automático del Sistema", recep, linea, latitud, longitud, id_disp)
                cmd_insert.Execute()

                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_gps - Salvar Registro -  " & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' The connection is closed and released after the insert whether it succeeded or was
            ' logged as failed.
            If base_consulta IsNot Nothing Then
                If base_consulta.State > 0 Then
                    base_consulta.Close()
                End If
                base_consulta = Nothing
            End If

        Catch ex As Exception
            Err.Clear()
            ' An unexpected failure anywhere after the date conversion still releases
            ' base_consulta before logging the event details.
            If base_consulta IsNot Nothing Then
                If base_consulta.State > 0 Then
                    base_consulta.Close()
                End If
                base_consulta = Nothing
            End If
            errors_log(ex.Message, "Servidor - Module2.6 - hist_dat_gps" & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try


    End Function
    Private Function mensaje_bosch(ByVal cuenta_mst_m6 As String, ByVal num_part_m6 As Integer, ByVal id_bosh_m6 As Integer, ByVal level_bosh_m6 As Integer, ByVal value_bosh_m6 As Integer, ByVal ph_bosch_m6 As Integer, ByVal cf_bosch_m6 As Integer, ByVal rg_bosch_m6 As Integer, ByVal pi_bosch_m6 As Integer, ByVal ai_bosch_m6 As Integer, ByVal ti_bosch_m6 As Integer, ByVal pa_bosch_m6 As Integer, ByVal pt_bosch_m6 As Integer) As String

        ' Only one branch of the chain below contributes text, chosen by the first nonzero field
        ' in the order user id, RG, SDI, TIME, SKED, LEVEL, PH, ICF, PT; the result is an empty
        ' string when all are zero.
        Dim mensaje As String = ""

        Dim rs_id_bosh As New ADODB.Recordset
        Try

            If id_bosh_m6 > 0 Then

                ' Looks up the user name for the card id; when no user matches, only the CRD part
                ' is added.
                rs_id_bosh.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m6 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_id_bosh.EOF = False Then
                    mensaje = mensaje & " - ID: " & rs_id_bosh.Fields("nombre").Value.ToString & " - " & id_bosh_m6
                End If
                rs_id_bosh.Close()
                rs_id_bosh = Nothing
                ' CRD is added whether or not the lookup found a name, so a known user of id 12
                ' named Ana yields " - ID: Ana - 12 - CRD: 12".
                mensaje = mensaje & " - CRD: " & id_bosh_m6

                If ti_bosch_m6 > 0 Then
                    mensaje = mensaje & " - TIME:" & ti_bosch_m6
                End If
                If ai_bosch_m6 > 0 Then
                    mensaje = mensaje & " - SKED:" & ai_bosch_m6
                End If
            ElseIf rg_bosch_m6 > 0 Then
                mensaje = mensaje & " - RG:" & rg_bosch_m6
                If pi_bosch_m6 > 0 Then
                    mensaje = mensaje & " - SDI:" & pi_bosch_m6
                End If

            ElseIf pi_bosch_m6 > 0 Then
                mensaje = mensaje & " - SDI:" & pi_bosch_m6

            ElseIf ti_bosch_m6 > 0 Then
                mensaje = mensaje & " - TIME:" & ti_bosch_m6

            ElseIf ai_bosch_m6 > 0 Then
                mensaje = mensaje & " - SKED:" & ai_bosch_m6

            ElseIf level_bosh_m6 > 0 Then

                mensaje = mensaje & " - LEVEL:" & level_bosh_m6
                ' Within the LEVEL branch VALUE is preferred over PATH, so level 2, value 0, path
                ' 5 yields " - LEVEL:2 - PATH:5".
                If value_bosh_m6 > 0 Then
                    mensaje = mensaje & " - VALUE:" & value_bosh_m6
                ElseIf pa_bosch_m6 > 0 Then
                    mensaje = mensaje & " - PATH:" & pa_bosch_m6
                End If

            ElseIf ph_bosch_m6 > 0 Then
                mensaje = mensaje & " - PH:" & ph_bosch_m6
            ElseIf cf_bosch_m6 > 0 Then
                mensaje = mensaje & " - ICF:" & cf_bosch_m6
            ElseIf pt_bosch_m6 > 0 Then
                mensaje = mensaje & " - PT:" & pt_bosch_m6
            End If
            Return mensaje
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - mensaje_bosch - " & cuenta_mst_m6)
            If rs_id_bosh IsNot Nothing AndAlso rs_id_bosh.State > 0 Then rs_id_bosh.Close()
            Return mensaje

        End Try

    End Function
    Private Function verifica_camera_ip_m6(ByVal cuenta_m6 As String, ByVal us_zn_m6 As String) As String

        ' The zone text is converted to Integer before the Try, so non-numeric text throws to the
        ' caller; because it is an Integer, only digits reach the concatenated SQL.
        Dim us_area_nv As Integer = us_zn_m6
        ' "0" is the result whenever no matching camera or no queued pop-up is found, or a query
        ' fails.
        verifica_camera_ip_m6 = "0"


        Try
            Dim rs_verifica_camaraip As New ADODB.Recordset
            ' Zones are compared as signed integers on both sides, so a stored zone "05" matches a
            ' requested zone of 5; only the first matching camera row is used.
            rs_verifica_camaraip.Open(comando_param(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_area_nv, cuenta_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_verifica_camaraip.EOF = False Then
                Try
                    If IsDBNull(rs_verifica_camaraip.Fields("vlc_player").Value) = False Then
                        ' A pop-up is queued only when vlc_player holds the exact text "True";
                        ' otherwise the lookup of an already queued pop-up below still runs.
                        If rs_verifica_camaraip.Fields("vlc_player").Value.ToString() = "True" Then

                            ' The first nine values form the candidate row and the second nine
                            ' repeat them for the not-exists test, so an identical pop-up already
                            ' queued is not inserted twice; limit 1 caps the insert at one row.
                            Dim cmd_popup As ADODB.Command = comando_param(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1",
                                rs_verifica_camaraip.Fields("cuenta_mst").Value.ToString(), rs_verifica_camaraip.Fields("direccion_IP").Value.ToString(), rs_verifica_camaraip.Fields("chrome").Value.ToString(), rs_verifica_camaraip.Fields("vlc_player").Value.ToString(), rs_verifica_camaraip.Fields("usuario").Value.ToString(), rs_verifica_camaraip.Fields("password").Value.ToString(), rs_verifica_camaraip.Fields("grabador").Value.ToString(), rs_verifica_camaraip.Fields("area").Value.ToString(), rs_verifica_camaraip.Fields("tmp_zone").Value.ToString(),
                                rs_verifica_camaraip.Fields("cuenta_mst").Value.ToString(), rs_verifica_camaraip.Fields("direccion_IP").Value.ToString(), rs_verifica_camaraip.Fields("chrome").Value.ToString(), rs_verifica_camaraip.Fields("vlc_player").Value.ToString(), rs_verifica_camaraip.Fields("usuario").Value.ToString(), rs_verifica_camaraip.Fields("password").Value.ToString(), rs_verifica_camaraip.Fields("grabador").Value.ToString(), rs_verifica_camaraip.Fields("area").Value.ToString(), rs_verifica_camaraip.Fields("tmp_zone").Value.ToString())
                            cmd_popup.Execute()
                        End If
                    End If

                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m6  - insert into    - " & ex.Message)
                End Try

                Dim rs_verifica_popup As New ADODB.Recordset

                Try
                    ' Reads back a queued pop-up for this account and zone, whether inserted just
                    ' now or earlier, and returns the id of the first row found.
                    rs_verifica_popup.Open(comando_param(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & us_area_nv, cuenta_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_verifica_popup.EOF = False Then
                        Dim popup_id = rs_verifica_popup.Fields("id").Value.ToString

                        rs_verifica_popup.Close()
                        rs_verifica_popup = Nothing

                        verifica_camera_ip_m6 = popup_id
                        rs_verifica_camaraip.Close()
                        rs_verifica_camaraip = Nothing
                        Exit Function
                    Else
                        If rs_verifica_popup IsNot Nothing Then
                            If rs_verifica_popup.State > 0 Then
                                rs_verifica_popup.Close()
                            End If
                            rs_verifica_popup = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m6  - select popupcam    - " & ex.Message)
                    If rs_verifica_popup IsNot Nothing Then
                        If rs_verifica_popup.State > 0 Then
                            rs_verifica_popup.Close()
                        End If
                        rs_verifica_popup = Nothing
                    End If
                End Try

            End If
            rs_verifica_camaraip.Close()
            rs_verifica_camaraip = Nothing

        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m6  - consulta    - " & ex.Message)
        End Try

    End Function


End Module
