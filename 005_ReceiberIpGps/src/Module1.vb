Imports System.ServiceProcess

''' <summary>
''' The shared members Service1 and the two listeners call, as the other services' Module1 hold them (009 Module1).
''' server_rst must hold the serv_com row (base_dat) before carga_db runs.
''' </summary>
Module Module1
    Public eventlog_Ip_Gps As EventLog = New EventLog()

    Public server_rst As New ADODB.Recordset()
    Public dbs As New ADODB.Connection()
    Public serv_cn As ADODB.Connection
    ''' <summary>
    ''' puerto_ip_gps, opened in OnStart; both listeners read their port from its first row.
    ''' </summary>
    Public rst_rec_ip_ebs As ADODB.Recordset

    Public replica As Boolean = False
    ''' <summary>
    ''' "English" selects English texts; any other value selects Spanish.
    ''' </summary>
    Public idioma As String = ""
    Public app_ext_bol As Boolean = False

    ''' <summary>
    ''' Seconds without data on each port, counted by carga_ip and reset by the listeners.
    ''' </summary>
    Public contador_gps, contador_sky As Integer

    ''' <summary>
    ''' Opens the given connection on database db_file with the host, port and credentials of the current server_rst row.
    ''' A failure goes to the event log only, since errors_log itself opens its connection here.
    ''' </summary>
    Public Function carga_db(conecction As ADODB.Connection, db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
            carga_db = True
        Catch ex As Exception
            carga_db = False
            eventlog_Ip_Gps.WriteEntry("Error Carga_db - " & ex.Message)
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Drops the characters " &amp; / \ { } [ ] | and keeps the rest, e.g. a\b/c|d becomes abcd.
    ''' </summary>
    Public Function valida_textbox(text As String)
        Dim cadena_with As String = ""
        For i As Integer = 1 To Len(text)
            If InStr("""&/\{}[]|", Mid(text, i, 1)) = 0 Then
                cadena_with = cadena_with & Mid(text, i, 1)
            End If
        Next
        valida_textbox = cadena_with
    End Function

    ''' <summary>
    ''' Writes the message into errors_log.errors_hst (db/005_ReceiberIpGps.sql makes them). Every failure is swallowed.
    ''' </summary>
    Public Function errors_log(msg_error As String, campo_err As String) As Boolean
        Dim db_ins As New ADODB.Connection()
        Try
            If carga_db(db_ins, "errors_log") Then
                Dim comando As New ADODB.Command
                comando.ActiveConnection = db_ins
                comando.CommandText = "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)"
                For Each valor As String In {Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), valida_textbox(msg_error), campo_err}
                    comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
                Next
                comando.Execute()
                db_ins.Close()
                errors_log = True
            End If
        Catch ex As Exception
            If db_ins.State > 0 Then db_ins.Close()
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' True only when a MYSQL or MYSQL8 service exists and is running.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            Dim sc As ServiceController
            If valida_isservices("MYSQL") Then
                sc = New ServiceController("mysql")
                Return sc.Status.Equals(ServiceControllerStatus.Running)
            ElseIf valida_isservices("MYSQL8") Then
                sc = New ServiceController("mysql8")
                Return sc.Status.Equals(ServiceControllerStatus.Running)
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

    Private Function valida_isservices(servicio As String) As Boolean
        Try
            For Each servicio_instalado As ServiceController In ServiceController.GetServices()
                If StrConv(servicio_instalado.ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err.Clear()
        End Try
        Return False
    End Function

End Module
