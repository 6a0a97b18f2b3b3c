Imports System.Net.Sockets
Imports System.Net.HttpWebRequest
Imports System
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.ServiceProcess.ServiceBase
Imports System.Reflection
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Net.WebClient
Imports ADODB

Partial Module Module2_4

    ''' <summary>
    ''' Converts a day-first date string to the year-first hyphenated form used in the history
    ''' table, so 05/03/2024 becomes 2024-03-05. ParseExact with the invariant culture requires
    ''' exactly two-digit day and month and a four-digit year, so a value like 5/3/2024 throws
    ''' FormatException.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m4 As String) As String

        fecha_format = DateTime.ParseExact(fecha_m4, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)

    End Function


    ''' <summary>
    ''' Writes one location-tagged event into the historia table of the hst_gps schema. The caller
    ''' packs fifteen values into the array in a fixed order, and the index each one is read from
    ''' below must match that order. Every database failure is logged or swallowed here, so the
    ''' caller is never told about it.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m4() As Object) As Boolean


        Dim cuentaSistema As Object = array_hist_dat_gps_m4(0)
        Dim num_part As Object = array_hist_dat_gps_m4(1)
        Dim tmnombre As Object = array_hist_dat_gps_m4(2)
        Dim part As Object = array_hist_dat_gps_m4(3)
        Dim tmhora As Object = array_hist_dat_gps_m4(4)
        Dim tmfecha As Object = array_hist_dat_gps_m4(5)
        Dim tmlatitud As Object = array_hist_dat_gps_m4(6)
        Dim tmlongitud As Object = array_hist_dat_gps_m4(7)
        Dim tmcodigo As Object = array_hist_dat_gps_m4(8)
        Dim tipo As Object = array_hist_dat_gps_m4(9)
        Dim tmdescrip As Object = array_hist_dat_gps_m4(10)
        Dim tmzona As Object = array_hist_dat_gps_m4(11)
        Dim tmreceptor As Object = array_hist_dat_gps_m4(12)
        Dim tmlinea As Object = array_hist_dat_gps_m4(13)
        Dim tmid_disp As Object = array_hist_dat_gps_m4(14)

        Dim tmsdfecha As String
        Dim tmshora As String


        Dim base_hst As ADODB.Connection = New ADODB.Connection
        Try
            tmsdfecha = fecha_format(tmfecha)
            ' DateTime.Parse uses the current culture, and the result is forced to 24-hour time with
            ' leading zeros, so 9:5:3 becomes 09:05:03.
            tmshora = Format(DateTime.Parse(tmhora), "HH:mm:ss")

            ' hist_cuenta receives the account value as it arrived, before val_cuenta_id replaces
            ' it. The insert and the later log messages use the replaced value.
            hist_cuenta(tmsdfecha, tmshora, cuentaSistema, tmnombre, part, num_part, tmcodigo, tipo, tmdescrip)
            cuentaSistema = val_cuenta_id(cuentaSistema)
            Dim nombre_dhs_m4 As String = "hst_gps"
            Dim base_check_m4 As ADODB.Recordset



