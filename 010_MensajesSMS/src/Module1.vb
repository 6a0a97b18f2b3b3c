' Keeps shared ADO connections to a MySQL server reached through the ODBC 8.0 Unicode driver, and
' uses them to store error records and SMS history. Host, port, user and password always come from
' the current row of server_rst. base_datver must run first so that base_ver points at
' information_schema. errors_log and carga_hst_db query it to see whether their schema exists,
' create it with crear_basdat when it does not, connect with carga_db, ensure their table exists
' and insert one row through ejecuta_parametros. valida_service separately checks that a MySQL
' Windows service is installed and running.
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.SqlClient.SqlConnection
Module Module1
    ''' <summary>
    ''' Fallback error sink, used when a failure cannot be written to the errors_log schema itself.
    ''' </summary>
    Public eventlog_sms As New EventLog '// objeto de registro de eventos
    Public idioma As String = "" '// electo variable idioma
    ''' <summary>
    ''' base_datver replaces this with a connection to information_schema, so the unqualified
    ''' schemata queries and the create database statements run here.
    ''' </summary>
    Public base_ver As New ADODB.Connection '// objeto de conexión para manejo de bases
    Public rs As New ADODB.Recordset '// Objeto de manejo de recordset
    ''' <summary>
    ''' carga_db writes its error rows through this connection with the table qualified as
    ''' errors_log.errors_hst, so it must already be open for that insert to work.
    ''' </summary>
    Public dbs As New ADODB.Connection '// Objeto de manejo de conexiones a las bases de datos
    Public serv_cn As ADODB.Connection
    ''' <summary>
    ''' Its current row supplies campo_srv, campo_port, campo_usr and campo_psw to every connection
    ''' string, so it must be open and positioned on a row before base_datver or carga_db runs.
    ''' </summary>
    Public server_rst As New ADODB.Recordset '// objeto de manejo de conexión de de servidor de bases de datos
    Public valida_registro As Boolean = True
    Public telefono As Boolean = False
    Public rst_registro As ADODB.Recordset

    Public Function crear_basdat(ByVal base As ADODB.Connection, ByVal nom_base As String) As Boolean
        '******************************************************
        '* NOMBRE: crear_basdat
        '* DESCRIPCION: Función para crear bases de datos en
        '* el servidor
        '******************************************************
        Try
            ' Backticks in the name are doubled so it stays one quoted identifier, e.g. a`b
            ' becomes `a``b`; the statement always runs on base_ver, whatever connection is passed
            ' in.
            base_ver.Execute("create database `" & Replace(nom_base, "`", "``") & "`;")
            crear_basdat = True
        Catch ex As Exception
            crear_basdat = False

            ' errors_log calls this function to create the errors_log schema, so reporting that
            ' failure back through errors_log could recurse; the event log is used instead.
            If nom_base <> "errors_log" Then
                errors_log(ex.Message, "Servicio Eventos - Module1 - crear_basdat")
            Else
                eventlog_sms.WriteEntry("error crear_basdat - " & ex.Message)
            End If
            Err.Clear()
        End Try

    End Function
    Public Function errors_log(ByVal msg_error As String, ByVal campo_err As String) As Boolean
        '******************************************************
        '* NOMBRE: errors_log
        '* DESCRIPCION: Función para salvar los mensajes de error
        '******************************************************
        Dim rs_current As New ADODB.Recordset
        Dim current_db As New ADODB.Connection

        Try
            ' No schema prefix on schemata, so this only works while base_ver is connected to
            ' information_schema.
            rs_current.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)
            If Not rs_current.EOF Then
                If (carga_db(current_db, "errors_log")) Then
                    ' With if not exists, running this on every call is harmless and also covers a
                    ' schema that exists without its table.
                    current_db.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' Date and time are stored as dd/MM/yyyy and HH:mm:ss text in VARCHAR columns,
                    ' and the message first loses the characters that valida_textbox strips.
                    ejecuta_parametros(current_db, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), CStr(valida_textbox(msg_error)), campo_err)
                End If
            Else
                ' Schema missing: create it, then follow the same table and insert steps as the
                ' branch above.
                If crear_basdat(base_ver, "errors_log") Then
                    If (carga_db(current_db, "errors_log")) Then
                        current_db.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                        ejecuta_parametros(current_db, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), CStr(valida_textbox(msg_error)), campo_err)
                    End If
                End If
            End If
            ' Close only objects whose State is above zero, that is, still open; the Catch block
            ' repeats this so a failed log write leaves no open connection behind.
            If rs_current IsNot Nothing Then
                If (rs_current.State > 0) Then
                    rs_current.Close()
                End If
                rs_current = Nothing
            End If
            If current_db IsNot Nothing Then
                If (current_db.State > 0) Then
                    current_db.Close()
                End If
                current_db = Nothing
            End If
        Catch ex As Exception
            If rs_current IsNot Nothing Then
                If (rs_current.State > 0) Then
                    rs_current.Close()
                End If
                rs_current = Nothing
            End If
            If current_db IsNot Nothing Then
                If (current_db.State > 0) Then
                    current_db.Close()
                End If
                current_db = Nothing
            End If
            Err.Clear()
        End Try

    End Function
    Public Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        '******************************************************
        '* NOMBRE: carga_db
        '* DESCRIPCION: Función para la lectura de los registros de la
        '* base de datos.
        '******************************************************
        Try
            ' Values from server_rst and db_file are concatenated into the connection string
            ' unchanged.
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value, "", "")
            carga_db = True
        Catch e As Exception
            carga_db = False
            eventlog_sms.WriteEntry("error cargadb - " & e.Message)
            ' An exception from this insert is not caught here and reaches the caller of carga_db.
            ejecuta_parametros(dbs, "insert into errors_log.errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), CStr(valida_textbox(e.Message)), "Servicio Mensajes_SMS - Module1 - carga_db")
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' The return type is undeclared, so the filtered String comes back as Object.
    ''' </summary>
    Public Function valida_textbox(ByVal text As String)
        '******************************************************
        '* NOMBRE: valida_textbox
        '* DESCRIPCION: Función para valida que un textbox solo
        '* posea caracteres admitidos en la base de datos.
        '******************************************************
        Dim aux_text As String = ""
        Dim n As Integer
        ' Drops the characters " & / \ { } [ ] | and keeps everything else in order, e.g. a/b[c]
        ' becomes abc; an empty or Nothing text gives an empty string because Len returns 0.
        For n = 1 To Len(text)
            If Mid(text, n, 1) <> Chr(34) Then
                If Mid(text, n, 1) <> Chr(38) Then
                    If Mid(text, n, 1) <> Chr(47) Then
                        If Mid(text, n, 1) <> Chr(92) Then
                            If Mid(text, n, 1) <> Chr(123) Then
                                If Mid(text, n, 1) <> Chr(125) Then
                                    If Mid(text, n, 1) <> Chr(91) Then
                                        If Mid(text, n, 1) <> Chr(93) Then
                                            If Mid(text, n, 1) <> Chr(124) Then
                                                aux_text = aux_text & Mid(text, n, 1)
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
        Return aux_text
    End Function
    Public Sub base_datver()
        Try
            ' An opening failure is swallowed, which leaves base_ver unopened; later schemata
            ' queries in errors_log and carga_hst_db then throw into their own Catch blocks.
            base_ver = New ADODB.Connection '// objeto de conexión para manejo de bases
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value, "", "")
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only once the insert call has returned; a missing schema is created on the way.
    ''' </summary>
    Public Function carga_hst_db(ByVal modem As String, ByVal fecha As String, ByVal hora As String, ByVal mensaje As String) As Boolean

        Dim current_db As New ADODB.Connection

        Dim rs_current As New ADODB.Recordset
        Try
            carga_hst_db = False

            rs_current.Open("select schema_name from schemata WHERE schema_name = 'sms_msj_hst'", base_ver)
            ' EOF means information_schema has no sms_msj_hst schema yet.
            If rs_current.EOF Then
                If crear_basdat(base_ver, "sms_msj_hst") Then
                    If (carga_db(current_db, "sms_msj_hst")) Then
                        ' fecha and hora are DATE and TIME columns here, so the strings passed in
                        ' must be in a form MySQL accepts for those types.
                        current_db.Execute("CREATE TABLE if not exists sms_msj_hst (modem  VARCHAR(10)  NULL,fecha  DATE  NULL,hora  TIME  NULL,mensaje  text  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                        ejecuta_parametros(current_db, "insert into sms_msj_hst (modem,fecha,hora,mensaje) values (?,?,?,?)", modem, fecha, hora, mensaje)
                        carga_hst_db = True
                    End If
                End If

            Else
                If (carga_db(current_db, "sms_msj_hst")) Then
                    current_db.Execute("CREATE TABLE if not exists sms_msj_hst (modem  VARCHAR(10)  NULL,fecha  DATE  NULL,hora  TIME  NULL,mensaje  text  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                    ejecuta_parametros(current_db, "insert into sms_msj_hst (modem,fecha,hora,mensaje) values (?,?,?,?)", modem, fecha, hora, mensaje)
                    carga_hst_db = True
                End If
            End If
            ' Reaching this line means the Open above succeeded, so the recordset is closed
            ' without a State check.
            rs_current.Close()
            rs_current = Nothing
            If current_db IsNot Nothing Then
                If (current_db.State > 0) Then
                    current_db.Close()
                End If
                current_db = Nothing
            End If

        Catch e As Exception
            ' On any failure the result stays False, as set at the start, and the exception is
            ' discarded after cleanup.
            If rs_current IsNot Nothing Then
                If (rs_current.State > 0) Then
                    rs_current.Close()
                End If
                rs_current = Nothing
            End If
            If current_db IsNot Nothing Then
                If (current_db.State > 0) Then
                    current_db.Close()
                End If
                current_db = Nothing
            End If
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Binds valores in order to the ? placeholders of sql, e.g. four values for the four ? of an
    ''' insert; exceptions from the command are not caught here.
    ''' </summary>
    Friend Sub ejecuta_parametros(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        '******************************************************
        '* NOMBRE: ejecuta_parametros
        '* DESCRIPCION: Ejecuta una sentencia pasando los valores
        '* como parámetros.
        '******************************************************
        Dim cmd As New ADODB.Command
        Dim afectados As Object = Nothing
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        For Each valor As String In valores
            ' A Nothing value is sent as an empty string.
            Dim dato As String = If(valor, "")
            ' Every value goes as a wide long text input, and Len + 1 keeps the size at least 1
            ' even for an empty string.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adLongVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Len(dato) + 1, dato))
        Next
        cmd.Execute(afectados)
    End Sub
    ''' <summary>
    ''' Replaces each space with "+", for the text of the web gateway URL.
    ''' </summary>
    Public Function borra_space(ByVal texto As String) As String
        ' The result starts as Nothing and is built by concatenation, e.g. hola mundo gives
        ' hola+mundo; for an empty text the loop never runs and Nothing is returned.
        For a = 1 To Len(texto)
            If Mid(texto, a, 1) = " " Then
                borra_space = borra_space & "+"
            Else
                borra_space = borra_space & Mid(texto, a, 1)
            End If
        Next
    End Function
    Public Function valida_service() As Boolean
        '******************************************************
        '* NOMBRE: valida_service
        '* DESCRIPCION: Función para validar si los servicios que
        '* necesita el software están levantados.
        '******************************************************

        Try
            Dim objSrv As ServiceController
            ' MYSQL is checked before MYSQL8, and because of ElseIf an installed but stopped MYSQL
            ' returns False without looking at MYSQL8.
            If valida_isservices("MYSQL") Then
                objSrv = New ServiceController("mysql")

                If objSrv.Status.Equals(ServiceControllerStatus.Running) Then
                    If objSrv IsNot Nothing Then
                        objSrv = Nothing
                    End If
                    Return True
                End If

            ElseIf valida_isservices("MYSQL8") Then
                objSrv = New ServiceController("mysql8")
                If objSrv.Status.Equals(ServiceControllerStatus.Running) Then
                    If objSrv IsNot Nothing Then
                        objSrv = Nothing
                    End If
                    Return True
                End If
            End If
            ' Reached when neither name is installed, or when the installed one is not in the
            ' Running state.
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
    Private Function valida_isservices(ByVal servicio As String) As Boolean
        '******************************************************
        '* NOMBRE: valida_isservices
        '* DESCRIPCION: Función para validar si un servicio está
        '* instalado en el sistema.
        '******************************************************

        Try
            Dim mySerives() As ServiceController = ServiceController.GetServices()
            For Each lServs As ServiceController In mySerives
                ' Only the installed name is upper-cased, so the argument must already be upper
                ' case; valida_isservices("mysql") never matches.
                If StrConv(lServs.ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try

    End Function
End Module
