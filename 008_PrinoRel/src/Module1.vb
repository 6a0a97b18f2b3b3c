Imports System.ServiceProcess
Module Module1
    ''' <summary>
    ''' The members correo calls, as the other services' Module1 hold them (002 module1, 010 Module1).
    ''' server_rst must be positioned on the serv_com row before carga_db or base_datver run.
    ''' </summary>
    Public serv_cn As ADODB.Connection
    Public server_rst As New ADODB.Recordset
    Public base_ver As New ADODB.Connection
    Public dbs As New ADODB.Connection
    Public idioma As String = ""
    Public eventlog_mail As New EventLog
    Public rst_registro As ADODB.Recordset
    Public valida_registro As Boolean = True
    ''' <summary>
    ''' Builds the ODBC string from the current server_rst row with db_file as the database. On
    ''' failure it shows the message and returns False.
    ''' </summary>
    Public Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields.Item("campo_srv").Value & "; PORT=" & server_rst.Fields.Item("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields.Item("campo_usr").Value & "; PWD=" & server_rst.Fields.Item("campo_psw").Value, "", "", ADODB.ConnectOptionEnum.adConnectUnspecified)
            Return True
        Catch ex As Exception
            carga_db = False
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Function
    Public Function crear_basdat(ByVal base As ADODB.Connection, ByVal nom_base As String) As Boolean
        Try
            base_ver.Execute("create database `" & Replace(nom_base, "`", "``") & "`;")
            Return True
        Catch ex As Exception
            crear_basdat = False
            errors_log(ex.Message, "Servicio Correo - Module1 - crear_basdat")
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Values bind to the ? placeholders in order, all as adVarWChar input parameters.
    ''' </summary>
    Public Sub ejecuta_con_parametros(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = CStr(If(valor, ""))
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        cmd.Execute()
    End Sub
    ''' <summary>
    ''' Writes into errors_log.errors_hst and creates the database on first use. Every failure is
    ''' swallowed.
    ''' </summary>
    Public Function errors_log(ByVal msg_error As String, ByVal campo_err As String) As Boolean
        Dim re_st_log As New ADODB.Recordset
        Dim conn_hist As New ADODB.Connection
        Try
            re_st_log.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)
            If re_st_log.EOF = False Then
                If carga_db(conn_hist, "errors_log") Then
                    ejecuta_con_parametros(conn_hist, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), valida_textbox(msg_error), campo_err)
                End If
            Else
                If crear_basdat(base_ver, "errors_log") Then
                    If carga_db(conn_hist, "errors_log") Then
                        conn_hist.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        ejecuta_con_parametros(conn_hist, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), valida_textbox(msg_error), campo_err)
                    End If
                End If
            End If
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
    ''' Opens the information_schema connection that errors_log, carga_hst_db and crear_basdat
    ''' query. A failure is swallowed and leaves base_ver unusable.
    ''' </summary>
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields.Item("campo_srv").Value & "; PORT=" & server_rst.Fields.Item("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields.Item("campo_usr").Value & "; PWD=" & server_rst.Fields.Item("campo_psw").Value, "", "", ADODB.ConnectOptionEnum.adConnectUnspecified)
            eventlog_mail.WriteEntry("Carga BaseDatVer")
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one line of the mail history, sms_msj_hst.correos_hst, creating the database and
    ''' table if missing. fecha and hora go as text into DATE and TIME columns. Returns True only
    ''' after the insert has run.
    ''' </summary>
    Public Function carga_hst_db(ByVal fecha As String, ByVal hora As String, ByVal mensaje As String) As Boolean
        Try
            carga_hst_db = False
            Dim re_st_log As New ADODB.Recordset
            Dim conn_hist As New ADODB.Connection
            re_st_log.Open("select schema_name from schemata WHERE schema_name = 'sms_msj_hst'", base_ver)
            If re_st_log.EOF = True Then
                If crear_basdat(base_ver, "sms_msj_hst") = False Then
                    re_st_log.Close()
                    Return False
                End If
            End If
            If carga_db(conn_hist, "sms_msj_hst") Then
                conn_hist.Execute("CREATE TABLE if not exists correos_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                ejecuta_con_parametros(conn_hist, "insert into correos_hst (fecha,hora,mensaje) values (?,?,?)", fecha, hora, mensaje)
                carga_hst_db = True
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
    ''' Drops the characters " &amp; / \ { } [ ] and |.
    ''' </summary>
    Public Function valida_textbox(ByVal text As String)
        Dim tex_msj As String = ""
        For i = 1 To Len(text)
            If InStr(Chr(34) & Chr(38) & Chr(47) & Chr(92) & Chr(123) & Chr(125) & Chr(91) & Chr(93) & Chr(124), Mid(text, i, 1)) = 0 Then
                tex_msj = tex_msj & Mid(text, i, 1)
            End If
        Next
        Return tex_msj
    End Function
    ''' <summary>
    ''' MYSQL8 is checked only when no service named MYSQL exists. Returns True only when the
    ''' service found is Running.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            Dim sc As ServiceController
            If valida_isservices("MYSQL") Then
                sc = New ServiceController("mysql")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    Return True
                End If
            ElseIf valida_isservices("MYSQL8") Then
                sc = New ServiceController("mysql8")
                If sc.Status.Equals(ServiceControllerStatus.Running) Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
    Private Function valida_isservices(ByVal servicio As String) As Boolean
        Try
            Dim servicios() As ServiceController = ServiceController.GetServices
            For i As Integer = 0 To servicios.Length - 1
                If StrConv(servicios(i).ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
End Module
