' Opens MySQL connections over ODBC and keeps an error history for the replica control service.
' Both connection strings built here take server, port, user and password from the current row of
' server_rst, so that recordset must be open and positioned before carga_db or base_datver run.
' base_datver opens base_ver on information_schema. errors_log then uses base_ver to see whether
' the errors_log database exists, creates it and its errors_hst table when missing, and writes the
' message through inserta_error after valida_textbox strips symbols. Existe and valida_service
' answer table and MySQL service checks, and failures inside these functions are caught and either
' sent to the event log or dropped.
Imports System.ServiceProcess

Module Module1

    '#Region "Variables"
    Public dbs As ADODB.Connection ' Coneccion database
    Public serv_cn As New ADODB.Connection
    ''' <summary>
    ''' Supplies campo_srv, campo_port, campo_usr and campo_psw to the connection strings, so its
    ''' current row decides which server every connection reaches.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    ''' <summary>
    ''' Receives the failure messages from Existe, crear_basdat, carga_db and base_datver.
    ''' </summary>
    Public eventlog_replica As New EventLog
    ''' <summary>
    ''' Connection to information_schema that base_datver replaces. errors_log and crear_basdat send
    ''' their statements through it, so it must be open before they are called.
    ''' </summary>
    Public base_ver As New ADODB.Connection

    '#Region "Funciones_propias"
    Function Existe(ByVal dbs_his_dat As ADODB.Connection, ByVal La_Tabla As String) As Boolean 'valida si la tabla existe o no
        Try
            Dim rs_existe As New ADODB.Recordset
            rs_existe = dbs_his_dat.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
            If rs_existe.EOF = False Then
                ' Only the table-name column of the schema rowset is compared. The match ignores
                ' case and surrounding spaces.
                Do While Not rs_existe.EOF
                    If Trim(UCase(CStr(rs_existe.Fields("TABLE_NAME").Value))) = Trim(UCase(La_Tabla)) Then
                        Existe = True
                        Exit Do
                    End If
                    rs_existe.MoveNext()
                Loop
            End If
            rs_existe.Close()
            rs_existe = Nothing
        Catch ex As Exception
            Module1.eventlog_replica.WriteEntry("Error Replica Control -  Modulo 1 Existe - " + ex.Message)
            Err().Clear()
        End Try
    End Function
    Function crear_basdat(ByVal base As ADODB.Connection, ByVal nom_base As String) As Boolean

        Try
            ' The statement is sent through base_ver, with the name in MySQL backticks so it is
            ' read as one identifier. For errors_log this sends create database `errors_log`;.
            base_ver.Execute("create database `" + nom_base + "`;")
            Return True
        Catch ex As Exception
            crear_basdat = False
            ' Failures go only to the event log, because errors_log itself calls this function.
            eventlog_replica.WriteEntry("Error Servicio Eventos - Module1 - crear_basdat - " + ex.Message)
            Err().Clear()
        End Try

    End Function
    Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        Try
            ' Opens the given connection on database db_file of the server in server_rst's current
            ' row. A failed open is logged and returns False, so callers skip the work that needs
            ' this connection.
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
            Return True
        Catch ex As Exception
            carga_db = False
            eventlog_replica.WriteEntry("Error Modulo1 Carga_db - " + ex.Message)
            Err().Clear()
        End Try

    End Function
    Function errors_log(ByVal msg_error As String, ByVal campo_err As String) As Boolean

        Dim db_errors_log As New ADODB.Recordset
        Dim cn_errors_log As New ADODB.Connection
        Try
            ' base_ver is open on information_schema, so schemata here is the server's list of
            ' databases. A row back means the errors_log database already exists.
            db_errors_log.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)
            If Not db_errors_log.EOF Then
                If carga_db(cn_errors_log, "errors_log") Then

                    ' Symbols are stripped from the message before it is stored. The event tag in
                    ' campo_err is passed unchanged.
                    inserta_error(cn_errors_log, CStr(valida_textbox(msg_error)), campo_err)

                End If
            Else
                ''' Creamos la BD y Tabla de errores.
                If crear_basdat(base_ver, "errors_log") Then
                    If carga_db(cn_errors_log, "errors_log") Then

                        ' if not exists makes a repeat run harmless. MySQL fills id as serial, and
                        ' the temp columns stay NULL because inserta_error sets only four columns.
                        cn_errors_log.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        inserta_error(cn_errors_log, CStr(valida_textbox(msg_error)), campo_err)

                    End If
                End If
            End If
            ' A State above zero means the object is still open, so only open objects are closed
            ' before release. The Catch repeats this cleanup so that an error midway still closes
            ' them.
            If db_errors_log IsNot Nothing Then
                If db_errors_log.State > 0 Then
                    db_errors_log.Close()
                End If
                db_errors_log = Nothing
            End If
            If cn_errors_log IsNot Nothing Then
                If cn_errors_log.State > 0 Then
                    cn_errors_log.Close()
                End If
                cn_errors_log = Nothing
            End If
        Catch ex As Exception
            If db_errors_log IsNot Nothing Then
                If db_errors_log.State > 0 Then
                    db_errors_log.Close()
                End If
                db_errors_log = Nothing
            End If
            If cn_errors_log IsNot Nothing Then
                If cn_errors_log.State > 0 Then
                    cn_errors_log.Close()
                End If
                cn_errors_log = Nothing
            End If
            ' Any error is swallowed here with no event-log entry, so a failed write leaves no
            ' trace.
            Err().Clear()
        End Try

    End Function
    Private Sub inserta_error(ByVal cn_errors_log As ADODB.Connection, ByVal mensaje As String, ByVal campo_err As String)
        ' Date and time are stored as text, day first with a four-digit year and a 24-hour clock,
        ' to match the VARCHAR columns of errors_hst.
        Dim fecha As String = Format(Now(), "dd/MM/yyyy")
        Dim hora As String = Format(Now(), "HH:mm:ss")
        Dim cmd_errors_log As New ADODB.Command
        cmd_errors_log.ActiveConnection = cn_errors_log
        ' The ? markers are bound by position, so the four parameters must be appended in this
        ' column order.
        cmd_errors_log.CommandText = "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)"
        ' Math.Max keeps each declared size at least 1, so an empty string still gets a valid
        ' parameter size.
        cmd_errors_log.Parameters.Append(cmd_errors_log.CreateParameter("fecha", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(fecha)), fecha))
        cmd_errors_log.Parameters.Append(cmd_errors_log.CreateParameter("hora", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(hora)), hora))
        cmd_errors_log.Parameters.Append(cmd_errors_log.CreateParameter("mensaje", ADODB.DataTypeEnum.adLongVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mensaje)), mensaje))
        cmd_errors_log.Parameters.Append(cmd_errors_log.CreateParameter("evento", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(campo_err)), campo_err))
        cmd_errors_log.Execute()
    End Sub
    ''' <summary>
    ''' Rebuilds the text one character at a time, dropping the double quote, ampersand, slash,
    ''' backslash, braces, square brackets and vertical bar. For example a/b[c] becomes abc, and an
    ''' empty or Nothing input gives an empty string. No return type is declared, so the result is
    ''' Object and callers wrap it in CStr.
    ''' </summary>
    Function valida_textbox(ByVal text As String)
        Dim Counter1 As Integer
        Dim cad As String
        cad = ""
        For Counter1 = 1 To Len(text)
            If Mid(text, Counter1, 1) <> Chr(34) Then
                If Mid(text, Counter1, 1) <> Chr(38) Then
                    If Mid(text, Counter1, 1) <> Chr(47) Then
                        If Mid(text, Counter1, 1) <> Chr(92) Then
                            If Mid(text, Counter1, 1) <> Chr(123) Then
                                If Mid(text, Counter1, 1) <> Chr(125) Then
                                    If Mid(text, Counter1, 1) <> Chr(91) Then
                                        If Mid(text, Counter1, 1) <> Chr(93) Then
                                            If Mid(text, Counter1, 1) <> Chr(124) Then
                                                cad = cad & Mid(text, Counter1, 1)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next Counter1
        valida_textbox = cad
    End Function
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            ' Replaces any earlier base_ver with a fresh connection to information_schema on the
            ' server in server_rst's current row.
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & "information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
        Catch ex As Exception
            eventlog_replica.WriteEntry("Error Basedatver ADO - " + ex.Message)
            errors_log(ex.Message, "Replicador - Module1 - base_datver_ADO")
            eventlog_replica.WriteEntry("Error Replica Control - Modulo1 base_datver_ADO - " + ex.Message)
            Err().Clear()
        End Try
    End Sub
    Function valida_service() As Boolean
        Try
            ' MYSQL is tried first. If that service exists but is not running, the result is False
            ' and MYSQL8 is not checked. Any error also gives False.
            If valida_isservices("MYSQL") Then
                Using ControladorServicio As New ServiceController("mysql")
                    If ControladorServicio.Status.Equals(ServiceControllerStatus.Running) Then
                        Return True
                    End If
                End Using
            Else
                If valida_isservices("MYSQL8") Then
                    Using ControladorServicio As New ServiceController("mysql8")
                        If ControladorServicio.Status.Equals(ServiceControllerStatus.Running) Then
                            Return True
                        End If
                    End Using
                End If
            End If

            Return False
        Catch ex As Exception
            Err().Clear()
            Return False
        End Try
    End Function
    '#End_Region

    Private Function valida_isservices(ByVal servicio As String) As Boolean
        Try
            Dim servicios As ServiceController() = ServiceController.GetServices
            For Each srvce As ServiceController In servicios
                ' Service names are uppercased before the comparison, so the argument must already
                ' be in upper case. A name that matches no service falls through and returns the
                ' default False.
                If StrConv(srvce.ServiceName, vbUpperCase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err().Clear()
            Return False
        End Try
    End Function
End Module
