Imports System.ServiceProcess
Imports ADODB
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports System.Net.Sockets
Partial Module Module2_2
    ''' <summary>
    ''' Writes one received event into its account's history table, first creating the schema or
    ''' table when missing and adding newer columns; the fixed positions 0 to 12 of array_id hold
    ''' the fields, and a shorter array throws before any Try, so the exception reaches the caller.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        Dim id As Object = array_id(0)
        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim num_rec As Object = array_id(4)
        Dim descrip As Object = array_id(5)
        Dim nombre As Object = array_id(6)
        Dim tipo As Object = array_id(7)
        Dim fecha_orig As Object = array_id(8)
        Dim fecha_reg As Object = array_id(9)
        Dim Opr As Object = array_id(10)
        Dim linea As Object = array_id(11)
        Dim comentario As Object = array_id(12)
        ' These stay empty when the conversion below fails, and the event is still saved with
        ' empty date and time text.
        Dim fe_d_mon As String = ""
        Dim ho_d_mon As String = ""
        Try
            fe_d_mon = fecha_format(fecha_reg)
            ' Keeps only the 24-hour time of the original event time, so a parsed time of 2:05:09
            ' PM becomes "14:05:09".
            ho_d_mon = Format(DateTime.Parse(fecha_orig), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2.0 - hist_dat_id - Convierte fecha y hora - " & fecha_reg & " - " & fecha_orig)
        End Try

        ' Created outside the Try so that the outer Catch can still close it.
        Dim dbc_hst As New Connection
        Dim rDb As New Recordset
        Try
            ' Receives the account as it arrived; the next line replaces id with the result of
            ' val_cuenta_id, and that result names the table, is stored and is passed on if the
            ' event is queued again.
            hist_cuenta(fe_d_mon, ho_d_mon, id, nombre, tipo, num_part, codigo, particion, descrip)
            id = val_cuenta_id(id)
            Dim tabla_hst As String = tabla_hist(id)
            Dim db_hst As String = "hst_Tellatra"

            ' Checks for the history schema on base_ver; a missing row means the schema must be
            ' created before dbc_hst is loaded with it.
            rDb.Open("select schema_name from schemata WHERE schema_name = '" & db_hst & "'", base_ver)
            If rDb.EOF Then
                ' The connection is loaded only after crear_basdat reports success; otherwise
                ' dbc_hst stays unopened and the statements below run on it anyway.
                If crear_basdat(base_ver, db_hst) Then
                    If carga_db(dbc_hst, db_hst) Then

                    End If
                End If
            Else
                carga_db(dbc_hst, db_hst)
            End If
            rDb.Close()
            'crea tabla de la cuenta si no existe
            Try


                ' Gives a new account table every current column, so each ALTER below then fails
                ' on it and is ignored.
                dbc_hst.Execute("CREATE TABLE if not exists " & tabla_hst & " " & _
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
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Crear tabla -  " & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & descrip)
            End Try
            ' Each ALTER has its own Try so that a column that already exists fails alone without
            ' stopping the rest; older tables gain any missing column, and the statements run
            ' again for every event.
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbc_hst.Execute("alter table " & tabla_hst & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            ' The same automatic-control text goes into two of the inserted values, built from the
            ' module-level fecha_mon and hora_mon and chosen by idioma.
            Dim clasifica As String = ""
            If idioma = "English" Then
                clasifica = (fecha_mon & " - " & hora_mon & " - Automatic Control System")
            Else
                clasifica = (fecha_mon & " - " & hora_mon & " - Control Automático del Sistema")
            End If

            ' The cost centre stays empty when the client has no row or the lookup fails, and the
            ' insert still runs.
            Dim ccos As String = ""
            Try
                Dim cuenta_txt As String = ""
                If Not (id Is Nothing OrElse TypeOf id Is DBNull) Then
                    cuenta_txt = CStr(id)
                End If
                Dim cmd_ccos As New ADODB.Command
                ' The lookup runs on dbs, not on the history connection.
                cmd_ccos.ActiveConnection = dbs
                cmd_ccos.CommandType = CommandTypeEnum.adCmdText
                cmd_ccos.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                ' Math.Max keeps the declared parameter size at 1 or more, so an empty account
                ' still declares a positive size.
                cmd_ccos.Parameters.Append(cmd_ccos.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(cuenta_txt.Length, 1), cuenta_txt))
                Dim rs_ccos As Recordset = cmd_ccos.Execute()
                If Not rs_ccos.EOF Then
                    ' A null cent_cost gives an empty string through DBNull's ToString.
                    ccos = rs_ccos.Fields("cent_cost").Value.ToString
                End If
                rs_ccos.Close()
                rs_ccos = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Centro Costos -  " & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & descrip)
            End Try
            Try
                Dim cmd_ins As New ADODB.Command
                cmd_ins.ActiveConnection = dbc_hst
                cmd_ins.CommandType = CommandTypeEnum.adCmdText
                ' Only the table name is concatenated; every value is bound through one of the 24
                ' placeholders.
                cmd_ins.CommandText = "insert into " & tabla_hst & " " & _
                                "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                                "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES " & _
                                "(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Values bind by position, so element n fills the nth column in the list above;
                ' adding a column needs a new name, a new ? and a new value, all at the same
                ' position.
                Dim valores() As Object = {id, fe_d_mon, num_rec, If(ho_d_mon = "", CObj(DBNull.Value), ho_d_mon), nombre, tipo, particion, codigo, descrip, num_part, _
                                           hora_mon, fecha_mon, Opr, clasifica, linea, comentario, clasifica, _
                                           fe_d_mon, ho_d_mon, fe_d_mon, ho_d_mon, fecha_mon, hora_mon, ccos}
                ' Every value goes as varchar text, and Nothing is sent as an empty string rather
                ' than SQL NULL. DBNull, an empty ho_d_mon, is sent as NULL, since the TIME column
                ' hora refuses empty text.
                For Each valor As Object In valores
                    Dim texto As String = ""
                    If Not (valor Is Nothing OrElse TypeOf valor Is DBNull) Then
                        texto = CStr(valor)
                    End If
                    ' Size is the text length with a minimum of 1, so "14:05:09" declares 8 and an
                    ' empty value declares 1.
                    cmd_ins.Parameters.Append(cmd_ins.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_ins.Execute()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Graba Registro Hst -  " & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & descrip)
            End Try
            ' This line is reached only when none of the earlier steps threw; the inner Trys below
            ' the schema step catch their own errors, so a failed insert is logged and not
            ' retried.
            dbc_hst.Close()
            dbc_hst = Nothing
        Catch ex As Exception
            ' This Catch handles errors from hist_cuenta, val_cuenta_id, the table name, the
            ' schema check or loading, and the final Close.
            Err.Clear()
            If rDb.State > 0 Then rDb.Close()
            If Not dbc_hst Is Nothing Then
                ' A nonzero State means the connection was opened, so Close is called only on an
                ' opened connection.
                If dbc_hst.State > 0 Then
                    dbc_hst.Close()
                End If
                dbc_hst = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_dat_id -  " & id & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & descrip)
            ' Besides the error log, the message is also written to the Windows event log.
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            ' Queues the event for another attempt with the same fields as separate arguments,
            ' without num_rec's position in the array, but in the array's order.
            Try
                re_hist_dat_id(id, num_part, codigo, particion, num_rec, descrip, nombre, tipo, fecha_orig, fecha_reg, Opr, linea, comentario)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.2 - hist_dat_id - re_hist_dat_id - " & id & " - " & fecha_reg & " - " & fecha_orig)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds the quoted table name for an account: 123 gives `t_123historia`, and Nothing or
    ''' DBNull gives `t_historia`.
    ''' </summary>
    Private Function tabla_hist(ByVal cuenta As Object) As String
        Dim texto As String = ""
        If Not (cuenta Is Nothing OrElse TypeOf cuenta Is DBNull) Then
            texto = CStr(cuenta)
        End If
        ' Doubling any backtick keeps the account text inside the quoted identifier, so a`b
        ' becomes `t_a``bhistoria`.
        Return "`t_" & texto.Replace("`", "``") & "historia`"
    End Function

End Module
