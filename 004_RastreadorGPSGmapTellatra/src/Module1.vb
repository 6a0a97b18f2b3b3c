' The members of 012's Module1 (012_Tellatra/src/Module1.vb) that this program uses. 012's Module1 does not
' compile alone here: it calls hist_dat_id, hist_cuenta and re_hist_dat_id of 012's Module2 and the rest of
' 012, so only these members are written here, as 012 has them.
Module Module1
    Public idioma As String = ""
    ''' <summary>
    ''' Settings row of serv_com (Jet file server.dll): campo_srv, campo_port, campo_usr and campo_psw
    ''' give every MySQL connection.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    Public serv_cn As ADODB.Connection
    ' Made here, so that carga_db(dbs, "tellatra") in frm_gpsMap_Load has a connection to open.
    Public dbs As New ADODB.Connection
    Public dbs1 As ADODB.Connection
    Public rst_gps As ADODB.Recordset
    Public base_ver As New ADODB.Connection

    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst("campo_srv").Value & "; PORT=" & server_rst("campo_port").Value & "; Database=information_schema; UID=" & server_rst("campo_usr").Value & "; PWD=" & server_rst("campo_psw").Value)
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the closed connection given on database db_file; False when it fails.
    ''' </summary>
    Public Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst("campo_srv").Value & "; PORT=" & server_rst("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst("campo_usr").Value & "; PWD=" & server_rst("campo_psw").Value)
            Return True
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
End Module
