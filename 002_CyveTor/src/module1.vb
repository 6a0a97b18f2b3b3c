' Keeps shared ADODB connections to a MySQL server reached through the ODBC driver, plus helpers
' that log errors and store history rows there. Every connection string is read from the current
' row of server_rst, so server_rst must be open and positioned before base_datver or carga_db run.
' base_datver opens base_ver on information_schema. errors_log and carga_hst_db then look up their
' database in schemata through base_ver and create it with crear_basdat when it is missing. They
' open it with carga_db and insert through ejecuta_con_parametros. valida_service separately
' reports whether a MySQL Windows service is running.
Imports System.ServiceProcess
Imports ADODB
Module Module1
    Public serv_cn As Connection
    ''' <summary>
    ''' Source of the server, port, user and password fields, read again each time a connection
    ''' string is built.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    ''' <summary>
    ''' Connection to information_schema, replaced by base_datver and used for schemata lookups and
    ''' CREATE DATABASE.
    ''' </summary>
    Public base_ver As New ADODB.Connection
    Public rs As New ADODB.Recordset
    Public dbs As New ADODB.Connection
    Public idioma As String = ""
    Public eventlog_siss As New EventLog
    ''' <summary>
    ''' Opens the caller's connection on database db_file and returns True. On any failure it shows
    ''' the error in a message box and returns False, leaving the connection closed.
    ''' </summary>
    Public Function carga_db(ByVal conecction As Connection, ByVal db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields.Item("campo_srv").Value & "; PORT=" & server_rst.Fields.Item("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields.Item("campo_usr").Value & "; PWD=" & server_rst.Fields.Item("campo_psw").Value, "", "", ADODB.ConnectOptionEnum.adConnectUnspecified)
            Return True
        Catch ex As Exception
            carga_db = False
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Doubling backticks keeps the name a single quoted identifier, so a`b becomes `a``b`. The
    ''' statement runs through base_ver. Failures are logged and return False.
    ''' </summary>
    Public Function crear_basdat(ByVal base As Connection, ByVal nom_base As String) As Boolean
        Try
            base_ver.Execute("create database `" & Replace(nom_base, "`", "``") & "`;")
            Return True
        Catch ex As Exception
            crear_basdat = False
            errors_log(ex.Message, "Servicio Eventos - Module1 - crear_basdat")
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Binds each value in order to the next ? placeholder as a wide-string input parameter, so
    ''' values never become part of the SQL text.
    ''' </summary>
    Friend Sub ejecuta_con_parametros(ByVal conexion As Connection, ByVal sql As String, ByVal ParamArray valores() As Object)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' A Nothing value is sent as an empty string. Math.Max keeps the declared size at
            ' least 1 for it, and "hola" gets size 4.
            Dim texto As String = CStr(If(valor, ""))
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        cmd.Execute()
    End Sub
    ''' <summary>
    ''' Writes one row to errors_hst in the errors_log database, creating the database and the table
    ''' on first use. Date and time are stored as text, as dd/MM/yyyy and HH:mm:ss. The message
    ''' first passes through valida_textbox.
    ''' </summary>
    Public Function errors_log(ByVal msg_error As String, ByVal campo_err As String) As Boolean
        Dim re_st_log As New ADODB.Recordset
        Dim conn_hist As New ADODB.Connection
        Try
            ' Runs on base_ver, so schemata resolves in information_schema and base_datver must
            ' already have connected.
            re_st_log.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)
            If re_st_log.EOF = False Then
                If carga_db(conn_hist, "errors_log") Then
                    ' Converting to UTC and back to local gives the local clock time.
                    ejecuta_con_parametros(conn_hist, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), valida_textbox(msg_error), campo_err)

                End If
            Else
                If crear_basdat(base_ver, "errors_log") Then
                    If carga_db(conn_hist, "errors_log") Then
                        ' The table is created only in the branch that just made the database.
                        ' When the database already exists, errors_hst is assumed to be present.
                        conn_hist.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        ejecuta_con_parametros(conn_hist, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), valida_textbox(msg_error), campo_err)
                    End If
                End If
            End If
            If re_st_log IsNot Nothing Then
                ' State 0 is closed, so only an open object is closed before the reference is
                ' dropped.
                If re_st_log.State > 0 Then
                    re_st_log.Close()
                End If
                re_st_log = Nothing
            End If
            If conn_hist IsNot Nothing Then
                If conn_hist.State > 0 Then
                    conn_hist.Close()
                End If
                conn_hist = Nothing
            End If
        Catch ex As Exception
            If re_st_log IsNot Nothing Then
                If re_st_log.State > 0 Then
                    re_st_log.Close()
                End If
                re_st_log = Nothing
            End If
            If conn_hist IsNot Nothing Then
                If conn_hist.State > 0 Then
                    conn_hist.Close()
                End If
                conn_hist = Nothing
            End If
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Returns True when any field of the provider's table schema rowset equals La_Tabla, ignoring
    ''' case and surrounding spaces, so " orders " matches ORDERS. Errors and no match both give
    ''' False.
    ''' </summary>
    Public Function Existe(ByVal dbs_his_dat As ADODB.Connection, ByVal La_Tabla As String) As Boolean
        Try
            Dim rt As New ADODB.Recordset
            Dim TAB As String
            Dim arrTAB() As String
            Dim i As Integer
            rt = dbs_his_dat.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
            'cargar Recordset
            If Not rt.EOF Then
                'Cargar los Nombre de las tablas en array
                TAB = rt.GetString(StringFormat:=ADODB.StringFormatEnum.adClipString)
                ' GetString puts tabs between fields, so each field is compared on its own rather
                ' than only the table name column.
                arrTAB = Split(TAB, vbTab)
                For i = 0 To UBound(arrTAB)
                    If Trim(UCase(arrTAB(i))) = Trim(UCase(La_Tabla)) Then
                        Existe = True
                        Exit For
                    End If
                Next
            End If
            rt.Close()
            rt = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Replaces base_ver with a new connection to information_schema and writes an event log entry
    ''' when it opens. On failure the error is dropped and base_ver stays unopened.
    ''' </summary>
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields.Item("campo_srv").Value & "; PORT=" & server_rst.Fields.Item("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields.Item("campo_usr").Value & "; PWD=" & server_rst.Fields.Item("campo_psw").Value, "", "", ADODB.ConnectOptionEnum.adConnectUnspecified)
            eventlog_siss.WriteEntry("Carga BaseDatVer")
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as errors_log, but for database sms_msj_hst and table whats_msj_hst. fecha and
    ''' hora go into DATE and TIME columns, so they must be strings MySQL accepts there, such as
    ''' yyyy-MM-dd and HH:mm:ss. Returns True only after the insert runs.
    ''' </summary>
    Public Function carga_hst_db(ByVal fecha As String, ByVal hora As String, ByVal mensaje As String) As Boolean
        Try
            carga_hst_db = False
            Dim re_st_log As New ADODB.Recordset
            Dim conn_hist As New ADODB.Connection
            re_st_log.Open("select schema_name from schemata WHERE schema_name = 'sms_msj_hst'", base_ver)
            If re_st_log.EOF = True Then
                If crear_basdat(base_ver, "sms_msj_hst") Then
                    If carga_db(conn_hist, "sms_msj_hst") Then
                        conn_hist.Execute("CREATE TABLE if not exists whats_msj_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(500)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                        ejecuta_con_parametros(conn_hist, "insert into whats_msj_hst (fecha,hora,mensaje) values (?,?,?)", fecha, hora, mensaje)
                        carga_hst_db = True
                    End If
                End If
            Else
                If carga_db(conn_hist, "sms_msj_hst") Then
                    ' Unlike errors_log, CREATE TABLE IF NOT EXISTS also runs when the database
                    ' already exists, so a missing table is recreated.
                    conn_hist.Execute("CREATE TABLE if not exists whats_msj_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(500)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                    ejecuta_con_parametros(conn_hist, "insert into whats_msj_hst (fecha,hora,mensaje) values (?,?,?)", fecha, hora, mensaje)
                    carga_hst_db = True
                End If
            End If
            re_st_log.Close()
            re_st_log = Nothing
            If conn_hist IsNot Nothing Then
                If conn_hist.State > 0 Then
                    conn_hist.Close()
                End If
                conn_hist = Nothing
            End If

        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Drops every " &amp; / \ { } [ ] | character and keeps the rest in order, so a"b/c becomes
    ''' abc. Nothing or an empty string gives "".
    ''' </summary>
    Public Function valida_textbox(ByVal text As String)
        Dim tex_msj As String = ""
        For i = 1 To Len(text)
            If Not Mid(text, i, 1) = Chr(34) Then
                If Not Mid(text, i, 1) = Chr(38) Then
                    If Not Mid(text, i, 1) = Chr(47) Then
                        If Not Mid(text, i, 1) = Chr(92) Then
                            If Not Mid(text, i, 1) = Chr(123) Then
                                If Not Mid(text, i, 1) = Chr(125) Then
                                    If Not Mid(text, i, 1) = Chr(91) Then
                                        If Not Mid(text, i, 1) = Chr(93) Then
                                            If Not Mid(text, i, 1) = Chr(124) Then
                                                tex_msj = tex_msj & Mid(text, i, 1)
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
        Return tex_msj
    End Function
    ''' <summary>
    ''' Looks for a service named MYSQL first and only falls back to MYSQL8 when MYSQL is not
    ''' installed. If MYSQL exists but is stopped, the result is False without checking MYSQL8.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            Dim sc As ServiceController
            If valida_isservices("MYSQL") Then
                sc = New ServiceController("mysql")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    If sc IsNot Nothing Then
                        sc = Nothing
                    End If
                    Return True
                End If
            ElseIf valida_isservices("MYSQL8") Then
                sc = New ServiceController("mysql8")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    If sc IsNot Nothing Then
                        sc = Nothing
                    End If
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Each installed service name is upper-cased before comparing, so the argument must already be
    ''' upper case. Returns False when none match or enumeration fails.
    ''' </summary>
    Private Function valida_isservices(ByVal servicio As String) As Boolean
        Try
            Dim ser() As ServiceController = ServiceController.GetServices
            For i As Integer = 0 To ser.Length - 1
                If StrConv(ser(i).ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
End Module
