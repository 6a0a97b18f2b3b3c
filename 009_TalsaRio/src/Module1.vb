' Records alarm-receiver events, history rows and error logs in MySQL databases reached over ODBC,
' and holds the shared connections and counters used across the service. base_dat must run first:
' it loads the serv_com row into server_rst, whose server, port, user and password fields carga_db
' and base_datver use to build every MySQL connection string. base_datver then opens base_ver on
' information_schema, which the log, error and history writers use to check whether their database
' exists, so each creates its database and table on first use. Events go into temporales through
' the shared dbs connection and can also be posted to a web endpoint on a background thread.
' Failures go to the Windows event log and to the errors_log database.
Imports System.ServiceProcess

Module Module1
    Public eventlog_receiber As EventLog = New EventLog()

    Public procesa_SIA As Integer = 0

    ''' <summary>
    ''' Holds the serv_com row loaded by base_dat; campo_srv, campo_port, campo_usr and campo_psw
    ''' are read on every MySQL open, so this recordset must stay open and positioned on that row
    ''' for the life of the service.
    ''' </summary>
    Public server_rst As New ADODB.Recordset()
    ''' <summary>
    ''' Connection to information_schema opened by base_datver; used for schemata existence checks
    ''' and for CREATE DATABASE. hist_dat discards and reopens it when a check throws.
    ''' </summary>
    Public base_ver As New ADODB.Connection()
    Public rs As New ADODB.Recordset()
    ''' <summary>
    ''' Must already be open before temp_dat_id, cuenta_deshabilita or hist_dat run; they use it for
    ''' temporales, deshabilitada, particiones, cliente and app_ext_web.
    ''' </summary>
    Public dbs As New ADODB.Connection()
    Public serv_cn As ADODB.Connection
    Public rst_sia_bosch As ADODB.Recordset
    Public rst_registro As ADODB.Recordset

    ''' <summary>
    ''' Both are filled by base_dat from serv_com. Only the exact value "English" in idioma selects
    ''' English labels; any other value, including this empty default, selects the Spanish texts.
    ''' </summary>
    Public replica As Boolean = False
    Public idioma As String = ""


    Public valida_registro As Boolean = True
    Public valida_sg_ip1 As Boolean = False
    Public valida_sg_ip2 As Boolean = False

    ''' <summary>
    ''' Must be True for temp_dat_id to start the forwarding thread; send_url_app_ext_m2 sets it
    ''' True again whenever the stored endpoint is enabled.
    ''' </summary>
    Public app_ext_bol As Boolean = False
    ''' <summary>
    ''' Replaced on each forwarded event, so it refers only to the most recently started thread;
    ''' earlier threads keep running on their own.
    ''' </summary>
    Private thread_app_ext As Threading.Thread

    Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)

    ''' <summary>
    ''' With one As clause at the end of the list, every name on these two lines is an Integer and
    ''' starts at 0.
    ''' </summary>
    Public contador_ip1, contador_ip2, contador_internet, contador_gprs, contador_serial1, contador_serial2, contador_serial3, contador_serial4, contador_serial5, contador_serial6, contador_ademco_listen, contador_serial7, contador_serial8 As Integer
    Public contador_ip3, contador_risco, contador_sia, contador_ademco_ip1, contador_SIA_bosch_1, contador_SIA_bosch_2, contador_SIA_ajax, contador_pm, contador_netio, contador_modem As Integer


    ''' <summary>
    ''' Appends a message to receiber_hst in the database named by campo_log. The message is
    ''' stripped by valida_textbox and then escaped by sql_texto, and the date and time are stored
    ''' as dd/MM/yyyy and HH:mm:ss text. Every error is swallowed, and the recordset and connection
    ''' are closed on both the success and the failure paths.
    ''' </summary>
    Public Sub receiber_log(msg_log As String, campo_log As String)
        Dim rs As New ADODB.Recordset()
        Dim db_ins As New ADODB.Connection()
        Try
            ' The schemata table is unqualified because base_ver's default database is
            ' information_schema, so base_datver must have run first.
            rs.Open("select schema_name from schemata WHERE schema_name = '" & sql_texto(campo_log) & "'", base_ver)
            If Not rs.EOF Then
                If carga_db(db_ins, campo_log) Then
                    db_ins.Execute("insert into receiber_hst (fecha,hora,mensaje) values ('" & Format(Now, "dd/MM/yyyy") & "','" & Format(Now, "HH:mm:ss") & "','" & sql_texto(valida_textbox(msg_log)) & "')")
                End If
            Else

                ' The table is created only on this branch, when the database is new; the branch
                ' above assumes an existing database already has receiber_hst.
                If crear_basdat(base_ver, campo_log) Then

                    If carga_db(db_ins, campo_log) Then

                        db_ins.Execute("CREATE TABLE if not exists receiber_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                        db_ins.Execute("insert into receiber_hst (fecha,hora,mensaje) values ('" & Format(Now, "dd/MM/yyyy") & "','" & Format(Now, "HH:mm:ss") & "','" & sql_texto(valida_textbox(msg_log)) & "')")

                    End If

                End If

            End If

            ' ADO State 0 means closed, so any positive state is closed here before the reference
            ' is dropped.
            If Not (rs Is Nothing) Then
                If (rs.State > 0) Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            If Not (db_ins Is Nothing) Then
                If (db_ins.State > 0) Then
                    db_ins.Close()
                End If
                db_ins = Nothing
            End If

        Catch ex As Exception

            If Not (rs Is Nothing) Then
                If (rs.State > 0) Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            If Not (db_ins Is Nothing) Then
                If (db_ins.State > 0) Then
                    db_ins.Close()
                End If
                db_ins = Nothing
            End If
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Opens the given connection on database db_file with the MySQL ODBC 8.0 Unicode driver and
    ''' the server settings in server_rst's current row. Returns True on success; on failure it
    ''' writes to the event log and errors_log and returns False, leaving the connection closed.
    ''' </summary>
    Public Function carga_db(conecction As ADODB.Connection, db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
            carga_db = True
        Catch ex As Exception
            carga_db = False
            eventlog_receiber.WriteEntry("Error Carga_db - " & ex.Message)
            errors_log(ex.Message, "Servicio Receiber - Module1 - carga_db")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Replaces base_ver with a new connection to information_schema. A failure is only written to
    ''' the event log, leaving base_ver as a new, unopened connection.
    ''' </summary>
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection()
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
        Catch ex As Exception
            eventlog_receiber.WriteEntry("Error Basedatver - " & ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Runs CREATE DATABASE on base_ver. Returns True on success; it returns False and logs when
    ''' the statement fails, for example when the database already exists.
    ''' </summary>
    Public Function crear_basdat(base As ADODB.Connection, nom_base As String) As Boolean
        Try
            base_ver.Execute("create database " & sql_ident(nom_base) & ";")
            crear_basdat = True
        Catch ex As Exception
            crear_basdat = False
            errors_log(ex.Message, "Servicio Receiber - Module1 - crear_basdat")
            Err.Clear()
        End Try
    End Function


    ''' <summary>
    ''' Inserts one event into temporales on dbs, storing num_est in the color column. When
    ''' app_ext_bol is set, it then hands the same values, plus the new row id, to
    ''' send_url_app_ext_m2 on a new thread. Every error is swallowed.
    ''' </summary>
    Public Function temp_dat_id(cuenta As String, nom_cuenta As String, particion As String, tipo As String, prioridad As Integer, codigo As String, descripcion As String, num_part As String, num_est As String, estado As String, procedimiento As String, receptor As String, linea As String) As Boolean
        Try

            ' FormatDateTime returns text that is converted back to Date, so fecha_d keeps only
            ' today's date and hora_d only the current time; each is formatted again in the insert
            ' below.
            Dim fecha_d As Date = FormatDateTime(Now(), DateFormat.ShortDate)
            Dim hora_d As Date = FormatDateTime(Now(), DateFormat.LongTime)

            Dim rs As New ADODB.Recordset()
            rs = dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(fecha_d, "dd/MM/yyyy") & "','" & Format(hora_d, "HH:mm:ss") & "','" & sql_texto(cuenta) & "','" & sql_texto(nom_cuenta) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & prioridad & "','" & sql_texto(codigo) & "','" & sql_texto(descripcion) & "','" & sql_texto(num_part) & "','" & sql_texto(num_est) & "','" & sql_texto(estado) & "','" & sql_texto(procedimiento) & "','" & sql_texto(receptor) & "','" & sql_texto(linea) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
            Try
                Dim id_temporal As Integer = 0
                ' The new row id is read from the result set that follows the insert; if that set
                ' has no row, id_temporal stays 0 and 0 is forwarded as indice.
                rs = rs.NextRecordset()
                If Not rs.EOF Then
                    id_temporal = Convert.ToInt32(rs.Fields(0).Value)
                End If

                If Not (rs Is Nothing) Then
                    If (rs.State > 0) Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If

                If app_ext_bol Then
                    ' Declaring parameter(15) gives 16 slots, indices 0 to 15, in the order
                    ' send_url_app_ext_m2 unpacks them; the dates, priority and id become strings
                    ' on assignment.
                    Dim parameter(15) As String
                    parameter(0) = fecha_d
                    parameter(1) = hora_d
                    parameter(2) = cuenta
                    parameter(3) = nom_cuenta
                    parameter(4) = particion
                    parameter(5) = tipo
                    parameter(6) = prioridad
                    parameter(7) = codigo
                    parameter(8) = descripcion
                    parameter(9) = num_part
                    parameter(10) = num_est
                    parameter(11) = estado
                    parameter(12) = procedimiento
                    parameter(13) = receptor
                    parameter(14) = linea
                    parameter(15) = id_temporal

                    ' The thread receives the array as its single Object argument, so temp_dat_id
                    ' returns without waiting for the HTTP post.
                    thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m2)
                    thread_app_ext.Start(parameter)

                End If

            Catch exrs As Exception
                Err.Clear()
            End Try

        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Unpacks the 16 values from temp_dat_id and posts them as form fields to the address in the
    ''' first app_ext_web row. The post happens only when address is non-null and non-empty and
    ''' enable converts to True. Any failure, including a bad enable value or an HTTP error, is
    ''' logged through errors_log and swallowed, so the thread ends without affecting the caller.
    ''' </summary>
    Private Sub send_url_app_ext_m2(array_datos_m2)
        Dim fecha As String = array_datos_m2(0)
        Dim hora As String = array_datos_m2(1)
        Dim cuenta As String = array_datos_m2(2)
        Dim nom_cuenta As String = array_datos_m2(3)
        Dim particion As String = array_datos_m2(4)
        Dim tipo As String = array_datos_m2(5)
        Dim prioridad As String = array_datos_m2(6)
        Dim codigo As String = array_datos_m2(7)
        Dim descripcion As String = array_datos_m2(8)
        Dim num_part As String = array_datos_m2(9)
        Dim estacion As String = array_datos_m2(10)
        Dim estado As String = array_datos_m2(11)
        Dim procedimiento As String = array_datos_m2(12)
        Dim receptor As String = array_datos_m2(13)
        Dim linea As String = array_datos_m2(14)
        ' Read as Double and then added to the form as its string form under the name indice.
        Dim id_temporal As Double = array_datos_m2(15)
        Try

            Try

                ' These ServicePointManager settings are process-wide, so they also apply to every
                ' later HTTPS request made anywhere in the service.
                System.Net.ServicePointManager.Expect100Continue = True
                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

                Dim clients As New Net.WebClient()
                Dim reqparm As New System.Collections.Specialized.NameValueCollection()
                reqparm.Add("fecha", fecha)
                reqparm.Add("hora", hora)
                reqparm.Add("cuenta", cuenta)
                reqparm.Add("nom_cuenta", nom_cuenta)
                reqparm.Add("particion", particion)
                reqparm.Add("tipo", tipo)
                reqparm.Add("prioridad", prioridad)
                reqparm.Add("codigo", codigo)
                reqparm.Add("descripcion", descripcion)
                reqparm.Add("num_part", num_part)
                reqparm.Add("estacion", estacion)
                reqparm.Add("estado", estado)
                reqparm.Add("procedimiento", procedimiento)
                reqparm.Add("receptor", receptor)
                reqparm.Add("linea", linea)
                reqparm.Add("indice", id_temporal)

                Dim rs As New ADODB.Recordset()
                rs.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs.EOF Then
                    If Not IsDBNull(rs.Fields("address").Value) AndAlso Not IsDBNull(rs.Fields("enable").Value) Then
                        If Not rs.Fields("address").Value.ToString() = "" Then
                            ' CBool on text accepts "True" or "False" and numeric text such as "1"
                            ' or "0"; any other text throws and is logged by the Catch below.
                            If CBool(rs.Fields("enable").Value.ToString()) Then

                                app_ext_bol = True

                                Dim responsebytes As Byte() = clients.UploadValues(rs.Fields("address").Value.ToString(), "POST", reqparm)
                                Dim responsebody As String = (New System.Text.UTF8Encoding).GetString(responsebytes)
                            End If
                        End If
                    End If
                End If
                rs.Close()
                rs = Nothing

            Catch ex As Exception
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext Tellatra Modulo 1")
                Err.Clear()
            Finally

            End Try

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the account with every space character removed; for example, "12 34 " becomes
    ''' "1234". hist_dat uses the result to name the history table.
    ''' </summary>
    Private Function val_cuenta(cuenta As String) As String
        Dim valorl As String
        Dim i As Integer
        Dim carac_pre As String = ""
        Dim cuentan As String = ""
        valorl = "" 'Asignar cadena vacia 
        For i = 1 To Len(cuenta)
            carac_pre = Mid(cuenta, i, 1)
            If carac_pre <> " " Then
                cuentan = cuentan & carac_pre
            End If
        Next
        val_cuenta = cuentan
    End Function

    ''' <summary>
    ''' Returns True when the account has a row in deshabilitada, after writing an account-disabled
    ''' history entry through cuenta_desh. Returns False when there is no such row, and also when
    ''' any error is swallowed.
    ''' </summary>
    Public Function cuenta_deshabilita(cuenta As String, num_part As String, codigo As String, us_zn As String, canal As String, receptor As String, linea As String) As Boolean
        Dim rs_desh As ADODB.Recordset
        Try

            rs_desh = New ADODB.Recordset
            rs_desh.Open("select * from deshabilitada where cuenta_mst = '" & sql_texto(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_desh.EOF Then
                ' The history entry is written before True is returned, so a caller that skips
                ' processing disabled accounts still leaves a record.
                cuenta_desh(cuenta, num_part, codigo, us_zn, canal, receptor, linea)
                rs_desh.Close()
                cuenta_deshabilita = True
                Exit Function
            End If
            cuenta_deshabilita = False
            rs_desh.Close()
            rs_desh = Nothing


        Catch ex As Exception
            If Not (rs_desh Is Nothing) Then
                If (rs_desh.State > 0) Then
                    rs_desh.Close()
                End If
                rs_desh = Nothing
            End If
            Err.Clear()
        End Try

    End Function


    ''' <summary>
    ''' Writes a priority-9 account-disabled history entry through hist_dat, with labels chosen by
    ''' idioma. The account and partition names come from the particiones row that matches the
    ''' account and partition number. When no row matches, the text NO FOUND or NO ENCONTRADO is
    ''' stored as both names instead.
    ''' </summary>
    Private Function cuenta_desh(cuenta As String, num_part As String, codigo As String, us_zn As String, canal As String, receptor As String, linea As String) As Boolean
        Dim rs_parti As New ADODB.Recordset()
        Try

            rs_parti.Open("select * from particiones where cuenta_mst = '" & sql_texto(cuenta) & "' and num_part = '" & sql_texto(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_parti.EOF Then
                If idioma = "English" Then
                    ' The string "9" is converted to the Integer priority parameter, and today's
                    ' dd/MM/yyyy text is passed for both Date parameters.
                    If (hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rs_parti.Fields("nom_cuenta").Value.ToString(), rs_parti.Fields("particion").Value.ToString(), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System", receptor, linea) = True) Then

                    End If
                Else
                    If (hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rs_parti.Fields("nom_cuenta").Value.ToString(), rs_parti.Fields("particion").Value.ToString(), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea) = True) Then
                    End If
                End If
            Else
                If idioma = "English" Then
                    If (hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea) = True) Then

                    End If
                Else
                    hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema", receptor, linea)

                End If
            End If

            rs_parti.Close()
            rs_parti = Nothing
        Catch ex As Exception
            If rs_parti.State > 0 Then
                rs_parti.Close()
                rs_parti = Nothing
            End If

            errors_log(ex.Message, "Servicio Receiber - Module1 - cuenta_desh")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Reorders dd/MM/yyyy text into yyyy-MM-dd using the invariant culture, independent of the
    ''' machine's regional settings; text in any other shape throws FormatException.
    ''' </summary>
    Private Function fecha_format(fecha As String) As String
        Dim l_date As Date = Date.ParseExact(fecha, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Return l_date.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Writes one history row into a per-account table in a fixed history database, creating the
    ''' database, the table and any columns it lacks on the way. fecha_d supplies the stored
    ''' yyyy-MM-dd date and hora_d the HH:mm:ss time. The cost centre is looked up in cliente on
    ''' dbs. On any error it closes its connection and calls itself again through re_hist_dat with
    ''' the same arguments.
    ''' </summary>
    Public Function hist_dat(cuenta As String, num_part As String, codigo As String, tipo As String, prioridad As Integer, descripcion As String, nom_cuenta As String, particion As String, hora_d As Date, fecha_d As Date, comentario As String, receptor As String, linea As String) As Boolean
        ' These run outside the Try, so a formatting failure here propagates to the caller instead
        ' of triggering the retry.
        Dim fecha_mysql As String = fecha_format(Format(fecha_d, "dd/MM/yyyy"))
        Dim hora As String = Format(hora_d, "HH:mm:ss")

        Dim db_int As New ADODB.Connection()
        Try

            cuenta = val_cuenta(cuenta)
            ' Spaces are removed from the account first, so accounts that differ only in spaces
            ' share a table; for example, "12 34" gives the table `t_1234historia`.
            Dim tabla_hist As String = sql_ident("t_" & cuenta & "historia")
            Dim nom_db_int As String = "hst_Tellatra"

            ' Repeats until the schemata check runs without throwing. On an exception, base_ver is
            ' closed or released and rebuilt by base_datver, and the check is tried again. A False
            ' from carga_db does not throw, so it does not cause a repeat.
            While True
                Dim rs_base_ver As New ADODB.Recordset()
                Try
                    rs_base_ver.Open("select schema_name from schemata WHERE schema_name = '" & nom_db_int & "'", base_ver)
                    If rs_base_ver.EOF Then

                        If crear_basdat(base_ver, nom_db_int) Then
                            If carga_db(db_int, nom_db_int) Then

                            End If
                        End If
                    Else
                        carga_db(db_int, nom_db_int)
                    End If

                    rs_base_ver.Close()
                    rs_base_ver = Nothing
                    Exit While
                Catch ex As Exception
                    If Not (rs_base_ver Is Nothing) Then
                        If (rs_base_ver.State > 0) Then
                            rs_base_ver.Close()
                        Else
                            rs_base_ver = Nothing
                        End If
                    End If
                    Err.Clear()

                    If Not (base_ver Is Nothing) Then
                        If (base_ver.State > 0) Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    base_datver()

                End Try

            End While

            Dim observa As String = ""
            If idioma = "English" Then
                observa = "Automatic Control System"
            Else
                observa = "Control Automático del Sistema"
            End If

            ' New tables get every column at once. The ALTER statements below add columns missing
            ' from tables created without them; each one throws when its column already exists,
            ' and that error is swallowed, so their order does not matter.
            db_int.Execute("CREATE TABLE if not exists " & tabla_hist & " (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,fecha_organizacion  VARCHAR(25)  NULL,hora_organizacion  VARCHAR(25)  NULL,fecha_recepcion  VARCHAR(25)  NULL,hora_recepcion  VARCHAR(25)  NULL,fecha_despacho  VARCHAR(25)  NULL,hora_despacho  VARCHAR(25)  NULL,hora_apertura1  VARCHAR(25)  NULL,hora_apertura2  VARCHAR(25)  NULL,hora_cierre1  VARCHAR(25)  NULL,hora_cierre2  VARCHAR(25)  NULL,centro_costos  VARCHAR(25)  NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  text  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,clacificar  VARCHAR(255)  NULL, opr  VARCHAR(255)  NULL, id serial)")
            Try
                db_int.Execute("alter table " & tabla_hist & " add clacificar varchar(255) null")
            Catch exa As Exception
                Err.Clear()
            End Try

            Try
                db_int.Execute("alter table " & tabla_hist & " add fecha_organizacion varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_organizacion varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try

            Try
                db_int.Execute("alter table " & tabla_hist & " add fecha_recepcion varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_recepcion varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_apertura1 varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_despacho varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add fecha_despacho varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_apertura2 varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_cierre1 varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add hora_cierre2 varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Try
                db_int.Execute("alter table " & tabla_hist & " add centro_costos varchar(25) null")
            Catch exa As Exception
                Err.Clear()
            End Try


            Dim rs_clie As New ADODB.Recordset()
            Dim centro_costos As String = ""

            ' centro_costos stays empty when the account has no cliente row.
            rs_clie.Open("select cuenta,cent_cost from cliente where cuenta = '" & sql_texto(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_clie.EOF Then
                centro_costos = rs_clie.Fields("cent_cost").Value.ToString()
            End If
            rs_clie.Close()
            rs_clie = Nothing

            ' observa is written to both opr and clacificar. The organizacion and recepcion pairs
            ' repeat the event date and time, and the date is stored as yyyy-MM-dd text.
            db_int.Execute("insert into " & tabla_hist & " (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES ('" & sql_texto(cuenta) & "','" & fecha_mysql & "','" & prioridad & "','" & hora & "','" & sql_texto(nom_cuenta) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(codigo) & "','" & sql_texto(descripcion) & "','" & sql_texto(num_part) & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & sql_texto(comentario) & "','" & observa & "','" & sql_texto(receptor) & "','" & sql_texto(linea) & "','" & observa & "','" & fecha_mysql & "','" & hora & "','" & fecha_mysql & "','" & hora & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & sql_texto(centro_costos) & "')", , ADODB.CommandTypeEnum.adCmdText)
            db_int.Close()
            db_int = Nothing

        Catch ex As Exception
            ' Closes the history connection before retrying, so the retry opens a fresh one
            ' through carga_db.
            If db_int.State > 0 Then
                db_int.Close()
                db_int = Nothing
            End If
            ' The retry runs before this failure is written to the event log and errors_log, so
            ' the log entries for nested failures appear in reverse order.
            re_hist_dat(cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea)
            eventlog_receiber.WriteEntry("Error HIST DAT - " & ex.Message)
            errors_log(ex.Message, "Servicio Receiber - Module1 - hist_dat")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Forwards its arguments unchanged to hist_dat; used only as hist_dat's retry path.
    ''' </summary>
    Private Sub re_hist_dat(cuenta As String, num_part As String, codigo As String, tipo As String, prioridad As Integer, descripcion As String, nom_cuenta As String, particion As String, hora_d As Date, fecha_d As Date, comentario As String, receptor As String, linea As String)
        hist_dat(cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea)
    End Sub

    ''' <summary>
    ''' Opens the local Jet database file server.dll under the common application data folder and
    ''' loads serv_com into server_rst. The connection and recordset are left open because carga_db
    ''' and base_datver read server_rst later. When the first row's lenguaje and replica fields are
    ''' non-null and non-empty, they set idioma and replica. Errors are logged and swallowed,
    ''' leaving the defaults in place.
    ''' </summary>
    Public Sub base_dat()
        Try
            Dim ubica_db As String
            ubica_db = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"
            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & ubica_db & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If Not server_rst.EOF Then
                If Not IsDBNull(server_rst.Fields("lenguaje").Value) Then
                    If Not server_rst.Fields("lenguaje").Value.ToString() = "" Then
                        idioma = server_rst.Fields("lenguaje").Value.ToString()
                    End If
                End If
            End If

            If Not server_rst.EOF Then
                If Not IsDBNull(server_rst.Fields("replica").Value) Then
                    If Not server_rst.Fields("replica").Value.ToString() = "" Then
                        ' CBool accepts "True", "False" or numeric text; any other value throws
                        ' and leaves replica False.
                        replica = CBool(server_rst.Fields("replica").Value.ToString())
                    End If
                End If
            End If

        Catch ex As Exception
            eventlog_receiber.WriteEntry("Error Basedat - " & ex.Message)
            errors_log(ex.Message, "Servicio Receiber - Module1 - base_dat")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Drops every double quote, &amp;, /, \, {, }, [, ] and | character and keeps the rest in
    ''' order; for example, a/b"c|d becomes abcd.
    ''' </summary>
    Private Function valida_textbox(text As String)
        Dim cadena_with As String = ""
        For i As Integer = 1 To Len(text)
            If Not Mid(text, i, 1) = """" Then
                If Not Mid(text, i, 1) = "&" Then
                    If Not Mid(text, i, 1) = "/" Then
                        If Not Mid(text, i, 1) = "\" Then
                            If Not Mid(text, i, 1) = "{" Then
                                If Not Mid(text, i, 1) = "}" Then
                                    If Not Mid(text, i, 1) = "[" Then
                                        If Not Mid(text, i, 1) = "]" Then
                                            If Not Mid(text, i, 1) = "|" Then
                                                cadena_with = cadena_with & Mid(text, i, 1)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        valida_textbox = cadena_with
    End Function

    ''' <summary>
    ''' Escapes text for a MySQL single-quoted literal, where backslash is an escape character by
    ''' default, by doubling backslashes and then single quotes; for example, O'B\x becomes O''B\\x.
    ''' </summary>
    Private Function sql_texto(valor As String) As String
        Return Replace(Replace(valor, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Wraps a name in backticks and doubles any backtick inside it; for example, a`b becomes
    ''' `a``b`.
    ''' </summary>
    Private Function sql_ident(nombre As String) As String
        Return "`" & Replace(nombre, "`", "``") & "`"
    End Function

    ''' <summary>
    ''' Works like receiber_log, but with the fixed database errors_log and table errors_hst, and it
    ''' also stores campo_err in the evento column. Every error is swallowed, so a failure here
    ''' leaves no record.
    ''' </summary>
    Public Function errors_log(msg_error As String, campo_err As String) As Boolean
        Dim rs As New ADODB.Recordset()
        Dim db_ins As New ADODB.Connection()
        Try


            rs.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)
            If Not rs.EOF Then
                If carga_db(db_ins, "errors_log") Then
                    db_ins.Execute("insert into errors_hst (fecha,hora,mensaje,evento) values ('" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss") & "','" & sql_texto(valida_textbox(msg_error)) & "','" & sql_texto(campo_err) & "')")
                End If
            Else
                If crear_basdat(base_ver, "errors_log") Then
                    If carga_db(db_ins, "errors_log") Then
                        db_ins.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        db_ins.Execute("insert into errors_hst (fecha,hora,mensaje,evento) values ('" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss") & "','" & sql_texto(valida_textbox(msg_error)) & "','" & sql_texto(campo_err) & "')")
                    End If
                End If
            End If

            If Not (rs Is Nothing) Then
                If (rs.State > 0) Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            If Not (db_ins Is Nothing) Then
                If (db_ins.State > 0) Then
                    db_ins.Close()
                End If
                db_ins = Nothing
            End If

        Catch ex As Exception

            If Not (rs Is Nothing) Then
                If (rs.State > 0) Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            If Not (db_ins Is Nothing) Then
                If (db_ins.State > 0) Then
                    db_ins.Close()
                End If
                db_ins = Nothing
            End If

            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a service named MYSQL or MYSQL8 exists and is running; names are
    ''' compared in uppercase. MYSQL is checked first, so if it exists but is stopped, MYSQL8 is
    ''' never checked and the result is False.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            Dim sc As ServiceController
            If valida_isservices("MYSQL") Then
                sc = New ServiceController("mysql")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    If Not sc Is Nothing Then
                        sc = Nothing
                    End If
                    Return True
                End If

            ElseIf valida_isservices("MYSQL8") Then
                sc = New ServiceController("mysql8")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    If Not sc Is Nothing Then
                        sc = Nothing
                    End If
                    Return True
                End If

            Else

                Return False

            End If
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uppercases each installed service name before comparing, so the caller must pass the name in
    ''' uppercase. Returns False when nothing matches or when listing the services throws.
    ''' </summary>
    Private Function valida_isservices(servicio As String) As Boolean
        Try
            Dim arrservice() As ServiceController = ServiceController.GetServices()
            For i As Integer = 0 To arrservice.Length - 1
                If StrConv(arrservice(i).ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module
