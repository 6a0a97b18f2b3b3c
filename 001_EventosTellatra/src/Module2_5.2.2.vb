' Records GPS-tagged events into a historia table in the hst_gps schema, builds a text suffix from
' Bosch panel event fields, and resolves a pop-up camera id for an account and zone. hist_dat_gps
' unpacks a positional array and normalizes its date and time with fecha_format. It then makes
' sure the schema, table and columns exist before inserting one row. mensaje_bosch and
' verifica_camera_ip_m5 read through the dbs connection. All SQL is built by string concatenation,
' with text values passed through texto_sql_m5. Errors are caught and logged rather than thrown,
' except the zone conversion at the start of verifica_camera_ip_m5.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Math
Imports System.Management
Imports System.IO
Imports System.IO.Ports


Partial Module Module2_5

    ''' <summary>
    ''' Converts a day/month/year date to year-month-day with the invariant culture, e.g.
    ''' "05/03/2024" becomes "2024-03-05"; input in any other layout throws FormatException to the
    ''' caller.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m5 As String) As String
        Dim sDate As String = fecha_m5
        Dim FDate As String = Date.ParseExact(sDate, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
        Return FDate
    End Function

#Region "hist_dat_gps()"
    ''' <summary>
    ''' Expects at least 15 elements in fixed positions, kept as Object so they pass unconverted to
    ''' hist_cuenta and texto_sql_m5. Returns True only when the insert succeeds; every failure path
    ''' leaves the default False.
    ''' </summary>
    Private Function hist_dat_gps(ByVal array_hist_dat_gps_m5 As Object()) As Boolean
        Dim cuenta_mst_m5 As Object = array_hist_dat_gps_m5(0)
        Dim num_part_m5 As Object = array_hist_dat_gps_m5(1)
        Dim particion_m5 As Object = array_hist_dat_gps_m5(2)
        Dim tipo_m5 As Object = array_hist_dat_gps_m5(3)
        Dim hora_d_m5 As Object = array_hist_dat_gps_m5(4)
        Dim fecha_d_m5 As Object = array_hist_dat_gps_m5(5)
        Dim codigo_m5 As Object = array_hist_dat_gps_m5(6)
        Dim descripcion_m5 As Object = array_hist_dat_gps_m5(7)
        Dim consola_m5 As Object = array_hist_dat_gps_m5(8)
        Dim latitud_m5 As Object = array_hist_dat_gps_m5(9)
        Dim longitud_m5 As Object = array_hist_dat_gps_m5(10)
        Dim operador_m5 As Object = array_hist_dat_gps_m5(11)
        Dim comentario_m5 As Object = array_hist_dat_gps_m5(12)
        Dim receptor_m5 As Object = array_hist_dat_gps_m5(13)
        Dim linea_m5 As Object = array_hist_dat_gps_m5(14)

        Dim fecha_transc_m5 As String
        Dim hora_transc_m5 As String


        Dim cn As New ADODB.Connection
        Try
            ' Both conversions run before anything is written, so a malformed date or time jumps
            ' to the outer Catch and nothing is stored. DateTime.Parse uses the current culture
            ' and the result keeps 24-hour time, e.g. "3:05 PM" becomes "15:05:00".
            fecha_transc_m5 = fecha_format(fecha_d_m5)
            hora_transc_m5 = Format(DateTime.Parse(hora_d_m5), "HH:mm:ss")
            ' hist_cuenta receives the account value as given; val_cuenta_id replaces it
            ' afterwards, so the insert and the log messages below use the replaced value.
            hist_cuenta(fecha_transc_m5, hora_transc_m5, cuenta_mst_m5, particion_m5, tipo_m5, num_part_m5, consola_m5, latitud_m5, longitud_m5)
            cuenta_mst_m5 = val_cuenta_id(cuenta_mst_m5)


            ' Schema that holds historia; it is checked and, if needed, created below.
            Dim base_name As String = "hst_gps"

            Dim rs_nm1 As ADODB.Recordset
            ' Retries without limit: any error in the schema check closes the recordset and
            ' base_ver, calls base_datver and tries again, so the loop only exits after a check
            ' completes.
            While True

                rs_nm1 = New ADODB.Recordset
                Try
                    rs_nm1.Open("select schema_name from schemata WHERE schema_name = '" & base_name & "'", base_ver)
                    ' EOF means no schema named hst_gps was found; it is created first, and cn is
                    ' loaded only if creation reports success.
                    If rs_nm1.EOF Then
                        If crear_basdat(base_ver, base_name) Then
                            carga_db(cn, base_name)
                        End If
                    Else
                        carga_db(cn, base_name)
                    End If

                    rs_nm1.Close()
                    rs_nm1 = Nothing
                    Exit While
                Catch ex_rs_1 As Exception
                    Err.Clear()
                    If rs_nm1 IsNot Nothing Then
                        If rs_nm1.State > 0 Then rs_nm1.Close() Else rs_nm1 = Nothing
                    End If
                    If base_ver IsNot Nothing Then
                        If base_ver.State > 0 Then base_ver.Close() Else base_ver = Nothing
                    End If
                    Call base_datver()
                End Try
            End While

            Try
                ' Table creation is idempotent; a failure is logged, but the column additions and
                ' the insert are still attempted.
                cn.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m5 & " - " & particion_m5 & " num_part: " & num_part_m5 & " codigo: " & consola_m5 & " particion:" & tipo_m5 & " descrip: " & longitud_m5)
            End Try

            'agrega el campo receptor
            Try
                ' Each ALTER runs on every call and fails once its column exists; that error is
                ' swallowed, so older tables gain receptor, linea and id_disp while current ones
                ' are unchanged.
                cn.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception
            End Try

            'agrega el campo linea
            Try
                cn.Execute("alter table historia  add linea VARCHAR(5) NULL")
            Catch ex As Exception
            End Try

            'agrega el campo id_disp
            Try
                cn.Execute("alter table historia  add id_disp VARCHAR(45) NULL")
            Catch ex As Exception
            End Try


            Try
                ' Values bind to the column list by position, not by name: tipo_m5 goes into
                ' particion, latitud_m5 into tipo, consola_m5 into codigo, longitud_m5 into
                ' descripcion, comentario_m5 into receptor and linea_m5 into id_disp, while opr
                ' gets a fixed text. The log labels below follow the same mapping. Date and time
                ' values go in without texto_sql_m5.
                cn.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp" &
                          ") VALUES ('" & texto_sql_m5(cuenta_mst_m5) & "','" & fecha_mon & "','" & texto_sql_m5(operador_m5) & "','" & hora_mon & "','" & texto_sql_m5(particion_m5) & "','" & texto_sql_m5(tipo_m5) & "','" & texto_sql_m5(latitud_m5) & "','" & texto_sql_m5(consola_m5) & "','" & texto_sql_m5(longitud_m5) & "','" & texto_sql_m5(num_part_m5) & "','" & hora_transc_m5 & "','" & fecha_transc_m5 & "','" & "Registro Automático del Sistema" & "','" & texto_sql_m5(comentario_m5) & "','" & texto_sql_m5(receptor_m5) & "','" & texto_sql_m5(codigo_m5) & "','" & texto_sql_m5(descripcion_m5) & "','" & texto_sql_m5(linea_m5) & "')", , ADODB.CommandTypeEnum.adCmdText)
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m5 & " - " & particion_m5 & " num_part: " & num_part_m5 & " codigo: " & consola_m5 & " particion:" & tipo_m5 & " descrip: " & longitud_m5)
            End Try

            ' cn is closed here and in the outer Catch, guarded by State, so a connection that was
            ' never opened is skipped.
            If cn IsNot Nothing Then If cn.State > 0 Then cn.Close()
            cn = Nothing
        Catch ex As Exception
            Err.Clear()

            If cn IsNot Nothing Then If cn.State > 0 Then cn.Close()
            cn = Nothing


            errors_log(ex.Message, "Servidor - Module2.5 - hist_dat_gps" & cuenta_mst_m5 & " - " & particion_m5 & " num_part: " & num_part_m5 & " codigo: " & consola_m5 & " particion:" & tipo_m5 & " descrip: " & longitud_m5)
        End Try

    End Function
#End Region


#Region "mensaje_bosch()"
    ''' <summary>
    ''' Builds a suffix whose parts each start with " - "; zero or negative values count as absent.
    ''' A positive id_bosh_m5 takes precedence and adds the user name, CRD, TIME and SKED. Otherwise
    ''' only the first positive field in the order RG, SDI, TIME, SKED, LEVEL, PH, ICF, PT is shown,
    ''' e.g. rg=0, pi=0, ti=5, ai=3 gives " - TIME:5". Returns "" when nothing is positive.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m5 As String, ByVal num_part_m5 As Integer, ByVal id_bosh_m5 As Integer, ByVal level_bosh_m5 As Integer, ByVal value_bosh_m5 As Integer, ByVal ph_bosch_m5 As Integer, ByVal cf_bosch_m5 As Integer, ByVal rg_bosch_m5 As Integer, ByVal pi_bosch_m5 As Integer, ByVal ai_bosch_m5 As Integer, ByVal ti_bosch_m5 As Integer, ByVal pa_bosch_m5 As Integer, ByVal pt_bosch_m5 As Integer) As String
        Dim mensaje_d As String = ""
        Dim rs_ms = New ADODB.Recordset
        Try

            If id_bosh_m5 > 0 Then
                ' The id is compared as a quoted string against usr; when no row matches, the name
                ' part is omitted but CRD is still appended.
                rs_ms.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m5 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_ms.EOF Then
                    ' With id 12 and a matching row, the text becomes " - ID: <nombre> - 12",
                    ' followed below by " - CRD: 12".
                    mensaje_d &= " - ID: " & rs_ms.Fields("nombre").Value.ToString & " - " & id_bosh_m5
                End If

                rs_ms.Close()
                ' Set to Nothing so the Catch block's null check does not close it again.
                rs_ms = Nothing

                mensaje_d &= " - CRD: " & id_bosh_m5
                If ti_bosch_m5 > 0 Then
                    mensaje_d &= " - TIME:" & ti_bosch_m5
                End If
                If ai_bosch_m5 > 0 Then
                    mensaje_d &= " - SKED:" & ai_bosch_m5
                End If
            ElseIf rg_bosch_m5 > 0 Then
                mensaje_d &= " - RG:" & rg_bosch_m5
                ' Under RG, SDI is appended as a second part when present.
                If pi_bosch_m5 > 0 Then
                    mensaje_d &= " - SDI:" & pi_bosch_m5
                End If
            ElseIf pi_bosch_m5 > 0 Then
                mensaje_d &= " - SDI:" & pi_bosch_m5
            ElseIf ti_bosch_m5 > 0 Then
                mensaje_d &= " - TIME:" & ti_bosch_m5
            ElseIf ai_bosch_m5 > 0 Then
                mensaje_d &= " - SKED:" & ai_bosch_m5
            ElseIf level_bosh_m5 > 0 Then
                mensaje_d &= " - LEVEL:" & level_bosh_m5

                ' Under LEVEL, VALUE wins over PATH, so at most one of them is added.
                If value_bosh_m5 > 0 Then
                    mensaje_d &= " - VALUE:" & value_bosh_m5
                ElseIf pa_bosch_m5 > 0 Then
                    mensaje_d &= " - PATH:" & pa_bosch_m5
                End If

            ElseIf ph_bosch_m5 > 0 Then
                mensaje_d &= " - PH:" & ph_bosch_m5
            ElseIf cf_bosch_m5 > 0 Then
                mensaje_d &= " - ICF:" & cf_bosch_m5
            ElseIf pt_bosch_m5 > 0 Then
                mensaje_d &= " - PT:" & pt_bosch_m5
            End If


            Return mensaje_d
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - mensaje_bosch - " & cuenta_mst_m5)
            ' Returns whatever was built before the failure, so a failed user lookup yields an
            ' empty or partial suffix instead of an exception.
            If rs_ms IsNot Nothing AndAlso rs_ms.State > 0 Then rs_ms.Close()
            Return mensaje_d
        End Try

    End Function

