' Writes one alarm event into a per-account history table in the hst_Tellatra schema, creating the
' schema, table and any missing columns first. The caller hands hist_dat_id an array of event
' fields. It parses the date and time, looks up the account's cost centre, and inserts one row
' whose SQL is built by string concatenation. Free-text values pass through hist_sql_txt and table
' names through hist_tabla. Inner failures are only logged; a failure outside those inner blocks
' closes the open ADO objects and hands the event to re_hist_dat_id.
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports Microsoft.Win32

Partial Module Module2_6
#Region "anexos"
    ''' <summary>
    ''' Turns any value into text ("" &amp; Nothing gives "") and escapes it for a single-quoted
    ''' MySQL literal by doubling backslashes and quotes, so O'Brien\x becomes O''Brien\\x. The
    ''' backslashes must be replaced first, or the added quotes would not be affected but a later
    ''' pass could double them again.
    ''' </summary>
    Private Function hist_sql_txt(ByVal valor As Object) As String
        Dim texto As String = "" & valor
        Return texto.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds the quoted name of an account's history table by wrapping the text in backticks and
    ''' doubling any backtick inside it, so account 12`3 becomes `t_12``3historia`. Every statement
    ''' on the table goes through here, so they all hit the same table.
    ''' </summary>
    Private Function hist_tabla(ByVal cuenta As Object) As String
        Dim texto As String = "" & cuenta
        Return "`t_" & texto.Replace("`", "``") & "historia`"
    End Function

    ''' <summary>
    ''' Callers must fill array_id by position with at least 13 items: account, part number, code,
    ''' partition, type, description, name, client code, event time, event date, second date,
    ''' comment and priority. Any reordering in the caller misplaces fields silently. The method
    ''' returns nothing and reports failures only through errors_log, the event log and the retry.
    ''' </summary>
    Private Sub hist_dat_id(ByVal array_id As Object())
        Dim cuenta_mst = array_id(0)
        Dim num_part = array_id(1)
        Dim codigo = array_id(2)
        Dim particion = array_id(3)
        Dim tipo = array_id(4)
        Dim descripcion = array_id(5)
        Dim nombre = array_id(6)
        Dim cod_cliente = array_id(7)
        Dim cod_evento = array_id(8)
        Dim fecha_hora = array_id(9)
        Dim fecha_hora_d = array_id(10)
        Dim comentario = array_id(11)
        Dim prioridad = array_id(12)
        Dim fecha = ""
        Dim hora = ""

        Try
            ' The date comes from fecha_hora but the clock time is parsed out of cod_evento, and
            ' it is rewritten as HH:mm:ss to fit the TIME column.
            fecha = fecha_format(fecha_hora)
            hora = Format(DateTime.Parse(cod_evento), "HH:mm:ss")
        Catch ex As Exception
            ' On a parse failure, fecha and hora keep whatever was set before the error, possibly
            ' "", and the row is still written. An empty hora becomes NULL in the insert.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6.0 - hist_dat_id - Convierte fecha y hora - " & fecha_hora & " - " & cod_evento)
        End Try

        Dim base_h As New ADODB.Connection
        Dim rs As New ADODB.Recordset
        Try
            ' hist_cuenta receives the account exactly as it arrived, before val_cuenta_id
            ' replaces it.
            hist_cuenta(fecha, hora, cuenta_mst, nombre, cod_cliente, num_part, codigo, particion, descripcion)

            ' From here on, the table name, the cost-centre lookup, the inserted row and any retry
            ' all use the value val_cuenta_id returns.
            cuenta_mst = val_cuenta_id(cuenta_mst)

            Dim historia = "hst_Tellatra"
            ' Checks through base_ver whether the history schema exists. The name is a fixed
            ' literal, so it needs no escaping.
            rs.Open("select schema_name from schemata WHERE schema_name = '" & historia & "'", base_ver)
            If rs.EOF Then
                ' A missing schema is created through base_ver before base_h is opened on it. If
                ' the creation fails, base_h stays unopened and the statements below fail inside
                ' their own handlers.
                If crear_basdat(base_ver, historia) Then
                    If carga_db(base_h, (historia)) Then
                    End If
                End If
            Else
                carga_db(base_h, (historia))
            End If
            rs.Close()


            '------------------------------------------------------------------------------------------
            'tabla eventos historia
            Try
                ' Creates the account's table on its first event, with every current column. id
                ' serial gives each row an auto-increment key.
                base_h.Execute("CREATE TABLE if not exists " & hist_tabla(cuenta_mst) & " " & _
                                "(fecha  VARCHAR(255)  NULL," & _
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
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_id - Crear tabla -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & cod_cliente & " descrip: " & descripcion)
            End Try

            ' These ALTERs bring tables created before these columns existed up to the current
            ' layout. On a table that already has the column, MySQL rejects the ALTER with an
            ' error, which is cleared without logging. That lets them run on every event, at the
            ' cost of one failed statement each time.
            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                base_h.Execute("alter table " & hist_tabla(cuenta_mst) & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            '-------------------------------------------------------------------------------------------------------------
            'insertar en la tabla historia
            Dim comen As String = ""
            ' comen is the operator note, in the configured language, stamped with fecha_mon and
            ' hora_mon. The insert stores it in both opr and clacificar.
            If idioma = "English" Then
                comen = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                comen = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If

            '-------------------------------
            Dim cent_cos As String = ""
            ' The cost centre is optional: an unknown account or a failed lookup leaves it "", and
            ' the row is written anyway.
            Try
                Dim rs1 As New ADODB.Recordset
                ' The lookup reads the cliente table on dbs, not on base_h.
                rs1.Open("select cuenta,cent_cost from cliente where cuenta = '" & hist_sql_txt(cuenta_mst) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs1.EOF = False Then
                    cent_cos = rs1.Fields("cent_cost").Value.ToString()
                End If
                rs1.Close()
                rs1 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_id - Centro Costos -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & cod_cliente & " descrip: " & descripcion)
            End Try
            '-------------------------------

            Try
                ' Columns and values pair up by position, so both lists must change together.
                ' prioridad gets tipo, particion gets cod_cliente, tipo gets particion, comentario
                ' gets fecha_hora_d, receptor gets comentario and linea gets prioridad. Both the
                ' organisation and reception fields get the event date and time, while dispatch
                ' gets fecha_mon and hora_mon. An empty hora goes to the TIME column hora as NULL,
                ' since that column refuses ''.
                base_h.Execute("insert into " & hist_tabla(cuenta_mst) & " " & _
                            "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                            "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES ('" & _
                            hist_sql_txt(cuenta_mst) & "','" & fecha & "','" & hist_sql_txt(tipo) & "'," & If(hora = "", "NULL", "'" & hora & "'") & ",'" & hist_sql_txt(nombre) & "','" & hist_sql_txt(cod_cliente) & "','" & hist_sql_txt(particion) & "','" & hist_sql_txt(codigo) & "','" & hist_sql_txt(descripcion) & "','" & hist_sql_txt(num_part) & "','" & _
                            hora_mon & "','" & fecha_mon & "','" & hist_sql_txt(fecha_hora_d) & "','" & comen & "','" & hist_sql_txt(comentario) & "','" & hist_sql_txt(prioridad) & "','" & comen & "','" & _
                            fecha & "','" & hora & "','" & fecha & "','" & hora & "','" & fecha_mon & "','" & hora_mon & "','" & hist_sql_txt(cent_cos) & "')", , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - Hist_dat_id - Graba Registro Hst -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & cod_cliente & " descrip: " & descripcion)
            End Try

            ' Only reached when no exception escaped the inner handlers; each connection is opened
            ' per event and closed here.
            base_h.Close()
            base_h = Nothing
        Catch ex As Exception
            ' Inner Try blocks absorb table, cost-centre and insert errors, so this handler mostly
            ' catches failures in hist_cuenta, val_cuenta_id, the schema check or opening and
            ' closing base_h.
            Err.Clear()
            ' rs is still open only if the failure came between its Open and Close, so State is
            ' tested before closing.
            If rs.State > 0 Then rs.Close()
            If base_h IsNot Nothing Then
                If base_h.State > 0 Then
                    base_h.Close()
                End If
                base_h = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.6 - hist_dat_id -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & cod_cliente & " descrip: " & descripcion)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' Retries the whole write through re_hist_dat_id with the loose fields. If
                ' val_cuenta_id has already run, the account passed on is its result, not the
                ' original. A failure of the retry is only logged, so the event is not retried
                ' again.
                re_hist_dat_id(cuenta_mst, num_part, codigo, particion, tipo, descripcion, nombre, cod_cliente, cod_evento, fecha_hora, fecha_hora_d, comentario, prioridad)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.6 - hist_dat_id - re_hist_dat_id - " & cuenta_mst & " - " & fecha_hora & " - " & cod_evento)
            End Try
        End Try
    End Sub
#End Region
End Module
