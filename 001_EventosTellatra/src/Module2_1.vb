' Records incoming events in a history database and builds display text and camera pop-up records
' for them. hist_dat_gps takes positional event values, formats the event date and time, passes
' the raw values to hist_cuenta, and replaces the account with the val_cuenta_id result. It then
' makes sure the hst_gps schema exists over base_ver, opens the local dbs_2 connection to it
' through carga_db, and prepares the historia table before inserting one row. Each text value
' passes through txt_sql_m2_1 before it is joined into SQL. The other two functions read and write
' through the shared dbs connection: one turns numeric event fields into a " - LABEL:value"
' suffix, and verifica_camera_ip_m1 copies a matching camaraip row into pop_up_cam and returns
' that row's id, or "0".
Partial Module Module2_1

    ''' <summary>
    ''' ParseExact with the invariant culture accepts only the two-digit day, two-digit month and
    ''' four-digit year layout with slashes, and reorders it year first with dashes. Any other
    ''' layout, such as a single-digit day, throws a FormatException, which the outer Catch of
    ''' hist_dat_gps handles.
    ''' </summary>
    Private Function fecha_format(ByVal fecha_m1 As String) As String
        fecha_format = DateTime.ParseExact(fecha_m1, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Nothing and DBNull both become an empty string, so the column gets '' rather than NULL.
    ''' Otherwise backslashes and single quotes are doubled, so it's becomes it''s and a\b becomes
    ''' a\\b inside the quoted literal.
    ''' </summary>
    Private Function txt_sql_m2_1(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return CStr(valor).Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Positions are 0 account, 1 num_part, 2 name, 3 partition, 4 time, 5 date, 6 latitude, 7
    ''' longitude, 8 code, 9 type, 10 description, 11 priority, 12 receptor, 13 line, 14 device id.
    ''' These reads run before any Try, so fewer than 15 values throws to the caller. The function
    ''' returns True only when the insert succeeds and otherwise keeps the default False.
    ''' </summary>
    Private Function hist_dat_gps(ByVal ParamArray array_hist_dat_gps_m1() As Object) As Boolean
        Dim cuenta_mst As Object
        Dim num_part As Object
        Dim codigo As Object
        Dim particion As Object
        Dim latitud_ As Object
        Dim longitud_ As Object
        Dim tipo_ As Object
        Dim descrip As Object
        Dim nombre As Object
        Dim hora_d_m1 As Object
        Dim fecha_d_m1 As Object
        Dim prioridad As Object
        Dim receptor_ As Object
        Dim cant_lin As Object
        Dim id_disp_ As Object
        cuenta_mst = array_hist_dat_gps_m1(0)
        num_part = array_hist_dat_gps_m1(1)
        nombre = array_hist_dat_gps_m1(2)
        particion = array_hist_dat_gps_m1(3)
        hora_d_m1 = array_hist_dat_gps_m1(4)
        fecha_d_m1 = array_hist_dat_gps_m1(5)
        latitud_ = array_hist_dat_gps_m1(6)
        longitud_ = array_hist_dat_gps_m1(7)
        codigo = array_hist_dat_gps_m1(8)
        tipo_ = array_hist_dat_gps_m1(9)
        descrip = array_hist_dat_gps_m1(10)
        prioridad = array_hist_dat_gps_m1(11)
        receptor_ = array_hist_dat_gps_m1(12)
        cant_lin = array_hist_dat_gps_m1(13)
        id_disp_ = array_hist_dat_gps_m1(14)
        Dim fecha_d_mng As String
        Dim hora_d_mng As String
        Dim dbs_2 As New ADODB.Connection
        Try
            ' A malformed date or time jumps to the outer Catch before hist_cuenta runs, so that
            ' event gets no history row at all.
            fecha_d_mng = fecha_format(fecha_d_m1)
            ' DateTime.Parse follows the current culture, and Format with HH gives a 24-hour
            ' clock, so "3:05:09 PM" becomes "15:05:09".
            hora_d_mng = Format(DateTime.Parse(hora_d_m1), "HH:mm:ss")
            ' hist_cuenta receives the account exactly as it arrived. The insert and all later log
            ' messages use the value returned by val_cuenta_id on the next line.
            hist_cuenta(fecha_d_mng, hora_d_mng, cuenta_mst, nombre, particion, num_part, codigo, tipo_, descrip)
            cuenta_mst = val_cuenta_id(cuenta_mst)
            Dim Tmp_RS As String
            Tmp_RS = "hst_gps"
            ' The loop repeats until the schema check finishes without an exception. There is no
            ' retry count, so it keeps retrying for as long as the query or base_datver keeps
            ' failing.
            Do
                Dim R1 As New ADODB.Recordset
                Try
                    ' An empty result means the schema is missing, so crear_basdat creates it
                    ' before carga_db connects dbs_2. When the schema already exists, carga_db
                    ' connects straight away.
                    R1.Open("select schema_name from schemata WHERE schema_name = '" & Tmp_RS & "'", base_ver)
                    If R1.EOF = True Then
                        Dim v_result As Boolean
                        v_result = crear_basdat(base_ver, Tmp_RS)
                        If v_result = True Then
                            Dim v_carga_db_m1 As Boolean
                            v_carga_db_m1 = carga_db(dbs_2, Tmp_RS)
                            If v_carga_db_m1 = True Then
                            End If
                        End If
                    Else
                        Dim v_carga_db_m2 As Boolean
                        v_carga_db_m2 = carga_db(dbs_2, Tmp_RS)
                    End If
                    R1.Close()
                    R1 = Nothing
                    ' Exit Do is reached only when every step above ran without throwing.
                    Exit Do
                Catch ex As Exception
                    ' The Catch releases R1 and base_ver and calls base_datver to reconnect, so
                    ' the next pass queries over a fresh base_ver connection.
                    Err.Clear()
                    If Not (R1 Is Nothing) Then
                        If R1.State > 0 Then
                            R1.Close()
                        Else
                            R1 = Nothing
                        End If
                    End If
                    If Not (base_ver Is Nothing) Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    Call base_datver()
                End Try
            Loop
            Try
                ' IF NOT EXISTS makes this harmless on every call. If it fails, the error is
                ' logged and the insert is still attempted.
                dbs_2.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
            Catch ex As Exception
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_gps - Crear tabla -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try
            Try
                ' These three ALTERs add columns that a table created before those columns existed
                ' may lack. When a column is already present, the database raises an error that is
                ' swallowed, so a fresh table passes through all three silently.
                dbs_2.Execute("alter table historia  add receptor VARCHAR(5) NULL")
            Catch ex As Exception

            End Try
            Try
                dbs_2.Execute("alter table historia  add linea VARCHAR(5) NULL")

            Catch ex As Exception

            End Try
            Try
                dbs_2.Execute("alter table historia  add id_disp VARCHAR(45) NULL")

            Catch ex As Exception

            End Try

            Try
                ' fecha and hora take fecha_mon and hora_mon, which are not set in this file.
                ' fecha_d and hora_d take the event values formatted above, and opr is the fixed
                ' automatic-record text.
                dbs_2.Execute("insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) " & _
                       "VALUES ('" & txt_sql_m2_1(cuenta_mst) & "','" & fecha_mon & "','" & txt_sql_m2_1(prioridad) & "','" & hora_mon & "','" & txt_sql_m2_1(nombre) & "','" & txt_sql_m2_1(particion) & "','" & txt_sql_m2_1(tipo_) & "','" & txt_sql_m2_1(codigo) & "','" & txt_sql_m2_1(descrip) & "','" & txt_sql_m2_1(num_part) & "','" & hora_d_mng & "','" & fecha_d_mng & "','" & "Registro Automático del Sistema" & "','" & txt_sql_m2_1(receptor_) & "','" & txt_sql_m2_1(cant_lin) & "'" & ",'" & txt_sql_m2_1(latitud_) & "'" & ",'" & txt_sql_m2_1(longitud_) & "'" & ",'" & txt_sql_m2_1(id_disp_) & "')", , ADODB.CommandTypeEnum.adCmdText)
                hist_dat_gps = True
            Catch ex As Exception
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try
            ' This closes dbs_2 whether the insert succeeded or its error was only logged.
            If Not (dbs_2 Is Nothing) Then
                If dbs_2.State > 0 Then
                    dbs_2.Close()
                    dbs_2 = Nothing
                Else
                    dbs_2 = Nothing
                End If
            End If
        Catch ex As Exception
            ' This handler covers bad dates or times and failures in hist_cuenta, val_cuenta_id or
            ' the connection steps, and it closes dbs_2 if it is open.
            Err.Clear()
            If Not (dbs_2 Is Nothing) Then
                If dbs_2.State > 0 Then
                    dbs_2.Close()
                    dbs_2 = Nothing
                Else
                    dbs_2 = Nothing
                End If
            End If
            Call errors_log(ex.Message, "Servidor - Module2.1 - hist_dat_gps" & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try

    End Function

    ''' <summary>
    ''' Only the first positive value in the order id, rg, pi, ti, ai, level, ph, cf, pt picks a
    ''' branch; zero and negatives count as absent. Some branches append a second field. With id 0,
    ''' rg 3 and pi 2 the result is " - RG:3 - SDI:2". With every value 0 the result is "".
    ''' </summary>
    Private Function mensaje_bosch(ByVal cuenta_mst_m1 As String, ByVal num_part_m1 As Integer, ByVal id_bosh_m1 As Integer, ByVal level_bosh_m1 As Integer, ByVal value_bosh_m1 As Integer, ByVal ph_bosch_m1 As Integer,
                             ByVal cf_bosch_m1 As Integer, ByVal rg_bosch_m1 As Integer, ByVal pi_bosch_m1 As Integer, ByVal ai_bosch_m1 As Integer, ByVal ti_bosch_m1 As Integer, ByVal pa_bosch_m1 As Integer, ByVal pt_bosch_m1 As Integer) As String
        Dim mst_ms_bosch As String = ""
        Dim rs_m1_bosh As New ADODB.Recordset()
        Try
            If id_bosh_m1 > 0 Then ' id_bosch
                ' If the card id matches a user, the name is appended first. " - CRD:" is appended
                ' in either case, so id 12 with a match gives " - ID: <nombre> - 12 - CRD: 12".
                rs_m1_bosh.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m1 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_m1_bosh.EOF = False Then
                    Dim nombre As String
                    nombre = CStr((rs_m1_bosh.Fields("nombre").Value).ToString())
                    mst_ms_bosch = mst_ms_bosch & " - ID: " & nombre & " - " & id_bosh_m1
                End If
                rs_m1_bosh.Close()
                rs_m1_bosh = Nothing
                mst_ms_bosch = mst_ms_bosch & " - CRD: " & id_bosh_m1
                ' Only this branch can carry both TIME and SKED after the card id.
                If ti_bosch_m1 > 0 Then
                    mst_ms_bosch = mst_ms_bosch & " - TIME:" & ti_bosch_m1
                End If
                If ai_bosch_m1 > 0 Then
                    mst_ms_bosch = mst_ms_bosch & " - SKED:" & ai_bosch_m1
                End If

            ElseIf rg_bosch_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - RG:" & rg_bosch_m1
                If pi_bosch_m1 > 0 Then
                    mst_ms_bosch = mst_ms_bosch & " - SDI:" & pi_bosch_m1
                End If
            ElseIf pi_bosch_m1 > 0 Then 'particion sdi
                mst_ms_bosch = mst_ms_bosch & " - SDI:" & pi_bosch_m1

            ElseIf ti_bosch_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - TIME:" & ti_bosch_m1
            ElseIf ai_bosch_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - SKED:" & ai_bosch_m1
            ElseIf level_bosh_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - LEVEL:" & level_bosh_m1
                ' VALUE takes precedence: PATH is appended only when the value is not positive.
                If value_bosh_m1 > 0 Then
                    mst_ms_bosch = mst_ms_bosch & " - VALUE:" & value_bosh_m1
                ElseIf pa_bosch_m1 > 0 Then
                    mst_ms_bosch = mst_ms_bosch & " - PATH:" & pa_bosch_m1
                End If
            ElseIf ph_bosch_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - PH:" & ph_bosch_m1
            ElseIf cf_bosch_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - ICF:" & cf_bosch_m1

            ElseIf pt_bosch_m1 > 0 Then
                mst_ms_bosch = mst_ms_bosch & " - PT:" & pt_bosch_m1
            End If

            ' The result is assigned here only on success; the Catch returns whatever text was
            ' built before the error.
            mensaje_bosch = mst_ms_bosch
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - mensaje_bosch - " & cuenta_mst_m1)
            If rs_m1_bosh IsNot Nothing AndAlso rs_m1_bosh.State > 0 Then rs_m1_bosh.Close()
            Return mst_ms_bosch

        End Try
    End Function

    ''' <summary>
    ''' The zone is converted with CInt before the Try, so a non-numeric zone throws to the caller.
    ''' Both queries compare CAST(zona AS SIGNED), so a stored "05" matches zone 5.
    ''' </summary>
    Private Function verifica_camera_ip_m1(ByVal cuenta_m1 As String, ByVal us_zn_m1 As String) As String

        Dim us_zn As Integer
        us_zn = CInt(us_zn_m1)
        ' "0" is the result whenever no pop_up_cam id is found or an error is caught.
        verifica_camera_ip_m1 = "0"
        Try
            Dim rs_c1 As New ADODB.Recordset()
            rs_c1.Open("select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = '" & txt_sql_m2_1(cuenta_m1) & "' and CAST(zona AS SIGNED) = " & us_zn, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_c1.EOF = False Then
                Try
                    ' The row is copied only when vlc_player reads exactly "True". Each field is
                    ' escaped again because it goes back into a new SQL statement.
                    If IsDBNull(rs_c1.Fields("vlc_player").Value) = False Then
                        If CStr((rs_c1.Fields("vlc_player").Value).ToString()) = "True" Then
                            Dim cuenta_mst As String = txt_sql_m2_1((rs_c1.Fields("cuenta_mst").Value).ToString())
                            Dim direccion_ip As String = txt_sql_m2_1((rs_c1.Fields("direccion_IP").Value).ToString())
                            Dim chrome As String = txt_sql_m2_1((rs_c1.Fields("chrome").Value).ToString())
                            Dim vlc_player As String = txt_sql_m2_1((rs_c1.Fields("vlc_player").Value).ToString())
                            Dim usuario As String = txt_sql_m2_1((rs_c1.Fields("usuario").Value).ToString())
                            Dim password As String = txt_sql_m2_1((rs_c1.Fields("password").Value).ToString())
                            Dim grabador As String = txt_sql_m2_1((rs_c1.Fields("grabador").Value).ToString())
                            Dim area As String = txt_sql_m2_1((rs_c1.Fields("area").Value).ToString())
                            Dim zona As String = txt_sql_m2_1((rs_c1.Fields("tmp_zone").Value).ToString())
                            ' The single-row derived table is inserted only WHERE NOT EXISTS an
                            ' identical pop_up_cam row, so repeated events for the same camera add
                            ' no duplicates.
                            dbs.Execute("insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (" & _
"select '" & cuenta_mst & "','" & direccion_ip & "','" & chrome & "' as a,'" & vlc_player & "' as b,'" & usuario & "' as c,'" & password & "' as d,'" & grabador & "' as e,'" & area & "','" & zona & "' as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = '" & cuenta_mst & "' and direccion_ip = '" & direccion_ip & "' and chrome = '" & chrome & "' and vlc_player = '" & vlc_player & "' and usuario = '" & usuario & "' and password = '" & password & "' and grabador = '" & grabador & "' and area = '" & area & "' and zona = '" & zona & "') limit 1")
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m1  - insert into    - " & ex.Message)
                End Try
                Dim rs_c2 As New ADODB.Recordset()
                Try
                    ' This lookup runs for any camaraip match, even when nothing was copied, so an
                    ' earlier pop_up_cam row for the account and zone is still returned. Only the
                    ' first row's id is used.
                    rs_c2.Open("select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = '" & txt_sql_m2_1(cuenta_m1) & "' and CAST(zona AS SIGNED) = " & us_zn, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_c2.EOF = False Then
                        Dim id_ins As String = CStr((rs_c2.Fields("id").Value).ToString())
                        rs_c2.Close()
                        rs_c2 = Nothing
                        ' rs_c1 is closed here because Exit Function skips the close further down.
                        rs_c1.Close()
                        rs_c1 = Nothing
                        verifica_camera_ip_m1 = id_ins
                        Exit Function
                    Else
                        If Not (rs_c2 Is Nothing) Then
                            If rs_c2.State > 0 Then
                                rs_c2.Close()
                            End If
                            rs_c2 = Nothing
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m1  - select popupcam   - " & ex.Message)
                    If Not (rs_c2 Is Nothing) Then
                        If rs_c2.State > 0 Then
                            rs_c2.Close()
                        End If
                        rs_c2 = Nothing
                    End If
                End Try

            End If
            ' This close is reached when there is no camaraip match or no pop_up_cam row, and the
            ' result then stays "0".
            rs_c1.Close()
            rs_c1 = Nothing
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("verifica camera ip m1  - consulta    - " & ex.Message)
        End Try

    End Function

End Module
