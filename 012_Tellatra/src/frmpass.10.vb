' Part of the frmpass form that fills the tipos table with a fixed list of event type names. It
' runs one insert statement per name through a database object handed in by the caller.
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' siss_dbs has no declared type, so it is Object and each Execute call is bound at run time.
    ''' The caller must pass an open database object whose Execute takes a SQL string. If any call
    ''' fails, the rest are skipped, and nothing here undoes the rows already written.
    ''' </summary>
    Private Sub insert_tipos(ByVal siss_dbs)
        'This function inserts the alarm event types into tipos
        siss_dbs.Execute("insert into tipos (nombre) values ('ALARMA ACTIVADA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('APERTURA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('ALARMA GENERAL')")
        siss_dbs.Execute("insert into tipos (nombre) values ('APERTURA FUERA DE HORARIO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('APERTURA NO RECIBIDA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('AUTOTEST NO RECIBIDO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CAMBIO DE OPERADOR')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CIERRE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CIERRE NO RECIBIDO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('FALLA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('INCENDIO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('INFORMATIVO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('INICIO DE OPERADOR')")
        siss_dbs.Execute("insert into tipos (nombre) values ('PANICO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('REPORTE DE APERTURA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('REPORTE DE VIGILANCIA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('RESTAURACION')")
        siss_dbs.Execute("insert into tipos (nombre) values ('ROBO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('SABOTAJE')")
        siss_dbs.Execute("insert into tipos (nombre) values ('TEST PERIODICO DEL SISTEMA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('VIGILANTE FALTO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('ANULACION DE ZONAS')")
        siss_dbs.Execute("insert into tipos (nombre) values ('INACTIVIDAD EXCEDIDA')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CIERRE INDEBIDO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('PANICO ANDROID')")
        siss_dbs.Execute("insert into tipos (nombre) values ('APERTURA PASADA DE HORARIO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('CIERRE PASADO DE HORARIO')")
        siss_dbs.Execute("insert into tipos (nombre) values ('EMERGENCIA MEDICA')")
        ' Rows are written in statement order, so this name is always the last one added by a
        ' complete run.
        siss_dbs.Execute("insert into tipos (nombre) values ('APERTURA DESPUÉS DE ALARMA')")
    End Sub
End Class
