Imports Microsoft.VisualBasic
Imports ADODB
Imports System
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Windows.Forms

Partial Module Module2_6

    ''' <summary>
    ''' Records one alarm event in a per-account history table of the hst_Tellatra database, and
    ''' supplies that table's quoted name. hist_dat_id unpacks the event array, formats its date and
    ''' time, and calls hist_cuenta. It then replaces the account id with val_cuenta_id's result,
    ''' opens or creates the history database, ensures the table and its later-added columns exist,
    ''' and reads the account's cost centre through Module1.dbs. Finally it inserts the row as 24
    ''' text parameters. Errors inside the inner steps are only logged, while an error escaping to
    ''' the outer handler closes the connection, logs it and passes the event to re_hist_dat_id.
    ''' tabla_hist doubles any backtick in the id and wraps the name in backticks, so id 123 gives
    ''' `t_123historia` and a`b gives `t_a``bhistoria`.
    ''' </summary>
    Private Function tabla_hist(id As Object) As String
        Return "`t_" & (id & "").Replace("`", "``") & "historia`"
    End Function

    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        ' The array must hold at least 13 elements in this fixed order; these reads sit outside
        ' any Try, so a shorter array throws straight to the caller.
        Dim id As Object = array_id(0)
        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim prioridad As Object = array_id(4)
        Dim descrip As Object = array_id(5)
        Dim tipo As Object = array_id(6)
        Dim nombre As Object = array_id(7)
        Dim fecha As Object = array_id(8)
        Dim fecha_d As Object = array_id(9)
        Dim comentario As Object = array_id(10)
        Dim opr As Object = array_id(11)
        Dim receptor As Object = array_id(12)

        Dim hora_d As String = ""
        Dim fecha_dd As String = ""
        ' Both values default to empty text, so a bad date is logged and the event is still stored
        ' with blanks instead of being dropped or retried.
        Try
            fecha_dd = fecha_format(fecha_d)
            ' Only the time part is kept in 24-hour form, for example a value at 2:05:09 PM
            ' becomes 14:05:09.
            hora_d = Format(DateTime.Parse(fecha), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6.0 - hist_dat_id - Convierte fecha y hora - " & fecha_d & " - " & fecha)
        End Try

        Dim adoCon As New ADODB.Connection
        Dim Consulta_tabla As New ADODB.Recordset
        Try
            ' hist_cuenta runs before any history-database work, and an exception from it skips
            ' the insert and goes to the outer handler, which queues a retry.
            hist_cuenta(fecha_dd, hora_d, id, tipo, nombre, num_part, codigo, particion, descrip)
            ' From here on the table name, the cost-centre lookup, the logs and the retry all use
            ' the value returned by val_cuenta_id.
            id = val_cuenta_id(id)
            Dim nombre_dbs As String = "hst_Tellatra"
            ' The schema lookup runs on Module1.base_ver, and an empty result means the database
            ' is created before adoCon is opened on it.
            Consulta_tabla.Open("select schema_name from schemata WHERE schema_name = '" & nombre_dbs & "'", Module1.base_ver)
            If Consulta_tabla.EOF Then
                If Module1.crear_basdat(Module1.base_ver, nombre_dbs) Then
                    If Module1.carga_db(adoCon, nombre_dbs) Then

                    End If
                End If
            Else
                Module1.carga_db(adoCon, nombre_dbs)
            End If
            Consulta_tabla.Close()

            Try
                ' IF NOT EXISTS makes this a no-op for existing accounts; id serial gives each row
                ' a MySQL auto-increment key. A failure here is only logged, and the column and
                ' insert steps still run.
                adoCon.Execute("CREATE TABLE if not exists " & tabla_hist(id) & " " & "(" & _
                                "fecha  VARCHAR(255)  NULL," & _
                               "hora  TIME  NULL," & _
                                "fecha_d  VARCHAR(255)   NULL," & _
                                "fecha_organizacion  VARCHAR(25)  NULL," & _
                                "hora_organizacion  VARCHAR(25)  NULL," & _
                                "fecha_recepcion  VARCHAR(25)  NULL," & _
                                "hora_recepcion  VARCHAR(25)  NULL," & _
                                "fecha_despacho  VARCHAR(25)  NULL," & _
                                "hora_despacho  VARCHAR(25)  NULL," & _
                                "hora_apertura1  VARCHAR(25)  NULL," & _
                                "hora_apertura2  VARCHAR(25)  NULL," & _
                                "hora_cierre1  VARCHAR(25)  NULL," & _
                                "hora_cierre2  VARCHAR(25)  NULL," & _
                                "centro_costos  VARCHAR(25)  NULL," & _
                                "hora_d  TIME   NULL," & _
                                "nombre  VARCHAR(255)  NULL," & _
                                "particion  VARCHAR(255)  NULL," & _
                                "tipo  VARCHAR(255)  NULL," & _
                                "codigo VARCHAR(255)  NULL," & _
                                "descripcion  VARCHAR(1000)  NULL," & _
                                "comentario  text  NULL," & _
                                "num_part  VARCHAR(255)  NULL," & _
                                "cuenta_mst  VARCHAR(255)  NULL," & _
                                "prioridad  VARCHAR(255)  NULL," & _
                                 "receptor  VARCHAR(5)  NULL," & _
                                "linea VARCHAR(5)  NULL," & _
                                  "clacificar  VARCHAR(255)  NULL, " & _
                                "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_id - Crear tabla -  " & id & " - " & tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & descrip)
            End Try

            Try
                ' Each ALTER adds a column that tables created earlier may lack. Each ALTER has
                ' its own Try, so the duplicate-column error on an up-to-date table is discarded
                ' and the remaining columns are still tried; these must follow the CREATE.
                adoCon.Execute("alter table " & tabla_hist(id) & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoCon.Execute("alter table " & tabla_hist(id) & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim coment_opr As String = ""
            ' The same text is written to two columns of the row, in the language chosen by the
            ' module-level idioma setting.
            If idioma = "English" Then
                coment_opr = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                coment_opr = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If

            ' Stays empty when the account has no row in cliente or the lookup fails.
            Dim centro_cost As String = ""
            Try
                Dim rs_centro_cos As New ADODB.Recordset
                Dim cmd_centro As New ADODB.Command
                ' The lookup uses the shared Module1.dbs connection, not adoCon, and binds the
                ' account as a parameter.
                cmd_centro.ActiveConnection = Module1.dbs
                cmd_centro.CommandType = CommandTypeEnum.adCmdText
                cmd_centro.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim cuenta_txt As String = id & ""
                ' The parameter size is the text length but at least 1, so account "1234" gets
                ' size 4 and an empty account gets size 1.
                cmd_centro.Parameters.Append(cmd_centro.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(cuenta_txt.Length, 1), cuenta_txt))
                rs_centro_cos.Open(cmd_centro, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_centro_cos.EOF = False Then
                    ' A null cent_cost converts to empty text through DBNull's ToString.
                    centro_cost = rs_centro_cos.Fields("cent_cost").Value.ToString
                End If
                rs_centro_cos.Close()
                rs_centro_cos = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_id - Centro Costos -  " & id & " - " & tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & descrip)
            End Try

            Try
                Dim cmd_hist As New ADODB.Command
                cmd_hist.ActiveConnection = adoCon
                cmd_hist.CommandType = CommandTypeEnum.adCmdText
                cmd_hist.CommandText = "insert into " & tabla_hist(id) & " " & _
                               "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                               "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" & _
                               "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Values are bound by position only, so this list must stay in the same order and
                ' count as the 24 column names and placeholders above. Several variables fill more
                ' than one column: coment_opr, fecha_dd, hora_d, fecha_mon and hora_mon.
                For Each valor As Object In New Object() {id, fecha_dd, prioridad, If(hora_d = "", CObj(DBNull.Value), hora_d), tipo, nombre, particion, codigo, descrip, num_part, _
                                                          hora_mon, fecha_mon, comentario, coment_opr, opr, receptor, coment_opr, _
                                                          fecha_dd, hora_d, fecha_dd, hora_d, fecha_mon, hora_mon, centro_cost}
                    ' Concatenating with empty text turns Nothing into empty text, so every value
                    ' is sent as a string whatever its source type. DBNull, an empty hora_d, is
                    ' sent as NULL, since the TIME column hora refuses empty text.
                    Dim texto As String = valor & ""
                    cmd_hist.Parameters.Append(cmd_hist.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_hist.Execute(, , CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_id - Graba Registro Hst -  " & id & " - " & tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & descrip)
            End Try
            ' Reached even when the create, cost-centre or insert steps failed, because those
            ' errors were caught and logged above; they never trigger a retry.
            adoCon.Close()
            adoCon = Nothing
        Catch ex As Exception
            Err.Clear()
            If Consulta_tabla.State > 0 Then Consulta_tabla.Close()
            ' adoCon may be Nothing or never opened if the failure came before carga_db. State
            ' above 0 means it is still open, and only then is Close called, since closing a
            ' closed ADO connection raises an error.
            If adoCon IsNot Nothing Then
                If adoCon.State > 0 Then
                    adoCon.Close()
                End If
                adoCon = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - hist_dat_id -  " & id & " - " & tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nombre & " descrip: " & descrip)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)

            ' The event is requeued with the same 13 fields in array order; if the failure came
            ' after val_cuenta_id, id is already the replaced value.
            Try
                re_hist_dat_id(id, num_part, codigo, particion, prioridad, descrip, tipo, nombre, fecha, fecha_d, comentario, opr, receptor)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.6 - hist_dat_id - re_hist_dat_id - " & id & " - " & fecha_d & " - " & fecha)
            End Try

        End Try
    End Sub

End Module
