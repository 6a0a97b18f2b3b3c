' Records one event as a row in a per-account history table inside the hst_Tellatra schema.
' hist_dat_id unpacks thirteen positional arguments, normalises the event date and time, and
' passes them to hist_cuenta. It then makes sure the schema and the table t_<account>historia
' exist, and adds any columns an older table lacks. It reads the account's cost centre from
' cliente over dbs and inserts the row through cn with bound parameters. Table, cost-centre and
' insert failures are only logged; a failure anywhere else is logged and the same values are
' handed to re_hist_dat_id.
Imports ADODB

Partial Module Module2_3

    ''' <summary>
    ''' Callers must pass at least thirteen values in this fixed order; the unpacking below sits
    ''' outside any Try, so too few arguments raises an index error straight back to the caller.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        Dim cuenta_mst As Object = array_id(0)
        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim tipo As Object = array_id(4)
        Dim descrip As Object = array_id(5)
        Dim nombre As Object = array_id(6)
        Dim prioridad As Object = array_id(7)
        Dim hora_d As Object = array_id(8)
        Dim fecha_d As Object = array_id(9)
        Dim receptor As Object = array_id(10)
        Dim linea As Object = array_id(11)
        Dim comentario As Object = array_id(12)
        Dim fecha As String = ""
        Dim hora As String = ""
        ' If fecha_format throws, hora is never parsed and both stay empty; if only the time
        ' fails, fecha keeps its value, and processing continues with whatever was converted.
        Try
            fecha = fecha_format(fecha_d)
            ' DateTime.Parse accepts forms such as "7:05:03 PM", which the 24-hour format turns
            ' into "19:05:03".
            hora = Format(DateTime.Parse(hora_d), ("HH:mm:ss"))
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3.0 - hist_dat_id - Convierte fecha y hora - " & fecha_d & " - " & hora_d)
        End Try

        Dim cn As New Connection
        Dim bases_hst_query As New Recordset
        Try
            ' hist_cuenta gets the account exactly as received, before val_cuenta_id below
            ' rewrites it.
            hist_cuenta(fecha, hora, cuenta_mst, nombre, prioridad, num_part, codigo, particion, descrip)

            ' From here on, both the table name and any value passed to re_hist_dat_id use the
            ' value returned here, not the original argument.
            cuenta_mst = val_cuenta_id(cuenta_mst)

            Dim db_hst As String = "hst_Tellatra"
            bases_hst_query.Open("select schema_name from schemata WHERE schema_name = '" & db_hst & "'", base_ver)
            ' No matching row means the schema is not listed yet, so it is created before
            ' connecting.
            If bases_hst_query.EOF Then
                If crear_basdat(base_ver, db_hst) Then
                    If carga_db(cn, db_hst) Then

                    End If
                End If
            Else
                ' The statements below all run on cn, so they depend on carga_db leaving it
                ' connected to hst_Tellatra.
                carga_db(cn, db_hst)
            End If
            bases_hst_query.Close()

            Try
                ' The table name is built by concatenation, e.g. account 1234 gives
                ' t_1234historia; "if not exists" leaves an older table as it was, which is why
                ' the ALTER steps follow.
                cn.Execute("CREATE TABLE if not exists t_" & cuenta_mst & "historia " _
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
                        & "opr  VARCHAR(255)  NULL, " _
                        & "id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_id - Crear tabla -  " & cuenta_mst & " - " & _
                           nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & _
                           descrip)
            End Try
            Try
                ' Each ALTER has its own Try so that an "already exists" error on one column does
                ' not skip the rest; these errors are cleared without logging.
                cn.Execute("alter table t_" & cuenta_mst & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Try
                cn.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
                'en caso que alguna tabla ya fue creada antes, si existe alguna columna que no existe se crea 
            End Try
            Dim comentario2 As String = ""
            ' Any idioma other than exactly "English" gets the Spanish text; the resulting comment
            ' is stored in two columns of the insert.
            If idioma = "English" Then
                comentario2 = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                comentario2 = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If

            Dim cent_cost As String = ""
            Try
                ' The cost centre lives in cliente on the dbs connection, not on cn, so this
                ' lookup works even when the history connection is unusable.
                Dim cmd_cent_cost As New Command
                cmd_cent_cost.let_ActiveConnection(dbs)
                cmd_cent_cost.CommandType = CommandTypeEnum.adCmdText
                cmd_cent_cost.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim cuenta_txt As String = "" & cuenta_mst
                ' The size is kept at least 1 so an empty account still yields a valid
                ' variable-length parameter, e.g. "" gets size 1 and "1234" gets size 4.
                cmd_cent_cost.Parameters.Append(cmd_cent_cost.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, cuenta_txt.Length), cuenta_txt))
                Dim centro_costos As New Recordset
                centro_costos.Open(cmd_cent_cost, Type.Missing, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' With no matching client, cent_cost stays empty and the insert still proceeds.
                If Not centro_costos.EOF Then
                    cent_cost = centro_costos.Fields("cent_cost").Value.ToString
                End If
                centro_costos.Close()
                centro_costos = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_id - Centro Costos -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descrip)
            End Try

            Try
                Dim cmd_insert As New Command
                cmd_insert.ActiveConnection = cn
                cmd_insert.CommandType = CommandTypeEnum.adCmdText
                ' The 24 column names are matched to the 24 question marks by position.
                cmd_insert.CommandText = "insert into t_" & cuenta_mst & "historia " _
                       & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," _
                       & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" _
                       & "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' ADO binds these values to the placeholders in the order they are appended, so
                ' the order of this array alone decides which value lands in which column; only
                ' this slot turns an empty hora into DBNull, while the later hora slots stay text.
                Dim valores As Object() = {cuenta_mst, _
                       fecha, _
                       tipo, _
                       If(hora = "", CObj(DBNull.Value), hora), _
                       nombre, _
                       prioridad, _
                       particion, _
                       codigo, _
                       descrip, _
                       num_part, _
                       hora_mon, _
                       fecha_mon, _
                       receptor, _
                       comentario2, _
                       linea, _
                       comentario, _
                       comentario2, _
                       fecha, _
                       hora, _
                       fecha, _
                       hora, _
                       fecha_mon, _
                       hora_mon, _
                       cent_cost}
                ' Every value is sent as a wide-character string parameter, including the time
                ' values bound for TIME columns.
                For Each valor As Object In valores
                    Dim texto As String = "" & valor
                    ' A DBNull value is passed through unchanged so the column gets SQL NULL;
                    ' anything else is sent as its text, with the size taken from that text and
                    ' kept at least 1.
                    cmd_insert.Parameters.Append(cmd_insert.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_insert.Execute()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Hist_dat_id - Graba Registro Hst -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descrip)
            End Try
            ' The connection is only closed here on the normal path; the outer Catch handles
            ' closing when an earlier step throws.
            cn.Close()
            cn = Nothing
        Catch ex As Exception
            Err.Clear()
            ' A State above zero means the object is not closed, so Close is only called on
            ' something that is open.
            If bases_hst_query.State > 0 Then bases_hst_query.Close()
            If Not cn Is Nothing Then
                If cn.State > 0 Then
                    cn.Close()
                End If
                cn = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - hist_dat_id -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descrip)
            ' The failure is also written to the Windows event log through eventlog_control, in
            ' addition to errors_log.
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' Only failures that escape the inner Try blocks reach this retry: date handling,
                ' hist_cuenta, val_cuenta_id, the schema check, database creation or loading, and
                ' the final Close. A failed retry is logged and not rethrown.
                re_hist_dat_id(cuenta_mst, num_part, codigo, particion, tipo, descrip, nombre, prioridad, hora_d, fecha_d, receptor, linea, comentario)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.3 - hist_dat_id - re_hist_dat_id - " & cuenta_mst & " - " & fecha_d & " - " & hora_d)
            End Try
        End Try
    End Sub
End Module
