' Checks whether a MySQL Windows service is installed and running, and opens ADODB connections to
' MySQL through the ODBC 8.0 driver. Connection settings come from a password-protected Jet
' database in the common application data folder. base_dat must run first, because base_datver and
' carga_db read server, port, user and password from the current row of server_rst. Failures are
' caught and written to the shared event log, and the calling code gets False rather than an
' exception.
Imports System.ServiceProcess


Module Module1
    Public serv_cn As ADODB.Connection
    Public dbs As ADODB.Connection
    ''' <summary>
    ''' Stays open after base_dat, so every later connect reads the campo_* fields from whichever
    ''' row is current, which is the first row right after opening.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    Public base_ver As New ADODB.Connection
    Public eventlog_services_ctr As New System.Diagnostics.EventLog
    Public app_ext_bol As Boolean = False
    ''' <summary>
    ''' Only falls back to "MYSQL8" when no service named mysql exists. If mysql exists but is
    ''' stopped, this returns False even when mysql8 is running. Pending states also count as not
    ''' running.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            If valida_isservices("MYSQL") = True Then
                Using serviceName As New ServiceController("mysql")
                    If serviceName.Status.Equals(ServiceControllerStatus.Running) Then
                        Return True
                    End If
                End Using
            ElseIf valida_isservices("MYSQL8") = True Then
                Using serviceName As New ServiceController("mysql8")
                    If serviceName.Status.Equals(ServiceControllerStatus.Running) Then
                        Return True
                    End If
                End Using
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

    Public Sub base_dat()
        Try
            Dim str_path_appdata As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"
            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & str_path_appdata & ";Jet OLEDB:Database Password=PASSWORD_PLACEHOLDER")
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Catch ex As Exception
            ' Failures here are written to the event log.
            Err.Clear()
            eventlog_services_ctr.WriteEntry("Error base_dat - " & ex.Message)
        End Try
    End Sub
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            ' Connects to information_schema with the same stored credentials and replaces any
            ' earlier base_ver object.
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
        Catch ex As Exception
            Err.Clear()
            eventlog_services_ctr.WriteEntry("Error Basedatver - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection object passed in against the named database, so it must be passed in
    ''' closed; True means the open succeeded.
    ''' </summary>
    Public Function carga_db(conecction As ADODB.Connection, db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
            carga_db = True

        Catch ex As Exception
            Err.Clear()
            carga_db = False
            eventlog_services_ctr.WriteEntry("Error cargadb - " & ex.Message)
        End Try
    End Function

    Private Function valida_isservices(servicio As String) As Boolean
        Try
            Dim allServices() As ServiceController = ServiceController.GetServices()
            For Each sc As ServiceController In allServices
                ' Only the installed name is upper-cased, so the caller must pass servicio in
                ' upper case. For example, "MYSQL8" matches a service named mysql8.
                If StrConv(sc.ServiceName, vbUpperCase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
        Return False
    End Function

End Module
