Imports ADODB


Partial Module Module2_8

    ''' <summary>
    ''' Stores one event row in the account's history table. array_id_m8 must hold at least 13
    ''' elements in the order read below; a shorter array throws before any Try, so the exception
    ''' goes to the caller. Errors from each stage are logged and the method moves on, except where
    ''' a step fails outside its own Try, which sends the event to re_hist_dat_id.
    ''' </summary>
    Private Sub hist_dat_id_m8(ByVal ParamArray array_id_m8() As Object)
        Dim cuenta, num_part, codigo, tipo, prioridad, descripcion, nombre, particion, hora, fecha, comentario, receptor, linea As Object
        cuenta = array_id_m8(0)
        num_part = array_id_m8(1)
        codigo = array_id_m8(2)
        tipo = array_id_m8(3)
        prioridad = array_id_m8(4)
        descripcion = array_id_m8(5)
        nombre = array_id_m8(6)
        particion = array_id_m8(7)
        hora = array_id_m8(8)
        fecha = array_id_m8(9)
        comentario = array_id_m8(10)
        receptor = array_id_m8(11)
        linea = array_id_m8(12)
        Dim fecha_r, hora_r As String
        fecha_r = ""
        hora_r = ""
        Dim cnn As ADODB.Connection
        Try
            ' If either conversion throws, the failure is logged and fecha_r or hora_r stays
            ' empty, and processing still goes on with that empty text. For example, a hora of
            ' "7:05:03 PM" becomes "19:05:03".
            fecha_r = fecha_format(fecha)
            hora_r = Format(DateTime.Parse(hora), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8.0 - hist_dat_id_m8 - Convierte fecha y hora - " & fecha & " - " & hora)
        End Try
        ' The connection is created before the outer Try so the outer Catch can close it if it is
        ' still open.
        cnn = New ADODB.Connection
        Dim query As New ADODB.Recordset
        Try
            ' hist_cuenta is called with the raw cuenta, before val_cuenta_id replaces it.
            hist_cuenta(fecha_r, hora_r, cuenta, nombre, particion, num_part, codigo, tipo, descripcion)
            ' From here on cuenta holds the value returned by val_cuenta_id, so the table name,
            ' the insert and any retry all use that value.
            cuenta = val_cuenta_id(cuenta)
            Dim tabla As String = tabla_hist_m8(cuenta)
            Dim base As String = "hst_Tellatra"
            ' Looks up the schema through base_ver. When no row comes back, the schema is created
            ' first; when crear_basdat returns False, carga_db is never called for cnn.
            query.Open("select schema_name from schemata WHERE schema_name = '" & base & "'", base_ver)
            If query.EOF Then
                If crear_basdat(base_ver, base) Then

                    If carga_db(cnn, base) Then

                    End If
                End If
            Else
                carga_db(cnn, base)
            End If
            query.Close()

            Try
                ' Uses MySQL syntax: IF NOT EXISTS, backtick-quoted names and an id serial column.
                ' A failure here is logged, but the column updates and the insert are still
                ' attempted.
                cnn.Execute("CREATE TABLE if not exists " & tabla & " " & _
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
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - Crear tabla -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try
            Try
                ' Each ALTER adds a column that older tables may lack. Adding a column that
                ' already exists raises an error, so each ALTER has its own Try and the error is
                ' silently cleared. The ALTERs can run in any order. A new column has to be added
                ' both here and in the CREATE TABLE above.
                cnn.Execute("alter table " & tabla & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cnn.Execute("alter table " & tabla & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim fecha_org As String = ""
            ' The same text is stored twice, in opr and in clacificar. Its date and time come from
            ' fecha_mon and hora_mon, not from the event.
            If idioma = "English" Then
                fecha_org = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                fecha_org = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If
            Dim centro_costos As String = ""
            Try
                Dim recordset As New ADODB.Recordset
                Dim consulta As New ADODB.Command
                ' Appending "" turns a Nothing account into an empty string, so the parameter
                ' always gets a String.
                Dim cuenta_txt As String = cuenta & ""
                ' This query runs on dbs, not on cnn, so it does not depend on the history schema
                ' having loaded.
                consulta.ActiveConnection = dbs
                consulta.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                ' Math.Max keeps the declared parameter size at least 1, so an empty account still
                ' gets a usable size.
                consulta.Parameters.Append(consulta.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(cuenta_txt), 1), cuenta_txt))
                recordset.Open(consulta, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not recordset.EOF Then
                    ' When no cliente row matches, centro_costos stays empty. A DBNull value also
                    ' gives an empty string through ToString.
                    centro_costos = recordset.Fields("cent_cost").Value.ToString
                End If
                recordset.Close()
                recordset = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - Centro Costos -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try
            Try
                ' The order must match the column list one for one: 24 values, 24 columns and 24
                ' placeholders. For example, fecha_org fills opr and clacificar, fecha_r and
                ' hora_r fill the organizacion and recepcion columns, and fecha_mon and hora_mon
                ' fill hora_d, fecha_d and the despacho columns.
                Dim valores() As Object = {cuenta, fecha_r, prioridad, If(hora_r = "", CObj(DBNull.Value), hora_r), nombre, particion, tipo, codigo, descripcion, num_part, hora_mon, fecha_mon, comentario, fecha_org, receptor, linea, fecha_org, fecha_r, hora_r, fecha_r, hora_r, fecha_mon, hora_mon, centro_costos}
                Dim comando As New ADODB.Command
                comando.ActiveConnection = cnn
                comando.CommandText = "insert into " & tabla & " " & _
                            "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                            "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) " & _
                            "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each valor As Object In valores
                    ' Every value, including those for the TIME columns hora and hora_d, is sent
                    ' as adVarChar text. Nothing becomes "". DBNull, an empty hora_r, is sent as
                    ' NULL, since hora refuses empty text.
                    Dim texto As String = valor & ""
                    comando.Parameters.Append(comando.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                ' A failed insert is logged inside its own Catch and does not reach the retry path.
                comando.Execute(, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - Graba Registro Hst -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try
            ' Reached after every inner stage has run, whether or not those stages succeeded.
            cnn.Close()
            cnn = Nothing

        Catch ex As Exception
            ' Only failures outside the inner Try blocks land here, such as those from
            ' hist_cuenta, val_cuenta_id, the schema lookup, carga_db or the final Close.
            Err.Clear()
            If query.State > 0 Then query.Close()

            If Not cnn Is Nothing Then
                ' A State of 0 is adStateClosed, so Close is called only on a connection that is
                ' open.
                If cnn.State > 0 Then
                    cnn.Close()
                End If
                cnn = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 -  " & cuenta & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            ' Gets the raw fecha and hora, not the formatted copies. cuenta is the value from
            ' val_cuenta_id if the failure came after it was replaced.
            Try
                re_hist_dat_id(cuenta, num_part, codigo, tipo, prioridad, descripcion, nombre, particion, hora, fecha, comentario, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - re_hist_dat_id - " & cuenta & " - " & fecha & " - " & hora)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds a backtick-quoted table name, doubling any backtick inside the account so it cannot
    ''' end the name early. For example, 1234 gives `t_1234historia`, and Nothing gives
    ''' `t_historia`.
    ''' </summary>
    Private Function tabla_hist_m8(ByVal cuenta As Object) As String
        Return "`t_" & CStr(cuenta & "").Replace("`", "``") & "historia`"
    End Function

End Module
