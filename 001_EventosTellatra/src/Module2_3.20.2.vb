' Writes one event into a per-account history table in the hst_Tellatra schema. It unpacks the 13
' event values, formats the date and time, and passes the raw id to hist_cuenta before
' val_cuenta_id replaces it. It then makes sure the schema, the table and every column exist,
' reads the cost center from cliente over dbs, and inserts one 24-column row over its own
' connection dbs_t. A failure in one step is logged and the method carries on, but an error that
' reaches the outer handler closes whatever is open, logs it, and passes the original values to
' re_hist_dat_id.
Partial Module Module2_3
    ''' <summary>
    ''' array_id must hold at least 13 items in this fixed order; a shorter array throws here,
    ''' outside any Try, so the error goes to the caller.
    ''' </summary>
    Private Sub hist_dat_id(array_id As Object())
        Dim id As Object = array_id(0)
        Dim num_par As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim cod_evt As Object = array_id(4)
        Dim descripcion As Object = array_id(5)
        Dim nombre As Object = array_id(6)
        Dim usuario As Object = array_id(7)
        Dim tiempo As Object = array_id(8)
        Dim tiempo3 As Object = array_id(9)
        Dim comentario As Object = array_id(10)
        Dim tiempo_h As Object = array_id(11)
        Dim tiempo_f As Object = array_id(12)
        ' Both strings stay empty when the parsing below fails, and an empty fecha_f later becomes
        ' NULL in the TIME column hora.
        Dim fecha_h As String = ""
        Dim fecha_f As String = ""
        Try
            fecha_h = fecha_format(tiempo3)
            ' Gives only the 24-hour time of tiempo, so "2:05:09 PM" becomes "14:05:09". If
            ' fecha_format throws first, this line never runs and fecha_f stays empty.
            fecha_f = Format(DateTime.Parse(tiempo), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3.0 - hist_dat_id - Convierte fecha y hora - " & tiempo3 & " - " & tiempo)
        End Try
        Dim dbs_t As ADODB.Connection = New ADODB.Connection
        Dim db_names As New ADODB.Recordset
        Try
            ' hist_cuenta still sees the id as received, because id is replaced on the next line,
            ' and every table name and value after that uses the replaced id.
            hist_cuenta(fecha_h, fecha_f, id, nombre, usuario, num_par, codigo, particion, descripcion)
            id = val_cuenta_id(id)
            Dim db_name As String = "hst_Tellatra"
            ' Checks through base_ver whether the schema exists; the name is fixed, so the
            ' concatenation always produces the same query.
            db_names.Open("select schema_name from schemata WHERE schema_name = '" & db_name & "'", base_ver)
            Dim enc As Boolean
            ' With no schema, dbs_t is opened only when crear_basdat reports True; otherwise dbs_t
            ' stays closed and each statement on it below fails into its own handler.
            If db_names.EOF Then
                enc = crear_basdat(base_ver, db_name)
                If enc = True Then
                    carga_db(dbs_t, db_name)
                End If
            Else
                carga_db(dbs_t, db_name)
            End If
            db_names.Close()
            Try
                ' Builds the table name by concatenation, so id 1234 gives t_1234historia. Because
                ' of "if not exists" this does nothing for an existing table, so columns missing
                ' from older tables come from the ALTER statements that follow.
                dbs_t.Execute("CREATE TABLE if not exists t_" & id & "historia " & "(fecha  VARCHAR(255)  NULL," & "hora  TIME  NULL," & "fecha_d  VARCHAR(255)   NULL," & "fecha_organizacion  VARCHAR(25)  NULL," & "hora_organizacion  VARCHAR(25)  NULL," & "fecha_recepcion  VARCHAR(25)  NULL," & "hora_recepcion  VARCHAR(25)  NULL," & "fecha_despacho  VARCHAR(25)  NULL," & "hora_despacho  VARCHAR(25)  NULL," & "hora_apertura1  VARCHAR(25)  NULL," & "hora_apertura2  VARCHAR(25)  NULL," & "hora_cierre1  VARCHAR(25)  NULL," & "hora_cierre2  VARCHAR(25)  NULL," & "centro_costos  VARCHAR(25)  NULL," & "hora_d  TIME   NULL," & "nombre  VARCHAR(255)  NULL," & "particion  VARCHAR(255)  NULL," & "tipo  VARCHAR(255)  NULL," & "codigo VARCHAR(255)  NULL," & "descripcion  VARCHAR(1000)  NULL," & "comentario  text  NULL," & "num_part  VARCHAR(255)  NULL," & "cuenta_mst  VARCHAR(255)  NULL," & "prioridad  VARCHAR(255)  NULL," & "receptor  VARCHAR(5)  NULL," & "linea VARCHAR(5)  NULL," & "clacificar  VARCHAR(255)  NULL, " & "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_id - Crear tabla - " & " " & id & " - " & nombre & " num_part: " & num_par & " codigo: " & codigo & " particion:" & usuario & " descrip: " & descripcion)
            End Try
            ' Each ALTER adds one column that an older table may lack. On a table that already has
            ' the column it throws, and the error is cleared without logging. Each one needs its
            ' own Try so that one failure does not skip the rest; their order does not matter.
            Try
                dbs_t.Execute("alter table t_" & id & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_t.Execute("alter table t_" & id & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim mens_v As String = ""
            ' Any idioma other than "English" gets the Spanish text. The same mens_v fills both
            ' opr and clacificar.
            If idioma = "English" Then
                mens_v = fecha_mon & " - " & hora_mon & " - " & "Automatic Control System"
            Else
                mens_v = fecha_mon & " - " & hora_mon & " - " & "Control Automático del Sistema"
            End If
            Dim cent_costos As String = ""
            Try
                Dim reg_cent_costos As ADODB.Recordset = New ADODB.Recordset
                ' Concatenating with "" turns id into text even when it is Nothing, which then
                ' gives an empty account.
                Dim cuenta_txt As String = "" & id
                Dim cmd_cc As New ADODB.Command
                ' This lookup uses the main connection dbs, not dbs_t. When no client matches, or
                ' the lookup fails, cent_costos stays "" and the insert still runs.
                cmd_cc.ActiveConnection = dbs
                cmd_cc.CommandType = ADODB.CommandTypeEnum.adCmdText
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                ' The declared size is at least 1, so an empty account still gets a
                ' variable-length parameter with a nonzero size.
                cmd_cc.Parameters.Append(cmd_cc.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(cuenta_txt.Length, 1), cuenta_txt))
                reg_cent_costos.Open(cmd_cc, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If reg_cent_costos.EOF = False Then
                    cent_costos = (reg_cent_costos.Fields.Item("cent_cost").Value).ToString
                End If
                reg_cent_costos.Close()
                reg_cent_costos = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_id - Centro Costos - " & " " & id & " - " & nombre & " num_part: " & num_par & " codigo: " & codigo & " particion:" & usuario & " descrip: " & descripcion)
            End Try
            Try
                ' Values are positional and must match the column list in the insert. They map in
                ' order: id→cuenta_mst, fecha_h→fecha, cod_evt→prioridad, fecha_f→hora,
                ' usuario→particion, particion→tipo, hora_mon→hora_d, tiempo_h→receptor,
                ' tiempo_f→linea. fecha_h and fecha_f fill the organizacion and recepcion pairs,
                ' and fecha_mon and hora_mon fill despacho. Adding a column means changing both
                ' lists and the 24 placeholders together.
                Dim valores As Object() = {id, fecha_h, cod_evt, If(fecha_f = "", CObj(DBNull.Value), fecha_f), nombre, usuario, particion, codigo, descripcion, num_par, hora_mon, fecha_mon, comentario, mens_v, tiempo_h, tiempo_f, mens_v, fecha_h, fecha_f, fecha_h, fecha_f, fecha_mon, hora_mon, cent_costos}
                Dim cmd_ins As New ADODB.Command
                cmd_ins.ActiveConnection = dbs_t
                cmd_ins.CommandType = ADODB.CommandTypeEnum.adCmdText
                ' Only the table name is concatenated; every value goes through a ? placeholder.
                cmd_ins.CommandText = "insert into t_" & id & "historia " & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each valor As Object In valores
                    ' Every value is sent as text, including the TIME columns hora and hora_d, but
                    ' DBNull, an empty fecha_f, is sent as NULL, since hora refuses empty text.
                    Dim texto As String = "" & valor
                    ' Each parameter's size comes from its own text, at least 1, so long
                    ' descriptions are not cut off at the parameter.
                    cmd_ins.Parameters.Append(cmd_ins.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_ins.Execute(, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_id - Graba Registro Hst - " & " " & id & " - " & nombre & " num_part: " & num_par & " codigo: " & codigo & " particion:" & usuario & " descrip: " & descripcion)
            End Try
            ' dbs_t is closed here only when no step escaped to the outer handler; that handler
            ' closes it on the other path.
            dbs_t.Close()
            dbs_t = Nothing
        Catch ex As Exception
            Err.Clear()
            ' A State above 0 means the object is still open, so only open objects are closed and
            ' closing cannot raise a second error.
            If db_names.State > 0 Then db_names.Close()
            If dbs_t IsNot Nothing Then
                If dbs_t.State > 0 Then dbs_t.Close()
                dbs_t = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - hist_dat_id - " & " " & id & " - " & nombre & " num_part: " & num_par & " codigo: " & codigo & " particion:" & usuario & " descrip: " & descripcion)
            ' The failure is written both to the log through errors_log and to the Windows event
            ' log.
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' The raw values are passed on with typed conversions. If, for example, tiempo is
                ' not a date or cod_evt is not an integer, CDate or CInt throws, and that is
                ' logged with tiempo3 and tiempo instead of being retried.
                re_hist_dat_id(CStr(id), CStr(num_par), CStr(codigo), CStr(particion), CInt(cod_evt), CStr(descripcion), CStr(nombre), CStr(usuario), CDate(tiempo), CDate(tiempo3), CStr(comentario), CStr(tiempo_h), CStr(tiempo_f))
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.3 - hist_dat_id - re_hist_dat_id - " & " " & id & " - " & tiempo3 & " - " & tiempo)
            End Try
        End Try
    End Sub
End Module
