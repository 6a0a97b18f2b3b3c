' Stores one received event as a row in its account's history table in the hst_Tellatra database.
' The date and time are converted first, then `hist_cuenta` gets the raw values, and
' `val_cuenta_id` replaces the account id that names the table `t_<cuenta_id>historia`. The
' database is created if missing, and the table is created or extended with columns before the
' parameterized insert, which also carries a cost center read from `cliente` through `dbs`. Errors
' in table setup, the cost-center lookup or the insert are logged and the routine moves on. Any
' other failure closes the connection, logs it, writes to the event log and hands the 13 original
' values to `re_hist_dat_id`.
Partial Module Module2

#Region "Rutina que copia evento a la tabla Historia"
    ''' <summary>
    ''' Writes one received event into its account's history table in the hst_Tellatra database. The
    ''' array holds 13 values in fixed index order (0 to 12), and the same order is passed to
    ''' re_hist_dat_id on retry.
    ''' </summary>
    Private Sub hist_dat_id_m0(ByVal array_id_m0 As Object())
        Dim cuenta_id As Object = array_id_m0(0)
        Dim num_part As Object = array_id_m0(1)
        Dim cod As Object = array_id_m0(2)
        Dim tipo_mensaje_evento As Object = array_id_m0(3)
        Dim num_evento As Object = array_id_m0(4)
        Dim desc As Object = array_id_m0(5)
        Dim tipo_mensaje As Object = array_id_m0(6)
        Dim part As Object = array_id_m0(7)
        Dim fecha As Object = array_id_m0(8)
        Dim fecha_ms As Object = array_id_m0(9)
        Dim coment As Object = array_id_m0(10)
        Dim receptor As Object = array_id_m0(11)
        Dim linea As Object = array_id_m0(12)

        Dim hora_conv As String = ""
        Dim fecha_conv As String = ""
        Try
            ' If either conversion throws, the string not yet assigned stays "" and the routine
            ' still continues. For example, `fecha_format` can succeed while `DateTime.Parse`
            ' fails, which leaves `fecha_conv` set and `hora_conv` empty.
            fecha_conv = fecha_format(fecha_ms)
            ' Gives a 24-hour time; a parsed value of 3:05:09 PM becomes "15:05:09".
            hora_conv = Format(DateTime.Parse(fecha), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0.0 - hist_dat_id_m0 - Convierte fecha y hora - " & fecha_ms & " - " & fecha)
        End Try
        ' Created unopened here; `carga_db` receives it before any statement runs on it, and both
        ' exit paths close it.
        Dim conection_th = New ADODB.Connection

        Try

            ' Gets the account id as received, before the next line replaces it.
            hist_cuenta(fecha_conv, hora_conv, cuenta_id, tipo_mensaje, part, num_part, cod, tipo_mensaje_evento, desc)
            ' From here on, the table name, the log text and any retry use the returned value
            ' instead of the received one.
            cuenta_id = val_cuenta_id(cuenta_id)

            Dim db_carga_tr = "hst_Tellatra"
            Dim conection_verbd As New ADODB.Recordset
            Try
                ' The query returns a row only when a schema with that name exists, so EOF means
                ' the database must be created.
                conection_verbd.Open("select schema_name from schemata WHERE schema_name = '" & db_carga_tr & "'", base_ver)
                If conection_verbd.EOF Then
                    ' `carga_db` runs only when creation reports True; when the schema already
                    ' exists it runs unconditionally.
                    If crear_basdat(base_ver, db_carga_tr) = True Then
                        If carga_db(conection_th, db_carga_tr) = True Then

                        End If
                    End If
                Else
                    carga_db(conection_th, db_carga_tr)

                End If
            Finally
                ' Closing a recordset that never opened would throw, so `State` is checked first.
                If conection_verbd.State > 0 Then
                    conection_verbd.Close()
                End If
            End Try
            Try
                ' With cuenta_id 1234 the table is `t_1234historia`. A failure is logged and not
                ' rethrown, so the ALTERs and the insert are still attempted.
                conection_th.Execute("CREATE TABLE if not exists t_" & cuenta_id & "historia " &
                                     "(fecha  VARCHAR(255)  NULL," &
                                     "hora  TIME  NULL," &
                                     "fecha_d  VARCHAR(255)   NULL," &
                                     "fecha_organizacion  VARCHAR(25)  NULL," &
                                     "hora_organizacion  VARCHAR(25)  NULL," &
                                     "fecha_recepcion  VARCHAR(25)  NULL," &
                                     "hora_recepcion  VARCHAR(25)  NULL," &
                                     "fecha_despacho  VARCHAR(25)  NULL," &
                                     "hora_despacho  VARCHAR(25)  NULL," &
                                     "hora_apertura1  VARCHAR(25)  NULL," &
                                     "hora_apertura2  VARCHAR(25)  NULL," &
                                     "hora_cierre1  VARCHAR(25)  NULL," &
                                     "hora_cierre2  VARCHAR(25)  NULL," &
                                     "centro_costos  VARCHAR(25)  NULL," &
                                     "hora_d  TIME   NULL," &
                                     "nombre  VARCHAR(255)  NULL," &
                                     "particion  VARCHAR(255)  NULL," &
                                     "tipo  VARCHAR(255)  NULL," &
                                     "codigo VARCHAR(255)  NULL," &
                                     "descripcion  VARCHAR(1000)  NULL," &
                                     "comentario  text  NULL," &
                                     "num_part  VARCHAR(255)  NULL," &
                                     "cuenta_mst  VARCHAR(255)  NULL," &
                                     "prioridad  VARCHAR(255)  NULL," &
                                     "receptor  VARCHAR(5)  NULL," &
                                     "linea VARCHAR(5)  NULL," &
                                     "clacificar  VARCHAR(255)  NULL, " &
                                     "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - Crear tabla -  " & cuenta_id & " - " & tipo_mensaje &
                           " num_part: " & num_part & " codigo: " & cod &
                           " particion:" & part & " descrip: " & desc)
            End Try
            Try
                ' Each ALTER sits in its own Try because it throws when the column already exists.
                ' Swallowing that error lets a table lacking some of these columns gain them, in
                ' any order, without stopping the insert.
                conection_th.Execute("alter table t_" & cuenta_id & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                conection_th.Execute("alter table t_" & cuenta_id & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim comentario_evento As String = ""
            ' Any value other than exactly "English" gives the Spanish text. `fecha_mon` and
            ' `hora_mon` are module-level values read here, not set.
            If idioma = "English" Then

                comentario_evento = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else

                comentario_evento = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If
            ' Stays "" when the account has no `cliente` row or the lookup fails, and that empty
            ' text is what gets stored.
            Dim cent_cost As String = ""
            Try
                Dim cmd_cost As New ADODB.Command
                cmd_cost.ActiveConnection = dbs
                cmd_cost.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim texto_cuenta As String = cuenta_id & ""
                ' Keeps the declared parameter size at least 1, because an empty account text
                ' would otherwise declare size 0.
                cmd_cost.Parameters.Append(cmd_cost.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_cuenta.Length), texto_cuenta))
                Dim rs_Test3 As New ADODB.Recordset
                rs_Test3.Open(cmd_cost, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_Test3.EOF Then
                    ' A NULL `cent_cost` yields "" because `DBNull.ToString` returns an empty
                    ' string.
                    cent_cost = rs_Test3.Fields("cent_cost").Value.ToString
                End If
                rs_Test3.Close()
                rs_Test3 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - Centro Costos -  " & cuenta_id & " - " & tipo_mensaje &
                           " num_part: " & num_part & " codigo: " & cod &
                           " particion:" & part & " descrip: " & desc)
            End Try
            'Inserta evento en tabla de Historico
            Try
                ' The 24 values map by position to the 24 columns listed in the insert.
                ' `comentario_evento` fills both `opr` and `clacificar`. `fecha_conv`/`hora_conv`
                ' fill `fecha`, the organization columns and the reception columns, while
                ' `fecha_mon`/`hora_mon` fill `fecha_d`/`hora_d` and the dispatch columns. Only
                ' `hora`, a TIME column, receives NULL for an empty time, and the varchar time
                ' copies get "".
                Dim valores_hist As Object() = {cuenta_id, fecha_conv, num_evento, If(hora_conv = "", CObj(DBNull.Value), CObj(hora_conv)), tipo_mensaje, part,
                                                tipo_mensaje_evento, cod, desc, num_part, hora_mon, fecha_mon,
                                                coment, comentario_evento, receptor, linea, comentario_evento,
                                                fecha_conv, hora_conv, fecha_conv, hora_conv, fecha_mon, hora_mon, cent_cost}
                Dim cmd_hist As New ADODB.Command
                cmd_hist.ActiveConnection = conection_th
                ' The `?` placeholders are positional, so adding a column means inserting its
                ' value at the same index in `valores_hist`.
                cmd_hist.CommandText = "insert into t_" & cuenta_id & "historia " &
                                     "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," &
                                     "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES " &
                                     "(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Parameters are appended in array order, which is the only link between values
                ' and columns.
                For Each valor_hist As Object In valores_hist
                    ' Every value is sent as text. Appending "" turns Nothing into an empty
                    ' string, so missing values are stored as empty text, not NULL. DBNull is sent as NULL.
                    Dim texto_hist As String = valor_hist & ""
                    cmd_hist.Parameters.Append(cmd_hist.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_hist.Length), If(TypeOf valor_hist Is DBNull, CObj(DBNull.Value), CObj(texto_hist))))
                Next
                ' A failed insert is logged below and not retried; only the outer Catch triggers
                ' `re_hist_dat_id`.
                cmd_hist.Execute(, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - Graba Registro Hst -  " & cuenta_id & " - " & tipo_mensaje &
                           " num_part: " & num_part & " codigo: " & cod &
                           " particion:" & part & " descrip: " & desc)
            End Try
            ' Also reached after any inner Catch, so the connection is closed whether or not the
            ' row was written.
            conection_th.Close()
            conection_th = Nothing
        Catch ex As Exception
            Err.Clear()
            If Not conection_th Is Nothing Then
                ' Closing only when `State` is above 0 avoids a second error from closing a
                ' connection that is not open.
                If conection_th.State > 0 Then
                    conection_th.Close()
                End If
                conection_th = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 -  " & cuenta_id & " - " & tipo_mensaje &
                           " num_part: " & num_part & " codigo: " & cod &
                           " particion:" & part & " descrip: " & desc)
            ' Only this outer failure path writes to the Windows event log.
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' Same 13-value order as the input array. If the failure came after the account id
                ' was replaced, the retry receives the replaced id rather than the received one.
                re_hist_dat_id(cuenta_id, num_part, cod, tipo_mensaje_evento, num_evento, desc, tipo_mensaje,
                                     part, fecha, fecha_ms, coment, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                ' A retry that throws is only logged, so the event is not written to history.
                errors_log(ex_re.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - re_hist_dat_id - " & cuenta_id & " - " & fecha_ms & " - " & fecha)
            End Try
        End Try

    End Sub
#End Region

End Module