#End Region

#Region "verifica_camera_ip_m5()"
    ''' <summary>
    ''' Returns the pop_up_cam id for the account and numeric zone, or "0" when there is no camera
    ''' row, no pop-up row or an error. The zone string is converted before the Try, so a
    ''' non-numeric value throws to the caller.
    ''' </summary>
    Private Function verifica_camera_ip_m5(ByVal cuenta_m5 As String, ByVal us_zn_m5 As String) As String
        Dim id_p_up_cam_m5 As String = "0"
        Dim zona_a_m5 As Integer = CInt(us_zn_m5)
        Try
            Dim rs_ipcam_m5 As New ADODB.Recordset
            ' Zones are compared as signed integers in SQL, so stored zone text "07" matches
            ' us_zn_m5 "7". Only the first matching camaraip row is used.
            rs_ipcam_m5.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & texto_sql_m5(cuenta_m5) & "' and CAST(zona AS SIGNED) = " & zona_a_m5 & "", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_ipcam_m5.EOF Then

                Try
                    If Not IsDBNull(rs_ipcam_m5.Fields("vlc_player").Value) Then
                        ' Only camera rows whose vlc_player text is exactly "True" are copied into
                        ' pop_up_cam.
                        If rs_ipcam_m5.Fields("vlc_player").Value.ToString = "True" Then
                            ' INSERT ... SELECT from a derived table with NOT EXISTS adds the row
                            ' only when an identical one is absent, so repeated events for the
                            ' same camera do not create duplicates.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (" & _
                                        "select '" & texto_sql_m5(rs_ipcam_m5.Fields("cuenta_mst").Value.ToString) & "','" & texto_sql_m5(rs_ipcam_m5.Fields("direccion_IP").Value.ToString) & "','" & texto_sql_m5(rs_ipcam_m5.Fields("chrome").Value.ToString) & "' as a,'" & texto_sql_m5(rs_ipcam_m5.Fields("vlc_player").Value.ToString) & "' as b,'" & texto_sql_m5(rs_ipcam_m5.Fields("usuario").Value.ToString) & "' as c,'" & texto_sql_m5(rs_ipcam_m5.Fields("password").Value.ToString) & "' as d,'" & texto_sql_m5(rs_ipcam_m5.Fields("grabador").Value.ToString) & "' as e,'" & texto_sql_m5(rs_ipcam_m5.Fields("area").Value.ToString) & "','" & texto_sql_m5(rs_ipcam_m5.Fields("tmp_zone").Value.ToString) & "' as f" & _
                                        ") as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & texto_sql_m5(rs_ipcam_m5.Fields("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & texto_sql_m5(rs_ipcam_m5.Fields("direccion_IP").Value.ToString) & "' and chrome = '" & texto_sql_m5(rs_ipcam_m5.Fields("chrome").Value.ToString) & "' and vlc_player = '" & texto_sql_m5(rs_ipcam_m5.Fields("vlc_player").Value.ToString) & "' and usuario = '" & texto_sql_m5(rs_ipcam_m5.Fields("usuario").Value.ToString) & "' and password = '" & texto_sql_m5(rs_ipcam_m5.Fields("password").Value.ToString) & "' and grabador = '" & texto_sql_m5(rs_ipcam_m5.Fields("grabador").Value.ToString) & "' and area = '" & texto_sql_m5(rs_ipcam_m5.Fields("area").Value.ToString) & "' and zona = '" & texto_sql_m5(rs_ipcam_m5.Fields("tmp_zone").Value.ToString) & "') limit 1")
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m5  - insert into    - " & ex.Message)
                End Try

                Dim rs_popupcam_m5 As New ADODB.Recordset
                Try
                    ' Runs even when nothing was inserted, so a pop-up row left by an earlier call
                    ' is still found; the id of the first match is returned.
                    rs_popupcam_m5.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & texto_sql_m5(cuenta_m5) & "' and CAST(zona AS SIGNED) = " & zona_a_m5 & "", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_popupcam_m5.EOF Then
                        Dim id As String = rs_popupcam_m5.Fields("id").Value.ToString
                        rs_popupcam_m5.Close()
                        rs_popupcam_m5 = Nothing

                        id_p_up_cam_m5 = id
                        ' The early Return skips the close at the end of the method, so
                        ' rs_ipcam_m5 is closed here first.
                        rs_ipcam_m5.Close()
                        rs_ipcam_m5 = Nothing
                        Return id_p_up_cam_m5
                    Else
                        If rs_popupcam_m5 IsNot Nothing Then
                            If rs_popupcam_m5.State > 0 Then
                                rs_popupcam_m5.Close()
                            End If
                            rs_popupcam_m5 = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m5  - select popupcam    - " & ex.Message)
                    If rs_popupcam_m5 IsNot Nothing Then
                        If rs_popupcam_m5.State > 0 Then
                            rs_popupcam_m5.Close()
                        End If
                        rs_popupcam_m5 = Nothing
                    End If
                End Try
            End If

            rs_ipcam_m5.Close()
            rs_ipcam_m5 = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m5  - consulta    - " & ex.Message)
        End Try

        Return id_p_up_cam_m5

    End Function
#End Region

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal: Nothing and DBNull become "", and
    ''' backslashes and single quotes are doubled, e.g. O'Neil\x becomes O''Neil\\x.
    ''' </summary>
    Private Function texto_sql_m5(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("\", "\\").Replace("'", "''")
    End Function


End Module
