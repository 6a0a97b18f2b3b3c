' Writes one event into a per-account history table in the "hst_Tellatra" schema, taking the
' event's fields from a 13-slot object array. The date and time are normalized and the event is
' passed to hist_cuenta. The schema is then checked, and created if needed, through base_ver.
' After carga_db opens the history connection, the account's table is created or widened, the
' client's cost center is read over dbs, and a parameterized insert adds the row. A failure
' outside the inner handlers closes whatever is open, logs it to errors_log and the event log, and
' hands the same fields to re_hist_dat_id.
Imports ADODB
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports Microsoft.Win32

Partial Public Class modulo_eventos


    ''' <summary>
    ''' Expects at least 13 elements, from account at index 0 to line at index 12; a shorter array
    ''' throws IndexOutOfRangeException before any Try, so the caller receives it.
    ''' </summary>
    Private Sub hist_dat_id(ByVal array_id As Object())
        Dim cuenta As Object = array_id(0)
        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim tipo As Object = array_id(4)
        Dim descriopcion As Object = array_id(5)
        Dim nombre As Object = array_id(6)
        Dim comentario As Object = array_id(7)
        Dim hora_str As Object = array_id(8)
        Dim fecha_date As Object = array_id(9)
        Dim priopridad As Object = array_id(10)
        Dim receptor As Object = array_id(11)
        Dim linea As Object = array_id(12)
        Dim fecha As String = ""
        Dim hora As String = ""
        ' If either conversion throws, the value not yet assigned stays "" and processing
        ' continues. If fecha_format succeeds but the time parse fails, fecha is set and hora
        ' stays blank.
        Try
            fecha = fecha_format(fecha_date)
            ' Re-renders the time in 24-hour form, e.g. "14:05" becomes "14:05:00".
            hora = Format(DateTime.Parse(hora_str), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2.0 - hist_dat_id - Convierte fecha y hora - " & fecha_date & " - " & hora_str)
        End Try
        Dim enl_sql As New ADODB.Connection
        Dim ruta As New ADODB.Recordset
        Try
            ' Runs before val_cuenta_id, so hist_cuenta gets the account exactly as received, and
            ' possibly blank fecha/hora.
            hist_cuenta(fecha, hora, cuenta, nombre, comentario, num_part, codigo, particion, descriopcion)
            ' From here on the table name and all logging use the value val_cuenta_id returns; if
            ' it returns 1234, the table is t_1234historia.
            cuenta = val_cuenta_id(cuenta)
            Dim name_schema As String = "hst_Tellatra"
            With ruta
                ' The schema name is a constant, so concatenating it into the query only tests
                ' whether that schema is listed in schemata.
                .Open("select schema_name from schemata WHERE schema_name = '" & name_schema & "'", base_ver)
                If .EOF Then
                    ' carga_db is only attempted when crear_basdat reports success, and its result
                    ' is ignored. If no connection was opened, each statement below fails into its
                    ' own handler.
                    If crear_basdat(base_ver, name_schema) Then
                        If (carga_db(enl_sql, name_schema)) Then

                        End If
                    End If
                Else
                    carga_db(enl_sql, name_schema)
                End If
                .Close()
            End With

            Try
                ' Holds the full current column set, so a new account's table needs none of the
                ' ALTERs below. id serial supplies the row identifier.
                enl_sql.Execute("CREATE TABLE if not exists t_" & cuenta & "historia " _
                & "(fecha  VARCHAR(255)  NULL," _
                & "hora  TIME  NULL," _
                & "fecha_d  VARCHAR(255)   NULL," _
                & "fecha_organizacion  VARCHAR(25)  NULL," _
                & "hora_organizacion  VARCHAR(25)  NULL," _
                & "fecha_recepcion  VARCHAR(25)  NULL," _
                & "hora_recepcion  VARCHAR(25)  NULL," _
                & "fecha_despacho  VARCHAR(25)  NULL," _
                & "hora_despacho  VARCHAR(25)  NULL," _
                & "hora_apertura1  VARCHAR(25)  NULL," _
                & "hora_apertura2  VARCHAR(25)  NULL," _
                & "hora_cierre1  VARCHAR(25)  NULL," _
                & "hora_cierre2  VARCHAR(25)  NULL," _
                & "centro_costos  VARCHAR(25)  NULL," _
                & "hora_d  TIME   NULL," _
                & "nombre  VARCHAR(255)  NULL," _
                & "particion  VARCHAR(255)  NULL," _
                & "tipo  VARCHAR(255)  NULL," _
                & "codigo VARCHAR(255)  NULL," _
                & "descripcion  VARCHAR(1000)  NULL," _
                & "comentario  text  NULL," _
                & "num_part  VARCHAR(255)  NULL," _
                & "cuenta_mst  VARCHAR(255)  NULL," _
                & "prioridad  VARCHAR(255)  NULL," _
                & "receptor  VARCHAR(5)  NULL," _
                & "linea VARCHAR(5)  NULL," _
                & "clacificar  VARCHAR(255)  NULL, " _
                & "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Crear tabla -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & comentario & " descrip: " & descriopcion)
            End Try
            Try
                ' Each ALTER adds a column that older tables may lack. When the column already
                ' exists the statement errors and the empty Catch discards it, so the sequence is
                ' repeatable on every event.
                enl_sql.Execute("alter table t_" & cuenta & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                enl_sql.Execute("alter table t_" & cuenta & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim Info_text As String = ""
            ' fecha_mon and hora_mon come from outside this method. The resulting text is stored
            ' in both opr and clacificar.
            If idioma = "English" Then
                Info_text = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                Info_text = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If
            Dim centro_costos As String = ""
            Try
                Dim rs_fechas As New Recordset
                Dim cmd_cc As New ADODB.Command
                ' The cost center is read through dbs, not the history connection. The account is
                ' bound as a parameter whose size is at least 1, so an empty account still gets a
                ' nonzero size.
                cmd_cc.ActiveConnection = dbs
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim cuenta_txt As String = cuenta & ""
                cmd_cc.Parameters.Append(cmd_cc.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, cuenta_txt.Length), cuenta_txt))
                rs_fechas.Open(cmd_cc, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' No client row leaves centro_costos as ""; a DBNull cent_cost also yields ""
                ' through ToString.
                If Not rs_fechas.EOF Then
                    centro_costos = rs_fechas.Fields("cent_cost").Value.ToString()
                End If
                rs_fechas.Close()
                rs_fechas = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Centro Costos -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & comentario & " descrip: " & descriopcion)
            End Try
            Try
                Dim cmd_hist As New ADODB.Command
                cmd_hist.ActiveConnection = enl_sql
                cmd_hist.CommandText = "insert into t_" & cuenta & "historia " _
                                & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," _
                                & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" _
                                & "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The 24 values bind positionally to the 24 placeholders in array order. fecha and
                ' hora appear three times, and fecha_mon/hora_mon twice. A blank hora is sent as
                ' DBNull so the TIME column gets NULL instead of an empty string.
                For Each valor As Object In New Object() {cuenta, fecha, tipo, If(hora = "", CObj(DBNull.Value), hora), nombre, comentario, particion, codigo, descriopcion, num_part,
                                                          hora_mon, fecha_mon, priopridad, Info_text, receptor, linea, Info_text,
                                                          fecha, hora, fecha, hora, fecha_mon, hora_mon, centro_costos}
                    ' Concatenating with "" turns Nothing or DBNull into "", so texto always has a
                    ' length for the size calculation.
                    Dim texto As String = valor & ""
                    ' Every parameter is declared as adVarChar and gets its text form, except
                    ' DBNull, which is passed through unchanged.
                    cmd_hist.Parameters.Append(cmd_hist.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_hist.Execute(, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Graba Registro Hst -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & comentario & " descrip: " & descriopcion)
            End Try
            ' On the normal path the connection is released here; ruta was already closed after
            ' the schema check.
            enl_sql.Close()
            enl_sql = Nothing
        Catch ex As Exception
            Err.Clear()
            ' A State above zero means the ADO object is still open, so only open objects are
            ' closed.
            If ruta.State > 0 Then ruta.Close()
            If Not enl_sql Is Nothing Then
                If enl_sql.State > 0 Then
                    enl_sql.Close()
                End If
                enl_sql = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_dat_id -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & comentario & " descrip: " & descriopcion)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' Passes the original fecha_date and hora_str, not the converted strings. cuenta
                ' may already hold val_cuenta_id's result if the failure came after that call. A
                ' failure here is only logged, so the event is not retried again.
                re_hist_dat_id(cuenta, num_part, codigo, particion, tipo, descriopcion, nombre, comentario, hora_str, fecha_date, priopridad, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.2 - hist_dat_id - re_hist_dat_id - " & cuenta & " - " & fecha_date & " - " & hora_str)
            End Try
        End Try
    End Sub


End Class
