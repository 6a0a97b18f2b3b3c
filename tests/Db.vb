Imports System.ServiceProcess

' Helpers for the tests: a connection to the local MariaDB the programs use, waiting for a condition, a table kept
' aside while a test works it, and stopping a service.
Public Module Db
    Public Function Open(Optional database As String = "tellatra") As ADODB.Connection
        Dim cn As New ADODB.Connection
        cn.Open("Driver={mysql odbc 8.0 unicode driver}; Server=127.0.0.1; PORT=3306; Database=" & database & "; UID=tellatra; PWD=tellatra")
        Return cn
    End Function

    Public Function Scalar(sql As String, Optional database As String = "tellatra") As String
        Dim cn As ADODB.Connection = Open(database)
        Try
            Dim rs As ADODB.Recordset = cn.Execute(sql)
            Return If(rs.EOF, Nothing, rs.Fields(0).Value.ToString)
        Finally
            cn.Close()
        End Try
    End Function

    Public Sub Exec(sql As String, Optional database As String = "tellatra")
        Dim cn As ADODB.Connection = Open(database)
        cn.Execute(sql)
        cn.Close()
    End Sub

    ' Polls until the condition holds (errors count as "not yet"); False after the timeout.
    Public Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Now < until
            Try
                If condition() Then Return True
            Catch ex As Exception
            End Try
            Threading.Thread.Sleep(500)
        End While
        Return False
    End Function

    ' Runs the body with the table emptied; its rows come back afterwards.
    Public Sub WithTableSaved(table As String, body As Action)
        Exec("drop table if exists " & table & "_saved")
        Exec("create table " & table & "_saved as select * from " & table)
        Exec("delete from " & table)
        Try
            body()
        Finally
            Exec("delete from " & table)
            Exec("insert into " & table & " select * from " & table & "_saved")
            Exec("drop table " & table & "_saved")
        End Try
    End Sub

    ' Stops the service and waits (up to 30 s) until it is seen stopped.
    Public Sub StopAndWait(service As ServiceController)
        service.Stop()
        WaitFor(Function()
                    service.Refresh()
                    Return service.Status = ServiceControllerStatus.Stopped
                End Function, 30)
    End Sub
End Module
