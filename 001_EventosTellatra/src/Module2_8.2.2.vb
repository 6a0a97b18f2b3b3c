' Writes GPS-tagged events into a per-service history table and builds helper data for event
' handling. hist_dat_gps unpacks a 15-slot array and normalises the device date and time. It
' passes them to hist_cuenta, makes sure the hst_gps schema exists (reconnecting and retrying
' through the tags5 label when the check fails), and opens a connection to it with carga_db. It
' then ensures the historia table and its later columns exist and inserts one row. comando_m8 is
' the shared helper that turns SQL with ? markers plus an object array into an ADODB command whose
' parameters are all varchar text. mensaje_bosch composes a suffix from numeric event fields, and
' verifica_camera_ip_m8 copies a matching camera row into pop_up_cam once and returns that pop-up
' row's id, or "0".
Partial Module Module2_8

    ''' <summary>
    ''' Accepts only the exact pattern of two-digit day, two-digit month and four-digit year
    ''' separated by slashes, and returns it as year-month-day with dashes. Any other shape, such as
    ''' a one-digit day, throws FormatException, which hist_dat_gps catches in its outer Try.
    ''' </summary>
    Private Function fecha_format(fecha_m8 As String) As String
        Dim dateTime = Date.ParseExact(fecha_m8, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Return dateTime.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Expects at least 15 slots in the callers' order: account, partition number, account name,
    ''' partition, device time, device date, latitude, longitude, code, type, description, priority,
    ''' receiver, line, device id. The local names do not follow that order, but the insert puts
    ''' each value in its own column. A shorter array throws before the Try.
    ''' </summary>
    Private Function hist_dat_gps(array_hist_dat_gps_m8 As Object()) As Boolean
        ' Values are read by position only, with no type checks, so a wrong type surfaces later
        ' when a value is parsed, concatenated or bound.
        Dim cuenta_mst_m8 = array_hist_dat_gps_m8.GetValue(0)
        Dim num_part_m8 = array_hist_dat_gps_m8.GetValue(1)
        Dim descrip_m8 = array_hist_dat_gps_m8.GetValue(2)
        Dim tipo_m8 = array_hist_dat_gps_m8.GetValue(3)
        Dim hora_d_m8 = array_hist_dat_gps_m8.GetValue(4)
        Dim fecha_d_m8 = array_hist_dat_gps_m8.GetValue(5)
        Dim nombre_m8 = array_hist_dat_gps_m8.GetValue(6)
        Dim particion_m8 = array_hist_dat_gps_m8.GetValue(7)
        Dim codigo_m8 = array_hist_dat_gps_m8.GetValue(8)
        Dim comentario_m8 = array_hist_dat_gps_m8.GetValue(9)
        Dim priority_m8 = array_hist_dat_gps_m8.GetValue(10)
        Dim operator_m8 = array_hist_dat_gps_m8.GetValue(11)
        Dim linea_m8 = array_hist_dat_gps_m8.GetValue(12)
        Dim latitud_m8 = array_hist_dat_gps_m8.GetValue(13)
        Dim longitud_m8 = array_hist_dat_gps_m8.GetValue(14)

        Dim fecha_d_m8_f As String
        Dim hora_d_m8_f As String

        Dim conn_f5 As New ADODB.Connection
        Try
            ' A malformed device date throws here, before hist_cuenta or any database work runs,
            ' so nothing is recorded for that event and the function returns False.
            fecha_d_m8_f = fecha_format(fecha_d_m8)
            ' DateTime.Parse reads the time with the current culture, and the format gives a
            ' 24-hour clock, so "2:05:09 PM" becomes "14:05:09".
            hora_d_m8_f = Format(DateTime.Parse(hora_d_m8), "HH:mm:ss")
            ' hist_cuenta receives the account as it arrived, because the next line replaces it.
            ' From then on, the insert and every log text use the value from val_cuenta_id.
            Call hist_cuenta(fecha_d_m8_f, hora_d_m8_f, cuenta_mst_m8, descrip_m8, tipo_m8, num_part_m8, codigo_m8, comentario_m8, priority_m8)
            cuenta_mst_m8 = val_cuenta_id(cuenta_mst_m8)
            Dim Base_hst As String
            Base_hst = "hst_gps"
' Each GoTo from the catch below lands here and builds a fresh recordset.
tags5:
            Dim verifica_db As New ADODB.Recordset
            Try
                ' The schema check runs on base_ver, not on conn_f5. conn_f5 is only opened by
                ' carga_db after the schema is known to exist.
                verifica_db.Open("select schema_name from schemata WHERE schema_name = '" & Base_hst & "'", base_ver)
                If verifica_db.EOF Then
                    ' If crear_basdat returns False, conn_f5 is never opened. The create and alter
                    ' statements then fail into their catches, the insert fails and is logged, and
                    ' the function returns False.
                    If crear_basdat(base_ver, Base_hst) Then
                        If carga_db(conn_f5, Base_hst) Then
                        End If
                    End If
                Else
                    Call carga_db(conn_f5, Base_hst)
                End If
                verifica_db.Close()
                verifica_db = Nothing
            Catch ex2 As Exception
                Err.Clear()
                If Not verifica_db Is Nothing Then
                    If verifica_db.State > 0 Then
                        verifica_db.Close()
                    Else
                        verifica_db = Nothing
                    End If
                End If
                If Not base_ver Is Nothing Then
                    If base_ver.State > 0 Then
                        base_ver.Close()
                    Else
                        base_ver = Nothing
                    End If
                End If
                Call base_datver()
                GoTo tags5
            End Try

            Try
                With conn_f5
                    ' IF NOT EXISTS makes this a no-op after the first call. A failure is logged
                    ' but does not stop the alters or the insert.
                    .Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL)")
                End With
            Catch ex1 As Exception
                Err.Clear()
                Call errors_log(ex1.Message, "Servicio Eventos - Module2.8 - Hist_dat_gps - Crear tabla -  " & cuenta_mst_m8 & " - " & descrip_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & tipo_m8 & " descrip: " & priority_m8)
            End Try

            ' These three alters add columns to tables created before the columns existed. When a
            ' column is already there, the database raises an error that the empty catch swallows,
            ' so they run on every call without stopping it.
            Try
                With conn_f5
                    .Execute("alter table historia  add receptor VARCHAR(5) NULL")
                End With
            Catch ex1 As Exception
            End Try

            Try
                With conn_f5
                    .Execute("alter table historia  add linea VARCHAR(5) NULL")
                End With
            Catch ex1 As Exception
            End Try


            Try
                With conn_f5
                    .Execute("alter table historia  add id_disp VARCHAR(45) NULL")
                End With
            Catch ex1 As Exception
            End Try


            Try
                ' Values bind to the column list by position through comando_m8, all as text.
                ' fecha and hora take the module-level fecha_mon and hora_mon rather than the
                ' device values, and opr always gets the fixed system text.
                comando_m8(conn_f5, "insert into historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,opr,receptor,linea,latitud, longitud,id_disp) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta_mst_m8, fecha_mon, operator_m8, hora_mon, descrip_m8, tipo_m8, comentario_m8, codigo_m8, priority_m8, num_part_m8, hora_d_m8_f, fecha_d_m8_f, "Registro Automático del Sistema", linea_m8, latitud_m8, nombre_m8, particion_m8, longitud_m8}).Execute()
                ' Set only after the insert succeeds. Every earlier failure leaves the default
                ' False.
                hist_dat_gps = True
            Catch ex1 As Exception
                Err.Clear()
                Call errors_log(ex1.Message, "Servicio Eventos - Module2.8 - Hist_dat_gps - Salvar Registro -  " & cuenta_mst_m8 & " - " & descrip_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & tipo_m8 & " descrip: " & priority_m8)
            End Try
            ' The success path closes conn_f5 here, and the outer catch closes it the same way. So
            ' the connection is released whether or not the body threw.
            If Not conn_f5 Is Nothing Then
                If conn_f5.State > 0 Then
                    conn_f5.Close()
                End If
                conn_f5 = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            If Not conn_f5 Is Nothing Then
                If conn_f5.State > 0 Then
                    conn_f5.Close()
                End If
                conn_f5 = Nothing
            End If
            Call errors_log(ex.Message, "Servidor - Module2.8 - hist_dat_gps" & cuenta_mst_m8 & " - " & descrip_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & tipo_m8 & " descrip: " & priority_m8)
        End Try

    End Function
    ''' <summary>
    ''' With a user id, the text holds the user's name when found, then the card number, then TIME
    ''' and SKED when they are positive. Without an id, only the first positive field in the order
    ''' RG, SDI, TIME, SKED, LEVEL, PH, ICF, PT is shown. RG may add SDI, and LEVEL may add VALUE or
    ''' else PATH. For example, rg=2 and pi=5 gives " - RG:2 - SDI:5". All zeros give "". If an
    ''' exception occurs, it is logged and the function returns the text built so far.
    ''' </summary>
    Private Function mensaje_bosch(cuenta_mst_m8 As String, num_part_m8 As Integer, id_bosh_m8 As Integer, level_bosh_m8 As Integer, value_bosh_m8 As Integer, ph_bosch_m8 As Integer, cf_bosch_m8 As Integer, rg_bosch_m8 As Integer, pi_bosch_m8 As Integer, ai_bosch_m8 As Integer, ti_bosch_m8 As Integer, pa_bosch_m8 As Integer, pt_bosch_m8 As Integer) As String
        Dim mesage As String = ""
        Dim rcd96 As New ADODB.Recordset
        Try
            ' Tests use > 0, so zero and negative values count as absent in every branch.
            If id_bosh_m8 > 0 Then
                ' The lookup runs on the shared dbs connection. The numeric id is concatenated
                ' into a quoted literal.
                rcd96.Open("select usr,nombre from usuarios where usr = '" & id_bosh_m8 & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rcd96.EOF Then
                    ' With id 12 and a matching user row, the text becomes " - ID: " plus the
                    ' user's name, then " - 12 - CRD: 12". CRD is appended whether or not the row
                    ' exists.
                    mesage = mesage & " - ID: " & rcd96.Fields("nombre").Value.ToString & " - " & id_bosh_m8
                End If
                rcd96.Close()
                ' Setting rcd96 to Nothing lets the catch skip closing it when a later step
                ' throws.
                rcd96 = Nothing
                mesage = mesage & " - CRD: " & id_bosh_m8

                If ti_bosch_m8 > 0 Then
                    mesage = mesage & " - TIME:" & ti_bosch_m8
                End If
                If ai_bosch_m8 > 0 Then
                    mesage = mesage & " - SKED:" & ai_bosch_m8
                End If
            Else
                If rg_bosch_m8 > 0 Then
                    mesage = mesage & " - RG:" & rg_bosch_m8
                    If pi_bosch_m8 > 0 Then
                        mesage = mesage & " - SDI:" & pi_bosch_m8
                    End If
                Else
                    If pi_bosch_m8 > 0 Then
                        mesage = mesage & " - SDI:" & pi_bosch_m8
                    Else
                        If ti_bosch_m8 > 0 Then
                            mesage = mesage & " - TIME:" & ti_bosch_m8
                        Else
                            If ai_bosch_m8 > 0 Then
                                mesage = mesage & " - SKED:" & ai_bosch_m8
                            Else
                                ' VALUE wins over PATH. level=3, value=0, pa=7 gives " - LEVEL:3 -
                                ' PATH:7", while value=4 would give " - LEVEL:3 - VALUE:4".
                                If level_bosh_m8 > 0 Then
                                    mesage = mesage & " - LEVEL:" & level_bosh_m8
                                    If value_bosh_m8 > 0 Then
                                        mesage = mesage & " - VALUE:" & value_bosh_m8
                                    Else
                                        If pa_bosch_m8 > 0 Then
                                            mesage = mesage & " - PATH:" & pa_bosch_m8
                                        End If
                                    End If
                                Else
                                    If ph_bosch_m8 > 0 Then
                                        mesage = mesage & " - PH:" & ph_bosch_m8
                                    Else
                                        If cf_bosch_m8 > 0 Then
                                            mesage = mesage & " - ICF:" & cf_bosch_m8
                                        Else
                                            If pt_bosch_m8 > 0 Then
                                                mesage = mesage & " - PT:" & pt_bosch_m8
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return mesage
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - mensaje_bosch - " & cuenta_mst_m8)
            ' The recordset can still be open here when reading the nombre field throws.
            If rcd96 IsNot Nothing AndAlso rcd96.State > 0 Then rcd96.Close()
            Return mesage
        End Try
    End Function

    Private Function verifica_camera_ip_m8(cuenta_m8 As String, us_zn_m8 As String) As String
        Dim result As String = "0"
        ' CInt runs outside the Try, so a non-numeric zone throws to the caller. A decimal text
        ' rounds, so "3.6" becomes 4.
        Dim zone_m8 As Integer = CInt(us_zn_m8)
        Try
            Dim rcd96 As New ADODB.Recordset
            ' Both sides go through CAST AS SIGNED, so a stored zone such as "05" matches 5. The
            ' account is bound as a parameter, and the integer zone is concatenated. Only the
            ' first matching camera row is used.
            rcd96.Open(comando_m8(dbs, "select cuenta_mst,direccion_IP,chrome,usuario,password,grabador,area,vlc_player,CAST(zona AS SIGNED) as tmp_zone from camaraip where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zone_m8, New Object() {cuenta_m8}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rcd96.EOF Then
                Try
                    If Not IsDBNull(rcd96.Fields("vlc_player").Value) Then
                        ' The copy happens only when the text of vlc_player is exactly "True"; any
                        ' other value, or null, skips it.
                        If rcd96.Fields("vlc_player").Value.ToString = "True" Then

                            ' The 18 values are the nine row fields for the select, then the same
                            ' nine for the NOT EXISTS check. So an identical pop-up row is never
                            ' inserted twice. tmp_zone goes into zona as its cast numeric text.
                            comando_m8(dbs, "insert into pop_up_cam (cuenta_mst,direccion_ip,chrome,vlc_player,usuario,password,grabador,area,zona) select * from (select ? as g,? as h,? as a,? as b,? as c,? as d,? as e,? as i,? as f) as tmp where not exists (select * from pop_up_cam where cuenta_mst = ? and direccion_ip = ? and chrome = ? and vlc_player = ? and usuario = ? and password = ? and grabador = ? and area = ? and zona = ?) limit 1", New Object() {rcd96.Fields("cuenta_mst").Value.ToString, rcd96.Fields("direccion_IP").Value.ToString, rcd96.Fields("chrome").Value.ToString, rcd96.Fields("vlc_player").Value.ToString, rcd96.Fields("usuario").Value.ToString, rcd96.Fields("password").Value.ToString, rcd96.Fields("grabador").Value.ToString, rcd96.Fields("area").Value.ToString, rcd96.Fields("tmp_zone").Value.ToString, rcd96.Fields("cuenta_mst").Value.ToString, rcd96.Fields("direccion_IP").Value.ToString, rcd96.Fields("chrome").Value.ToString, rcd96.Fields("vlc_player").Value.ToString, rcd96.Fields("usuario").Value.ToString, rcd96.Fields("password").Value.ToString, rcd96.Fields("grabador").Value.ToString, rcd96.Fields("area").Value.ToString, rcd96.Fields("tmp_zone").Value.ToString}).Execute()

                        End If
                    End If
                Catch ex2 As Exception
                    ' An insert failure is only written to the event log, and the pop-up lookup
                    ' below still runs.
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m8  - insert into    - " & ex2.Message)
                End Try

                Dim rcd97 As New ADODB.Recordset
                Try
                    ' This lookup runs for every matching camera row, even when no insert
                    ' happened. So a pop-up row created earlier still yields its id.
                    rcd97.Open(comando_m8(dbs, "select cuenta_mst,CAST(zona AS SIGNED) as tmp_zone,id from pop_up_cam where cuenta_mst = ? and CAST(zona AS SIGNED) = " & zone_m8, New Object() {cuenta_m8}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rcd97.EOF Then
                        Dim idxx = rcd97.Fields("id").Value.ToString
                        rcd97.Close()
                        rcd97 = Nothing
                        rcd96.Close()
                        rcd96 = Nothing
                        ' Both recordsets are closed before the early return. The id is returned
                        ' as text, such as "17".
                        Return idxx
                    Else
                        If Not rcd97 Is Nothing Then
                            If rcd97.State > 0 Then
                                rcd97.Close()
                            End If
                            rcd97 = Nothing
                        End If
                    End If
                Catch ex1 As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("verifica camera ip m8  - select popupcam    - " & ex1.Message)
                    If Not rcd97 Is Nothing Then
                        If rcd97.State > 0 Then
                            rcd97.Close()
                        End If
                        rcd97 = Nothing
                    End If
                End Try
            End If
            ' Reached when there is no camera row or no pop-up row, so the function falls through
            ' to "0".
            rcd96.Close()
            rcd96 = Nothing
        Catch ex As Exception
            Err.Clear()
            ' Any failure in the camera query also ends with "0", indistinguishable from no match.
            eventlog_control.WriteEntry("verifica camera ip m8  - consulta    - " & ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds but does not execute the command. Callers either call Execute on it or pass it as a
    ''' Recordset source, and conexion_m8 must already be open. Parameters are unnamed and bind to
    ''' the ? markers in array order, so the array length and order must match the SQL.
    ''' </summary>
    Private Function comando_m8(conexion_m8 As ADODB.Connection, sql_m8 As String, valores_m8 As Object()) As ADODB.Command
        Dim cmd_m8 As New ADODB.Command
        cmd_m8.ActiveConnection = conexion_m8
        cmd_m8.CommandText = sql_m8
        cmd_m8.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor_m8 As Object In valores_m8
            ' Concatenating with "" turns Nothing into an empty string and any other value into
            ' its text form. So numbers and dates are bound as strings.
            Dim texto_m8 As String = "" & valor_m8
            ' The size is the text length with a minimum of 1. "" gets size 1 and "abc" gets 3, so
            ' an empty value still has a positive declared size.
            cmd_m8.Parameters.Append(cmd_m8.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_m8.Length), texto_m8))
        Next
        Return cmd_m8
    End Function

End Module
