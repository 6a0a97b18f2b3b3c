''' <summary>
''' Connections shared by the tray and its screens, as in the other programs' Module1: dbs on tellatra,
''' dbs1 on the messages history, base_ver on information_schema, all built from the serv_com row that
''' Form1.base_dat leaves in server_rst; idioma is the language read there.
''' </summary>
Module Module1
    Public dbs As ADODB.Connection
    Public dbs1 As ADODB.Connection
    Public base_ver As New ADODB.Connection
    Public server_rst As ADODB.Recordset
    Public idioma As String = ""

    Public Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value, "", "")
            carga_db = True
        Catch ex As Exception
            carga_db = False
            Err.Clear()
        End Try
    End Function

    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value, "", "")
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens dbs1 on the history database nom_base, creating the database first when it is missing.
    ''' </summary>
    Public Function carga_hst_db(ByVal nom_base As String) As Boolean
        Try
            Dim cmd As New ADODB.Command
            Dim rs_current As New ADODB.Recordset
            cmd.ActiveConnection = base_ver
            cmd.CommandText = "select schema_name from schemata WHERE schema_name = ?"
            cmd.Parameters.Append(cmd.CreateParameter("schema_name", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, nom_base))
            rs_current.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_current.EOF Then
                base_ver.Execute("create database `" & Replace(nom_base, "`", "``") & "`")
            End If
            rs_current.Close()
            dbs1 = New ADODB.Connection
            carga_hst_db = carga_db(dbs1, nom_base)
        Catch ex As Exception
            carga_hst_db = False
            Err.Clear()
        End Try
    End Function
End Module