' Retry point for the schema check. After any exception, the catch block rebuilds base_ver through
' base_datver and jumps back here, and this repeats until one pass finishes without an exception.
Return_bascheck_m4:

            base_check_m4 = New ADODB.Recordset

            Try

                ' Looks up the schema by name in the schemata catalogue on base_ver. An empty
                ' result means the schema does not exist yet.
                base_check_m4.Open("select schema_name from schemata WHERE schema_name = '" & nombre_dhs_m4 & "'", base_ver)

                If base_check_m4.EOF Then

                    ' carga_db is only called with base_hst after crear_basdat reports success. If
                    ' that call fails, base_hst is passed on to the statements below without
                    ' carga_db having run.
                    If crear_basdat(base_ver, nombre_dhs_m4) Then


                        If carga_db(base_hst, nombre_dhs_m4) Then


                        End If
                    End If
                Else

                    If carga_db(base_hst, nombre_dhs_m4) Then


                    End If

                End If

                base_check_m4.Close()
                base_check_m4 = Nothing

            Catch ex As Exception
                ' Close the recordset and base_ver if they are open, or drop the reference if they
                ' are not, so that base_datver starts from a released connection.
                Err.Clear()

                If Not base_check_m4 Is Nothing Then

                    If base_check_m4.State > 0 Then
                        base_check_m4.Close()

                    Else

                        base_check_m4 = Nothing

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

                GoTo Return_bascheck_m4
            End Try
            Try
                ' Creates historia with every column the insert below needs. The id serial column
                ' numbers rows automatically, and consola and comentario are never written by this
                ' function, so they stay null.
                base_hst.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_gps - Crear tabla -  " & cuentaSistema & " - " & tmnombre & " num_part: " & num_part & " codigo: " & tmcodigo & " particion:" & part & " descrip: " & tmdescrip)
            End Try
            Try
                ' These three ALTERs add columns that tables created by an older form of the
                ' CREATE statement may lack. When the column already exists the statement fails,
                ' and the empty Catch ignores that.
                base_hst.Execute("alter table historia  add receptor VARCHAR(5) NULL")

            Catch ex As Exception

            End Try
            Try
                base_hst.Execute("alter table historia  add linea VARCHAR(5) NULL")

            Catch ex As Exception

            End Try
            Try
                base_hst.Execute("alter table historia  add id_disp VARCHAR(45) NULL")

            Catch ex As Exception

            End Try

            Try
                ' fecha and hora take the shared fecha_mon and hora_mon values, while fecha_d and
                ' hora_d hold the event's own converted date and time. The zone is stored in the
                ' prioridad column, and opr always gets the fixed automatic-entry text. Every
                ' free-text value passes through sql_texto_m4 before it is placed between quotes.
                base_hst.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES ('" & sql_texto_m4(cuentaSistema) & "','" & fecha_mon & "','" & sql_texto_m4(tmzona) & "','" & hora_mon & "','" & sql_texto_m4(tmnombre) & "','" & sql_texto_m4(part) & "','" & sql_texto_m4(tipo) & "','" & sql_texto_m4(tmcodigo) & "','" & sql_texto_m4(tmdescrip) & "','" & sql_texto_m4(num_part) & "','" & tmshora & "','" & tmsdfecha & "','" & "Registro Automático del Sistema" & "','" & sql_texto_m4(tmreceptor) & "','" & sql_texto_m4(tmlinea) & "','" & sql_texto_m4(tmlatitud) & "','" & sql_texto_m4(tmlongitud) & "','" & sql_texto_m4(tmid_disp) & "')", , ADODB.CommandTypeEnum.adCmdText)

                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_gps - Salvar Registro -  " & cuentaSistema & " - " & tmnombre & " num_part: " & num_part & " codigo: " & tmcodigo & " particion:" & part & " descrip: " & tmdescrip)
            End Try

            ' Release the connection on the normal path. The outer Catch repeats the same cleanup
            ' because an exception can skip this block.
            If Not base_hst Is Nothing Then

                If base_hst.State > 0 Then
                    base_hst.Close()
                End If
                base_hst = Nothing
            End If

        Catch ex As Exception
            Err.Clear()

            If Not base_hst Is Nothing Then

                If base_hst.State > 0 Then
                    base_hst.Close()
                End If
                base_hst = Nothing

            End If

            errors_log(ex.Message, "Servidor - Module2.4 - hist_dat_gps" & cuentaSistema & " - " & tmnombre & " num_part: " & num_part & " codigo: " & tmcodigo & " particion:" & part & " descrip: " & tmdescrip)

        End Try
    End Function

    ''' <summary>
    ''' Builds the detail suffix for a Bosch panel event from its numeric fields. Only the first
    ''' nonzero field in the If/ElseIf chain decides which tags are added. The result starts with "
    ''' - ", or is empty when every field is zero, so callers can append it straight to a
    ''' description.
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m4 As String, ByVal num_part_m4 As Integer, ByVal id_bosh_m4 As Integer, ByVal level_bosh_m4 As Integer, ByVal value_bosh_m4 As Integer, ByVal ph_bosch_m4 As Integer, ByVal cf_bosch_m4 As Integer, ByVal rg_bosch_m4 As Integer, ByVal pi_bosch_m4 As Integer, ByVal ai_bosch_m4 As Integer, ByVal ti_bosch_m4 As Integer, ByVal pa_bosch_m4 As Integer, ByVal pt_bosch_m4 As Integer) As String


        Dim msg_descrip As String = ""
        Dim base_temporal As Recordset
        Try
            ' A nonzero user id takes precedence over every other field. The name lookup uses the
            ' shared dbs connection, and the ID part is added only when usuarios has a matching
            ' usr, but CRD is always added. For example, id 12 with time 4 and no match gives " -
            ' CRD: 12 - TIME:4".
            If id_bosh_m4 > 0 Then
                base_temporal = New ADODB.Recordset
                base_temporal.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m4 & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If Not base_temporal.EOF() Then
                    msg_descrip = msg_descrip & " - ID: " & base_temporal.Fields.Item("nombre").Value.ToString & " - " & id_bosh_m4
                End If

                base_temporal.Close()
                base_temporal = Nothing
                msg_descrip = msg_descrip & " - CRD: " & id_bosh_m4

                If ti_bosch_m4 > 0 Then
                    msg_descrip = msg_descrip & " - TIME:" & ti_bosch_m4
                End If

                If ai_bosch_m4 > 0 Then
                    msg_descrip = msg_descrip & " - SKED:" & ai_bosch_m4
                End If

            ElseIf rg_bosch_m4 > 0 Then
                msg_descrip = msg_descrip & " - RG:" & rg_bosch_m4
                If pi_bosch_m4 > 0 Then
                    msg_descrip = msg_descrip & " - SDI:" & pi_bosch_m4
                End If

            ElseIf pi_bosch_m4 > 0 Then

                msg_descrip = msg_descrip & " - SDI:" & pi_bosch_m4

            ElseIf ti_bosch_m4 > 0 Then
                msg_descrip = msg_descrip & " - TIME:" & ti_bosch_m4

            ElseIf ai_bosch_m4 > 0 Then
                msg_descrip = msg_descrip & " - SKED:" & ai_bosch_m4

            ElseIf level_bosh_m4 > 0 Then
                msg_descrip = msg_descrip & " - LEVEL:" & level_bosh_m4
                If value_bosh_m4 > 0 Then
                    msg_descrip = msg_descrip & " - VALUE:" & value_bosh_m4
                Else
                    If pa_bosch_m4 > 0 Then
                        msg_descrip = msg_descrip & " - PATH:" & pa_bosch_m4
                    End If
                End If

            ElseIf ph_bosch_m4 > 0 Then

                msg_descrip = msg_descrip & " - PH:" & ph_bosch_m4

            ElseIf cf_bosch_m4 > 0 Then

                msg_descrip = msg_descrip & " - ICF:" & cf_bosch_m4
            ElseIf pt_bosch_m4 > 0 Then

                msg_descrip = msg_descrip & " - PT:" & pt_bosch_m4
            End If

            Return msg_descrip


        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - mensaje_bosch - " & cuenta_mst_m4)
            If base_temporal IsNot Nothing AndAlso base_temporal.State > 0 Then base_temporal.Close()
            Return msg_descrip
        End Try
    End Function

#Region "Verifica Camara IP"

    ''' <summary>
    ''' Returns the pop_up_cam id to show for an alarm on an account and zone, or "0" when there is
    ''' none. On the way, it queues a pop-up row for the zone's camera when that camera uses the VLC
    ''' player.
    ''' </summary>
    Private Function verifica_camera_ip_m4(ByVal cuenta_m4 As String, ByVal us_zn_m4 As String) As String

        Dim tmp_zone As Integer
        ' Converted outside the Try, so a zone that is not numeric throws to the caller instead of
        ' returning "0".
        tmp_zone = CInt(us_zn_m4)
        verifica_camera_ip_m4 = "0"

        Try
            Dim base_camara_ip_m4 As ADODB.Recordset

            base_camara_ip_m4 = New ADODB.Recordset
            ' Both sides are compared as signed integers, so a stored zona of "007" matches zone
            ' 7. Only the first matching camera row is read.
            base_camara_ip_m4.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & sql_texto_m4(cuenta_m4) & "' and CAST(zona AS SIGNED) = " & tmp_zone, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If Not base_camara_ip_m4.EOF() Then

                Try

                    If Not IsDBNull(base_camara_ip_m4.Fields.Item("vlc_player").Value) Then
                        ' The flag is compared as text, so only a value whose string form is
                        ' exactly "True" queues a pop-up.
                        If base_camara_ip_m4.Fields.Item("vlc_player").Value.ToString = "True" Then

                            ' The INSERT ... SELECT ... WHERE NOT EXISTS adds the row only if no
                            ' identical pop_up_cam row already exists, so repeated alarms on the
                            ' same zone do not queue duplicates. The values in the inner select
                            ' must stay in the same order as the insert column list.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("cuenta_mst").Value.ToString) & "','" & sql_texto_m4(base_camara_ip_m4.Fields.Item("direccion_IP").Value.ToString) & "','" & sql_texto_m4(base_camara_ip_m4.Fields.Item("chrome").Value.ToString) & "' as a,'" & sql_texto_m4(base_camara_ip_m4.Fields.Item("vlc_player").Value.ToString) & "' as b,'" & sql_texto_m4(base_camara_ip_m4.Fields.Item("usuario").Value.ToString) & "' as c,'" & sql_texto_m4(base_camara_ip_m4.Fields.Item("password").Value.ToString) & "' as d,'" & sql_texto_m4(base_camara_ip_m4.Fields.Item("grabador").Value.ToString) & "' as e,'" & sql_texto_m4(base_camara_ip_m4.Fields.Item("area").Value.ToString) & "','" & sql_texto_m4(base_camara_ip_m4.Fields.Item("tmp_zone").Value.ToString) & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("cuenta_mst").Value.ToString) & "' and direccion_ip = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("direccion_IP").Value.ToString) & "' and chrome = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("chrome").Value.ToString) & "' and vlc_player = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("vlc_player").Value.ToString) & "' and usuario = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("usuario").Value.ToString) & "' and password = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("password").Value.ToString) & "' and grabador = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("grabador").Value.ToString) & "' and area = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("area").Value.ToString) & "' and zona = '" & sql_texto_m4(base_camara_ip_m4.Fields.Item("tmp_zone").Value.ToString) & "') limit 1")

                        End If

                    End If

                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m4  - insert into    - " & ex.Message)

                End Try

                Dim base_ctv_m4 As Recordset
                base_ctv_m4 = New ADODB.Recordset

                Try
                    ' This lookup runs whether or not a row was inserted above. It can therefore
                    ' return a pop-up queued earlier, even when the current camera is not flagged
                    ' for VLC.
                    base_ctv_m4.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & sql_texto_m4(cuenta_m4) & "' and CAST(zona AS SIGNED) = " & tmp_zone, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    If Not base_ctv_m4.EOF() Then
                        ' When several rows match, the first one returned supplies the id.
                        Dim retorno_Str As String = base_ctv_m4.Fields.Item("id").Value.ToString
                        base_ctv_m4.Close()
                        base_ctv_m4 = Nothing

                        base_camara_ip_m4.Close()
                        base_camara_ip_m4 = Nothing
                        Return retorno_Str

                    Else
                        If Not base_ctv_m4 Is Nothing Then

                            If base_ctv_m4.State > 0 Then
                                base_ctv_m4.Close()

                            End If
                            base_ctv_m4 = Nothing

                        End If
                    End If

                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m4  - select popupcam    - " & ex.Message)

                    If Not base_ctv_m4 Is Nothing Then

                        If base_ctv_m4.State > 0 Then
                            base_ctv_m4.Close()

                        End If
                        base_ctv_m4 = Nothing

                    End If

                End Try

            End If

            base_camara_ip_m4.Close()
            base_camara_ip_m4 = Nothing

        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m4  - consulta    - " & ex.Message)

        End Try

    End Function
#End Region

    ''' <summary>
    ''' Concatenating with an empty string turns Nothing or DBNull into "" before escaping.
    ''' Backslashes are doubled first and quotes second, so O'Brien\ becomes O''Brien\\.
    ''' </summary>
    Private Function sql_texto_m4(ByVal valor_m4 As Object) As String
        Return CStr(valor_m4 & "").Replace("\", "\\").Replace("'", "''")
    End Function

End Module
