' Fills the tipos lookup table with 27 English event-type names, issuing one SQL insert per name
' through a caller-supplied database object.
Imports GMap.NET.MapProviders
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports System.Data.SqlClient

Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because siss_dbs is typed as Object, each Execute call is resolved at run time. An object
    ''' without a matching Execute method fails only when the first insert runs.
    ''' </summary>
    Private Sub insert_tipos_eng(ByVal siss_dbs As Object)

        ' Nothing checks whether these names already exist, so a second call inserts every name
        ' again unless the table's own constraints reject duplicates.
        siss_dbs.Execute("insert into tipos (nombre) values ('ALARM ON')")
        siss_dbs.Execute("insert into tipos (nombre) values ('OPEN')")
        siss_dbs.Execute("insert into tipos (nombre) values ('GENERAL ALARM')")
        siss_dbs.Execute("insert into tipos (nombre) values ('OPENING AFTER HOURS')")
        siss_dbs.Execute("insert into tipos (nombre) values ('OPENING NOT RECEIVED')")
        siss_dbs.Execute("insert into tipos (nombre) values ('AUTOTEST NOT RECEIVED')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CHANGE OF OPERATOR')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CLOSE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CLOSING NOT RECEIVED')")
        siss_dbs.Execute("insert into tipos (nombre) values ('FAULT')")
        siss_dbs.Execute("insert into tipos (nombre) values ('FIRE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('INFORMATIVE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('HOME OPERATOR')")
        siss_dbs.Execute("insert into tipos (nombre) values ('PANIC')")
        siss_dbs.Execute("insert into tipos (nombre) values ('OPENING REPORT')")
        siss_dbs.Execute("insert into tipos (nombre) values ('RESTORE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('BURGLARY')")
        siss_dbs.Execute("insert into tipos (nombre) values ('SABOTAGE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('PERIODIC TEST SYSTEM')")
        siss_dbs.Execute("insert into tipos (nombre) values ('ZONE BYPASS')")
        siss_dbs.Execute("insert into tipos (nombre) values ('OVERRUN INACTIVITY')")
        siss_dbs.Execute("insert into tipos (nombre) values ('IMPROPER CLOSURE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('PANIC ANDROID')")
        siss_dbs.Execute("insert into tipos (nombre) values ('OPENING HOURS LAST')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CLOSING TIME PAST')")
        siss_dbs.Execute("insert into tipos (nombre) values ('MEDICAL EMERGENCY')")
        ' The rows go in strictly in the order written here. If any Execute throws, the remaining
        ' names are skipped, and this method does not undo the rows already inserted.
        siss_dbs.Execute("insert into tipos (nombre) values ('OPENING AFTER ALARM')")

    End Sub

End Class
