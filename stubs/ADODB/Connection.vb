' Stand-in for the ADODB COM library, over ODBC: Connection.
' MySQL strings ("Driver={...}; Server=..") go to ODBC as they are; a Jet string
' ("Provider=Microsoft.Jet.OLEDB.4.0; data source=PATH; Jet OLEDB:Database Password=..")
' opens PATH as an SQLite file through the SQLite3 ODBC driver (the Jet password is dropped; a missing
' file is an error, as with Jet).
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Odbc

Namespace ADODB

    Public Class Connection
        Friend Cn As OdbcConnection
        Friend IsSqlite As Boolean
        Public Property ConnectionString As String = ""
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property CommandTimeout As Integer = 30

        Public ReadOnly Property State As Integer
            Get
                Return If(Cn IsNot Nothing AndAlso Cn.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1)
            If State = ObjectStateEnum.adStateOpen Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Dim odbc As String = ToOdbc(Me.ConnectionString)
            If UserID <> "" Then odbc &= ";UID=" & UserID
            If Password <> "" Then odbc &= ";PWD=" & Password
            IsSqlite = odbc.IndexOf("sqlite", StringComparison.OrdinalIgnoreCase) >= 0
            Dim c As New OdbcConnection(odbc)
            c.Open()
            Cn = c
        End Sub

        ' Jet strings become SQLite ODBC strings; anything else is passed on unchanged.
        Friend Shared Function ToOdbc(s As String) As String
            Dim keys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each part In s.Split(";"c)
                Dim i = part.IndexOf("="c)
                If i > 0 Then keys(part.Substring(0, i).Trim()) = part.Substring(i + 1).Trim()
            Next
            If keys.ContainsKey("Provider") AndAlso keys("Provider").StartsWith("Microsoft.Jet", StringComparison.OrdinalIgnoreCase) Then
                Dim path As String = ""
                keys.TryGetValue("Data Source", path)
                Return "Driver={SQLite3};Database=" & path.Replace("\"c, "/"c) & ";NoCreat=1"
            End If
            Return s
        End Function

        Public Sub Close()
            If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Cn.Close()
            Cn = Nothing
        End Sub

        Public Function Execute(CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Dim affected As Integer
            Dim tables = Run(CommandText, Nothing, affected)
            RecordsAffected = affected
            Dim rs As New Recordset
            rs.Attach(Me, CommandText, Nothing, tables)
            Return rs
        End Function

        ' adSchemaTables: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE of the current database.
        Public Function OpenSchema(Schema As SchemaEnum, Optional Restrictions As Object = Nothing, Optional SchemaID As Object = Nothing) As Recordset
            Dim sql As String
            If IsSqlite Then
                sql = "SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, name AS TABLE_NAME, upper(type) AS TABLE_TYPE FROM sqlite_master WHERE type IN ('table','view') ORDER BY name"
            Else
                sql = "SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, CASE TABLE_TYPE WHEN 'BASE TABLE' THEN 'TABLE' ELSE TABLE_TYPE END AS TABLE_TYPE FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() ORDER BY TABLE_NAME"
            End If
            Return Execute(sql)
        End Function

        ' Runs one statement (or batch) with positional "?" values; returns every result that has columns,
        ' each as a DataTable of Object columns, and the rows affected.
        Friend Function Run(sql As String, values As IList(Of Object), ByRef affected As Integer) As List(Of DataTable)
            If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Dim result As New List(Of DataTable)
            SyncLock Me
                Using cmd As New OdbcCommand(sql, Cn)
                    cmd.CommandTimeout = CommandTimeout
                    If values IsNot Nothing Then
                        For Each v In values
                            cmd.Parameters.Add(New OdbcParameter("", ToDb(v)))
                        Next
                    End If
                    Using rd = cmd.ExecuteReader()
                        Do
                            If rd.FieldCount > 0 Then result.Add(ReadTable(rd))
                        Loop While rd.NextResult()
                        affected = rd.RecordsAffected
                    End Using
                End Using
            End SyncLock
            Return result
        End Function

        Private Shared Function ReadTable(rd As OdbcDataReader) As DataTable
            Dim t As New DataTable
            For i = 0 To rd.FieldCount - 1
                Dim name = rd.GetName(i), n = name, k = 1
                While t.Columns.Contains(n)
                    k += 1 : n = name & k
                End While
                t.Columns.Add(n, GetType(Object)).ExtendedProperties("type") = rd.GetFieldType(i)
            Next
            Dim vals(rd.FieldCount - 1) As Object
            While rd.Read()
                For i = 0 To vals.Length - 1
                    Dim v = rd.GetValue(i)
                    ' ADO gives TIME columns as a Date on 1899-12-30.
                    If TypeOf v Is TimeSpan Then v = New Date(1899, 12, 30).Add(CType(v, TimeSpan))
                    vals(i) = v
                Next
                t.Rows.Add(vals)
            End While
            t.AcceptChanges()
            Return t
        End Function

        ' A value as ODBC can bind it.
        Friend Shared Function ToDb(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is TimeSpan Then Return CType(v, TimeSpan).ToString("hh\:mm\:ss")
            If TypeOf v Is Date AndAlso CDate(v).Date = New Date(1899, 12, 30) Then Return CDate(v).ToString("HH:mm:ss")
            If TypeOf v Is ULong OrElse TypeOf v Is UInteger Then Return Convert.ToDecimal(v)
            If TypeOf v Is [Enum] Then Return Convert.ToInt32(v)
            Return v
        End Function
    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

End Namespace
