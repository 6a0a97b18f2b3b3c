' Shared state and helpers for a Windows service that records alarm-account events into MySQL.
' base_dat must run first: it opens a local Jet database, reads the serv_com settings row into
' globals and leaves server_rst open. carga_db and base_datver read the MySQL server, port, user
' and password from that open recordset's current row. base_ver, connected to information_schema,
' is used to check whether a schema exists before it is created; hist_dat and errors_log rely on
' it to create their schemas and per-account tables on demand. The module also holds text filters,
' hour arithmetic on "H:mm" strings and a check that a MySQL Windows service is running.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.ServiceProcess.ServiceController
Imports System.Diagnostics

Module Module1
    ''' <summary>
    ''' Opened by base_dat on serv_com and kept open. carga_db and base_datver build connection
    ''' strings from its current row, so closing it breaks every later MySQL connection.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    ''' <summary>
    ''' Connection to the local Jet file that backs server_rst.
    ''' </summary>
    Public serv_cn As ADODB.Connection
    ''' <summary>
    ''' The deshabilitada, particiones and cliente queries run on this connection, so it must
    ''' already be open before cuenta_deshabilita or hist_dat are called.
    ''' </summary>
    Public dbs As ADODB.Connection
    ''' <summary>
    ''' Connection to MySQL information_schema, used for schemata lookups and CREATE DATABASE. When
    ''' a lookup fails, hist_dat closes it and base_datver replaces it.
    ''' </summary>
    Public base_ver As New ADODB.Connection
    ''' <summary>
    ''' Assigned only in base_dat's failure path, with the Jet file path followed by the error
    ''' message.
    ''' </summary>
    Public ubicacion As String
    Public rst_registro As ADODB.Recordset
    ''' <summary>
    ''' hora_mon and fecha_mon are written unchanged into hist_dat rows (hora_d, fecha_d, the
    ''' despacho columns) and into the operator text.
    ''' </summary>
    Public hora_mon As String
    Public fecha_mon As String
    ''' <summary>
    ''' The value "English" selects English texts. Any other value, including the empty default,
    ''' selects Spanish texts.
    ''' </summary>
    Public idioma As String = ""
    ''' <summary>
    ''' Held as the text "True" or "False", not as a Boolean.
    ''' </summary>
    Public replica As String = "False"
    Public telefono As Boolean = False
    ''' <summary>
    ''' WriteEntry needs a Source to be set first; the two constants below hold a source name and a
    ''' log name.
    ''' </summary>
    Public eventlog_control As New EventLog
    Public valida_registro As Boolean = True
    Public Const EventLogSource As String = "EVENT_Tellatra_Source"
    Public Const EventLogName As String = "EVENT_Tellatra_Log"
    Public nm_empresa As String
    ''' <summary>
    ''' array_file is positional: index 0 is the local target path, 1 the URL, 2 the user name and 3
    ''' the password. A failed download is written to the event log together with the URL and is not
    ''' rethrown.
    ''' </summary>
    Friend Sub grabar_file_url(array_file As Object())
        Dim f_file As String = array_file(0)
        Dim url_d As String = array_file(1)
        Dim user_d As String = array_file(2)
        Dim pass_d As String = array_file(3)

        Dim credenciales As New System.Net.NetworkCredential(user_d, pass_d)
        Dim wc As New System.Net.WebClient()
        wc.Credentials = credenciales
        Try
            wc.DownloadFile(url_d, f_file)
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("send telegram graba archivo - " & ex.Message & url_d)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the account has a row in deshabilitada, after cuenta_desh has recorded a
    ''' disabled-account history event with the other arguments. Returns False when the account is
    ''' not listed or the query throws.
    ''' </summary>
    Public Function cuenta_deshabilita(cuenta As String, num_part As String, codigo As String, us_zn As String, canal As String, receptor As String, linea As String) As Boolean
        Dim rst_part As ADODB.Recordset
        Try
            rst_part = New ADODB.Recordset
            ' The command built by comando_sql already carries its connection, so Open is given no
            ' separate connection argument.
            rst_part.Open(comando_sql(dbs, "select * from deshabilitada where cuenta_mst = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_part.EOF = False Then
                cuenta_desh(cuenta, num_part, codigo, us_zn, canal, receptor, linea)
                rst_part.Close()
                Return True
            End If
            cuenta_deshabilita = False
            rst_part.Close()
            rst_part = Nothing
        Catch ex As Exception
            Err.Clear()
            rst_part.Close()
            rst_part = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Appends a row to errors_hst in the errors_log schema. On first use it creates the schema and
    ''' the table. The date is stored as dd/MM/yyyy, the time as long local time, and the message
    ''' goes through valida_textbox first. Every failure here is swallowed.
    ''' </summary>
    Public Function errors_log(msg_error As String, campo_err As String) As Boolean
        Dim res_log_hst As New ADODB.Recordset
        Dim cfg_cn As New ADODB.Connection
        Dim afectados As Object = Nothing
        Try
            ' Needs base_ver to be open, which means base_datver must have run.
            res_log_hst.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
            If res_log_hst.EOF = False Then
                If carga_db(cfg_cn, "errors_log") Then
                    ' Now.ToUniversalTime.ToLocalTime yields local time again, so both fields hold
                    ' the local date and time.
                    comando_sql(cfg_cn, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), valida_textbox(msg_error), campo_err).Execute(afectados)
                End If
            Else
                If crear_basdat(base_ver, "errors_log") Then
                    If carga_db(cfg_cn, "errors_log") Then
                        ' "if not exists" lets this run again harmlessly when the schema was
                        ' created but the table was not.
                        cfg_cn.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_sql(cfg_cn, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), valida_textbox(msg_error), campo_err).Execute(afectados)
                    End If
                End If
            End If
            ' State greater than zero means the object is still open, so only open objects are
            ' closed.
            If res_log_hst IsNot Nothing Then
                If res_log_hst.State > 0 Then
                    res_log_hst.Close()
                End If
                res_log_hst = Nothing
            End If
            If cfg_cn IsNot Nothing Then
                If cfg_cn.State > 0 Then
                    cfg_cn.Close()
                End If
                cfg_cn = Nothing
            End If
        Catch ex As Exception
            If res_log_hst IsNot Nothing Then
                If res_log_hst.State > 0 Then
                    res_log_hst.Close()
                End If
                res_log_hst = Nothing
            End If
            If cfg_cn IsNot Nothing Then
                If cfg_cn.State > 0 Then
                    cfg_cn.Close()
                End If
                cfg_cn = Nothing
            End If
            Err.Clear()
        End Try

    End Function
    ''' <summary>
    ''' Looks up the partition to get the account and partition names, then writes a priority 9
    ''' "disabled" history event in the configured language. When no partition row matches, "NO
    ''' FOUND" or "NO ENCONTRADO" stands in for both names. The result of hist_dat is not used.
    ''' </summary>
    Private Function cuenta_desh(cuenta As String, num_part As String, codigo As String, us_zn As String, canal As String, receptor As String, linea As String) As Boolean
        Dim rst_part As New ADODB.Recordset
        Try
            rst_part.Open(comando_sql(dbs, "select * from particiones where cuenta_mst = ? and num_part = ?", cuenta, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_part.EOF = False Then

                If idioma = "English" Then
                    If hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rst_part.Fields("nom_cuenta").Value.ToString, rst_part.Fields("particion").Value.ToString, FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), "Automatic Dispatch System", receptor, linea) = True Then

                    End If
                Else
                    If hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rst_part.Fields("nom_cuenta").Value.ToString, rst_part.Fields("particion").Value.ToString, FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), "Despacho Automático del Sistema", receptor, linea) = True Then

                    End If
                End If
            Else
                If idioma = "English" Then
                    If hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), "Automatic Dispatch System", receptor, linea) = True Then

                    End If
                Else
                    hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongTime), "Despacho Automático del Sistema", receptor, linea)
                End If

            End If
            rst_part.Close()
            rst_part = Nothing
        Catch ex As Exception
            Err.Clear()
            If rst_part IsNot Nothing Then
                If rst_part.State > 0 Then
                    rst_part.Close()
                End If
                rst_part = Nothing
            End If
            ' Failures are recorded in errors_hst with the method name as the event tag.
            errors_log(ex.Message, "Servicio Eventos - Module1 - cuenta_desh")
        End Try

    End Function
    ''' <summary>
    ''' Opens the local Jet settings file and copies the language, justphone and replica flags from
    ''' the first serv_com row into globals. The inner Try blocks let a missing or unreadable flag
    ''' column skip only that flag. Exit Sub keeps the success path out of the outer Catch.
    ''' </summary>
    Public Sub base_dat()
        Dim ubicaion_dir As String
        Try

            ' The settings file sits under the machine-wide application data folder, in a tellatra
            ' subfolder.
            ubicaion_dir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"
            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & ubicaion_dir & ";Jet OLEDB:Database Password=DB_PASSWORD")

            ' Only the first row of serv_com is read. The recordset stays open for carga_db and
            ' base_datver.
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If IsDBNull(server_rst.Fields("lenguaje").Value) = False Then
                If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                    idioma = server_rst.Fields("lenguaje").Value.ToString
                End If
            End If
            ' If justphone fails to read, the replica check nested inside this Try is skipped as
            ' well. If replica fails, only that flag is skipped.
            Try
                If IsDBNull(server_rst.Fields("justphone").Value) = False Then
                    If server_rst.Fields("justphone").Value.ToString <> "" Then
                        If server_rst.Fields("justphone").Value.ToString = "True" Then
                            telefono = True
                        End If
                    End If
                End If
                Try
                    If IsDBNull(server_rst.Fields("replica").Value) = False Then
                        If server_rst.Fields("replica").Value.ToString <> "" Then
                            If server_rst.Fields("replica").Value.ToString = "True" Then
                                replica = "True"
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try
            Catch ex As Exception
                Err.Clear()
            End Try
            Exit Sub

        Catch ex As Exception
            Err.Clear()
            ' Keeps the path and error text for later display. The error is also logged.
            ubicacion = "Base Datos Access " & ubicaion_dir & ex.Message
            errors_log(ex.Message, "Servicio Eventos - Module1 - base_dat")
        End Try


    End Sub
    ''' <summary>
    ''' Opens the caller's connection to schema db_file on the MySQL server named in server_rst,
    ''' using the MySQL ODBC 8.0 Unicode driver. Returns True on success. On failure it returns
    ''' False and writes to both the event log and errors_hst. The caller owns the connection and
    ''' closes it.
    ''' </summary>
    Public Function carga_db(conecction As ADODB.Connection, db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value & "")
            carga_db = True
        Catch ex As Exception
            Err.Clear()
            carga_db = False
            eventlog_control.WriteEntry("Error cargadb - " + ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module1 - carga_db")
        End Try

    End Function
    ''' <summary>
    ''' Creates schema nom_base through base_ver, with the name in backticks. Returns True on
    ''' success and False when the statement throws, for example when the schema already exists.
    ''' </summary>
    Public Function crear_basdat(base As ADODB.Connection, nom_base As String) As Boolean
        Try
            base_ver.Execute("create database `" & nom_base & "`;")
            Return True
        Catch ex As Exception
            Err.Clear()
            crear_basdat = False
            errors_log(ex.Message, "Servicio Eventos - Module1 - crear_basdat")
        End Try

    End Function
    ''' <summary>
    ''' Replaces base_ver with a new connection to information_schema on the server named in
    ''' server_rst, so base_dat must have run first.
    ''' </summary>
    Public Sub base_datver()
        Try
            'carga la base de datos informatio_schema para verificar las base de datos existentes

            base_ver = New ADODB.Connection
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value & "")

        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("Error Basedatver - " + ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module1 - base_datver")
        End Try

    End Sub

    ''' <summary>
    ''' Keeps only letters, digits, "_" and "$". For example, "12-A 7" becomes "12A7". The result is
    ''' concatenated into table names, where a parameter cannot be used.
    ''' </summary>
    Private Function val_cuenta(cuenta As String) As String
        Dim tmp, letra As String
        letra = ""
        tmp = ""
        For a = 1 To Len(cuenta)
            letra = Mid$(cuenta, a, 1)
            If Char.IsLetterOrDigit(CChar(letra)) OrElse letra = "_" OrElse letra = "$" Then

                tmp = tmp & letra

            End If
        Next
        val_cuenta = tmp
    End Function

    ''' <summary>
    ''' Appends one input parameter per value, in order, to match the "?" placeholders by position.
    ''' Each value is sent as adVarWChar text: Nothing becomes "", and the number 9 is sent as "9".
    ''' The size is the text length but at least 1, so an empty string still gets a nonzero size.
    ''' </summary>
    Friend Function comando_sql(conexion As ADODB.Connection, sql As String, ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = If(valor Is Nothing, "", valor.ToString)
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), texto))
        Next
        Return comando
    End Function

    ''' <summary>
    ''' Converts text from dd/MM/yyyy to yyyy-MM-dd using the invariant culture. Input in any other
    ''' shape makes ParseExact throw.
    ''' </summary>
    Private Function fecha_format(ByVal fecha As String) As String

        fecha_format = Date.ParseExact(fecha, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)


    End Function
    ''' <summary>
    ''' Writes one event row to t_&lt;account&gt;historia in schema hst_Tellatra. In order, it
    ''' cleans the account, makes sure the schema exists and opens hist_cn, creates the table or
    ''' adds missing columns, looks up the cost centre, then inserts. On any failure it calls itself
    ''' again through re_hist_dat with the same arguments, and only then logs the error.
    ''' </summary>
    Public Function hist_dat(cuenta As String, num_part As String, codigo As String, tipo As String, prioridad As Integer, descripcion As String, nom_cuenta As String, particion As String, hora_d As DateTime, fecha_d As DateTime, comentario As String, receptor As String, linea As String) As Boolean
        Dim fecha, hora As String              'variables para almacenar fecha y hora
        Dim rst_conteo As ADODB.Recordset
        Dim hist_cn As New ADODB.Connection
        Dim nom_base_hist As String
        Dim operador As String
        Dim rst_cent_cost As ADODB.Recordset
        Dim centro_cost As String
        Dim afectados As Object = Nothing
        ' fecha becomes yyyy-MM-dd and hora becomes 24-hour HH:mm:ss. Both are computed before the
        ' Try, so a conversion error here reaches the caller.
        fecha = fecha_format(Format(fecha_d, "dd/MM/yyyy"))
        hora = Format(hora_d, "HH:mm:ss")
        Try
            ' The cleaned account is used for the table name, the cuenta_mst column and the
            ' cliente lookup alike.
            cuenta = val_cuenta(cuenta)


            nom_base_hist = "hst_Tellatra"
            ' The loop is left only after the schemata lookup succeeds. Each exception closes
            ' base_ver, reopens it with base_datver and tries again, so the loop keeps going while
            ' MySQL cannot be reached.
            Do
                rst_conteo = New ADODB.Recordset
                Try
                    rst_conteo.Open("select schema_name from schemata WHERE schema_name = '" + nom_base_hist + "'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
                    If rst_conteo.EOF = True Then
                        If crear_basdat(base_ver, nom_base_hist) Then

                            If carga_db(hist_cn, nom_base_hist) Then

                            End If

                        End If
                    Else

                        ' The result is not checked. If the connection did not open, the CREATE
                        ' TABLE below throws and control reaches the outer Catch.
                        carga_db(hist_cn, nom_base_hist)

                    End If
                    rst_conteo.Close()
                    rst_conteo = Nothing
                    Exit Do
                Catch ex As Exception
                    If rst_conteo IsNot Nothing Then
                        If rst_conteo.State > 0 Then
                            rst_conteo.Close()
                        Else
                            rst_conteo = Nothing
                        End If
                    End If
                    Err.Clear()
                    If base_ver IsNot Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    base_datver()
                End Try
            Loop
            ' The operator text, "fecha_mon - hora_mon - " followed by the system label, is stored
            ' in both opr and clacificar.
            operador = ""
            If idioma = "English" Then
                operador = fecha_mon + " - " + hora_mon + " - " + "Automatic Control System"
            Else
                operador = fecha_mon + " - " + hora_mon + " - " + "Control Automático del Sistema"
            End If

            ' New tables get every column at creation. The ALTER statements below add columns
            ' missing from older tables; each one throws when its column already exists and that
            ' error is cleared, so they can run in any order.
            hist_cn.Execute("CREATE TABLE if not exists t_" + cuenta + "historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,fecha_organizacion  VARCHAR(25)  NULL,hora_organizacion  VARCHAR(25)  NULL,fecha_recepcion  VARCHAR(25)  NULL,hora_recepcion  VARCHAR(25)  NULL,fecha_despacho  VARCHAR(25)  NULL,hora_despacho  VARCHAR(25)  NULL,hora_apertura1  VARCHAR(25)  NULL,hora_apertura2  VARCHAR(25)  NULL,hora_cierre1  VARCHAR(25)  NULL,hora_cierre2  VARCHAR(25)  NULL,centro_costos  VARCHAR(25)  NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  text  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,clacificar  VARCHAR(255)  NULL, opr  VARCHAR(255)  NULL, id serial)")
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            Try
                hist_cn.Execute("alter table t_" + cuenta + "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try
            ' The cost centre comes from the cliente row for the cleaned account. It stays empty
            ' when there is no match.
            rst_cent_cost = New ADODB.Recordset
            centro_cost = ""
            rst_cent_cost.Open(comando_sql(dbs, "select cuenta,cent_cost from cliente where cuenta = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_cent_cost.EOF = False Then
                centro_cost = rst_cent_cost.Fields("cent_cost").Value.ToString
            End If
            rst_cent_cost.Close()
            ' In the insert that follows, the hora column gets the formatted hora_d. The
            ' organizacion and recepcion columns get fecha and hora. The fecha_d, hora_d and
            ' despacho columns get fecha_mon and hora_mon.
            rst_cent_cost = Nothing
            ' The 24 placeholders bind by position to the 24 listed columns, so the values must
            ' stay in the same order. Every value is sent as text, prioridad included.
            comando_sql(hist_cn, "insert into t_" + cuenta + "historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" + "?,?,?,?," + "?,?,?,?," + "?,?,?,?," + "?,?,?,?," + "?,?,?,?," + "?,?,?,?" + ")", cuenta, fecha, prioridad, hora, nom_cuenta, particion, tipo, codigo, descripcion, num_part, hora_mon, fecha_mon, comentario, operador, receptor, linea, operador, fecha, hora, fecha, hora, fecha_mon, hora_mon, centro_cost).Execute(afectados, , ADODB.CommandTypeEnum.adCmdText)

            ' Each call opens its own hist_cn and closes it here.
            hist_cn.Close()
            hist_cn = Nothing
        Catch ex As Exception
            Err.Clear()
            If hist_cn IsNot Nothing Then
                If hist_cn.State > 0 Then
                    hist_cn.Close()
                End If
                hist_cn = Nothing
            End If
            ' Repeats the whole write with the same arguments. errors_log runs only after that
            ' repeat returns.
            re_hist_dat(cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea)
            errors_log(ex.Message, "Servicio Eventos - Module1 - hist_dat")
        End Try

    End Function

    ''' <summary>
    ''' Calls hist_dat with the same arguments, which is what lets hist_dat repeat itself from its
    ''' Catch.
    ''' </summary>
    Private Sub re_hist_dat(cuenta As String, num_part As String, codigo As String, tipo As String, prioridad As Integer, descripcion As String, nom_cuenta As String, particion As String, hora_d As DateTime, fecha_d As DateTime, comentario As String, receptor As String, linea As String)
        hist_dat(cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea)
    End Sub

    ''' <summary>
    ''' Replaces every space with "+". For example, "a b c" becomes "a+b+c". For an empty input the
    ''' loop never runs and the function returns Nothing.
    ''' </summary>
    Public Function borra_space(ByVal texto As String) As String
        For a = 1 To Len(texto)
            If Mid(texto, a, 1) = " " Then
                borra_space = borra_space & "+"
            Else
                borra_space = borra_space & Mid(texto, a, 1)
            End If
        Next
    End Function

    ''' <summary>
    ''' Subtracts h2 from h1 and returns the TimeSpan text. For example, "10:30:00" minus "08:15:00"
    ''' gives "02:15:00", and "08:00:00" minus "09:00:00" gives "-01:00:00". Time-only strings parse
    ''' with the same current date, so only the times differ. Text that fails to parse counts as
    ''' DateTime.MinValue.
    ''' </summary>
    Public Function RestarHoras(ByVal h1 As String, ByVal h2 As String) As String
        Dim dh1, dh2 As DateTime
        Try
            DateTime.TryParse(h1, dh1)
            DateTime.TryParse(h2, dh2)
            RestarHoras = (dh1 - dh2).ToString
        Catch ex As Exception
            Err.Clear()
            Dim dh3, dh4 As DateTime
            DateTime.TryParse(h1, dh3)
            DateTime.TryParse("00:00:00", dh4)
            RestarHoras = (dh3 - dh4).ToString
        End Try

    End Function
    ''' <summary>
    ''' Adds two "H:mm" strings and wraps the hour back into a single day. Both inputs need an hour
    ''' and a minute part, or CInt and the array index throw. Example for the plain case: "10:20"
    ''' plus "02:15" gives hour sum 12 and 35 minutes, so the two TimeSpans are added and the result
    ''' is "12:35:00".
    ''' </summary>
    Public Function SumarHoras(ByVal h1 As String, ByVal h2 As String) As String
        Dim array1() As String = h1.Split(CChar(":"))
        Dim array2() As String = h2.Split(CChar(":"))
        Dim hora1, hora2, res1 As Integer
        hora1 = CInt((array1(0)))
        hora2 = CInt((array2(0)))
        res1 = hora1 + hora2
        ' When the first hour is 23 or more, the second hour minus one becomes the result hour,
        ' plus one more if the minutes carry. For example, "23:30" plus "02:40": the hour is 1,
        ' the minutes total 70, so the hour becomes 2 and the result is "02:10:00".
        If Val(array1(0)) >= 23 Then
            If Val(array2(0)) > 0 Then
                hora1 = CInt((array1(0)))
                hora2 = CInt((array2(0)))
                hora2 = hora2 - 1
                Dim hora_min1, hora_min2, res2 As Integer
                hora_min1 = CInt((array1(1)))
                hora_min2 = CInt((array2(1)))
                res2 = hora_min1 + hora_min2
                If res2 >= 60 Then
                    hora2 = hora2 + 1
                    Dim result = res2 - 60
                    Dim ts As New TimeSpan
                    ts = TimeSpan.Parse(hora2 & ":" & result & ":00")
                    Return ts.ToString
                Else
                    Dim ts As New TimeSpan
                    ts = TimeSpan.Parse(hora2 & ":" & res2 & ":00")
                    Return ts.ToString
                End If
            Else
                ' When the first hour is 23 or more and the second is 0, a minute carry wraps to
                ' hour 00. For example, "23:40" plus "00:30" gives "00:10:00".
                Dim hora_min1, hora_min2, res2 As Integer
                hora_min1 = CInt((array1(1)))
                hora_min2 = CInt((array2(1)))
                res2 = hora_min1 + hora_min2
                If res2 > 60 Then

                    Dim resm = res2 - 60
                    Dim resh = "00" & ":" & CStr(resm) & ":00"
                    Dim ts As New TimeSpan
                    ts = TimeSpan.Parse(resh)
                    Return ts.ToString

                Else
                    Dim ts As New TimeSpan
                    ts = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)
                    Return ts.ToString
                End If
            End If
        Else
            ' When the hour sum is above 23, 24 is subtracted. For example, "20:10" plus "05:20"
            ' gives hour 1 and 30 minutes, so the result is "01:30:00".
            If res1 >= 23 Then
                If res1 > 23 Then
                    res1 = res1 - 24
                    Dim hora_min1, hora_min2, res2 As Integer
                    hora_min1 = CInt((array1(1)))
                    hora_min2 = CInt((array2(1)))
                    res2 = hora_min1 + hora_min2
                    If res2 >= 60 Then
                        Dim resm As Integer = res2 - 60
                        res1 = res1 + 1
                        Dim resh = CStr(res1) & ":" & CStr(resm) & ":00"
                        Dim ts As New TimeSpan
                        ts = TimeSpan.Parse(resh)
                        Return ts.ToString
                    Else
                        Dim resh = CStr(res1) & ":" & CStr(res2) & ":00"
                        Dim ts As New TimeSpan
                        ts = TimeSpan.Parse(resh)
                        Return ts.ToString
                    End If
                Else
                    ' When the hour sum is exactly 23 and the minutes carry, the result wraps to
                    ' 00. For example, "22:50" plus "01:20" gives "00:10:00".
                    Dim hora_min1, hora_min2, res2 As Integer
                    hora_min1 = CInt((array1(1)))
                    hora_min2 = CInt((array2(1)))
                    res2 = hora_min1 + hora_min2
                    If res2 > 60 Then
                        res1 = res1 + 1
                        If res1 > 23 Then
                            Dim resm As Integer = res2 - 60
                            Dim resh = "00" & ":" & CStr(resm) & ":00"
                            Dim ts As New TimeSpan
                            ts = TimeSpan.Parse(resh)
                            Return ts.ToString
                        Else
                            Dim resh = CStr(res1) & CStr(res2) & ":00"
                            Dim ts As New TimeSpan
                            ts = TimeSpan.Parse(resh)
                            Return ts.ToString
                        End If
                    Else
                        Dim ts As New TimeSpan
                        ts = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)
                        Return ts.ToString
                    End If
                End If
            Else
                ' When the hour sum is below 23, a minute carry adds one hour. For example,
                ' "20:40" plus "01:30" gives "22:10:00".
                Dim hora_min1, hora_min2, res2 As Integer
                hora_min1 = CInt((array1(1)))
                hora_min2 = CInt((array2(1)))
                res2 = hora_min1 + hora_min2
                If res2 > 60 Then
                    res1 = res1 + 1
                    Dim result = res2 - 60
                    If res1 > 23 Then
                        Dim resh = "00" & ":" & CStr(result) & ":00"
                        Dim ts As New TimeSpan
                        ts = TimeSpan.Parse(resh)
                        Return ts.ToString
                    Else
                        Dim resh = CStr(res1) & ":" & CStr(result) & ":00"
                        Dim ts As New TimeSpan
                        ts = TimeSpan.Parse(resh)
                        Return ts.ToString
                    End If
                Else
                    Dim ts As New TimeSpan
                    ts = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)
                    Return ts.ToString
                End If

            End If

        End If

    End Function
    ''' <summary>
    ''' Drops the characters " &amp; / \ { } [ ] |. For example, a/b"c becomes abc. errors_log uses
    ''' it on messages before inserting them.
    ''' </summary>
    Public Function valida_textbox(text As String)
        Dim letra, nom_usr As String
        letra = ""
        nom_usr = ""
        For a = 1 To Len(text)
            letra = Mid$(text, a, 1)

            If letra <> Chr(34) AndAlso letra <> "&" AndAlso letra <> "/" AndAlso letra <> Chr(92) AndAlso letra <> "{" AndAlso letra <> "}" AndAlso letra <> "[" AndAlso letra <> "]" AndAlso letra <> "|" Then

                nom_usr = nom_usr & letra

            End If
        Next
        valida_textbox = nom_usr
    End Function
    ''' <summary>
    ''' Drops "&lt;" and "&gt;" and keeps everything else.
    ''' </summary>
    Public Function valida_textbox_excel(text As String)
        Dim letra, nom_usr As String
        letra = ""
        nom_usr = ""
        For a = 1 To Len(text)
            letra = Mid$(text, a, 1)

            If letra <> "<" AndAlso letra <> ">" Then

                nom_usr = nom_usr & letra

            End If
        Next
        valida_textbox_excel = nom_usr
    End Function

    ''' <summary>
    ''' Returns True only when a service named mysql (matched in any case) exists and is running.
    ''' The mysql8 service is checked only when no mysql service exists, so an installed but stopped
    ''' mysql service gives False. Any exception also gives False.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            Dim sc As ServiceController
            If valida_isservices("MYSQL") = True Then
                sc = New ServiceController("mysql")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    If sc IsNot Nothing Then
                        sc = Nothing
                    End If
                    Return True
                End If
            Else
                If valida_isservices("MYSQL8") = True Then
                    sc = New ServiceController("mysql8")
                    If sc.Status.Equals(ServiceControllerStatus.Running) Then
                        If sc IsNot Nothing Then
                            sc = Nothing
                        End If
                        Return True
                    End If
                End If

            End If

            Return False

        Catch ex As Exception
            Err.Clear()
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Compares each installed service name, converted to upper case, with servicio, so servicio
    ''' must itself be given in upper case to match.
    ''' </summary>
    Private Function valida_isservices(ByVal servicio As String) As Boolean
        Try

            Dim arrServic() As ServiceController = ServiceController.GetServices()
            For I As Integer = 0 To arrServic.Length() - 1
                If StrConv(arrServic(I).ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next I
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module
