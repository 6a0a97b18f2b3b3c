' Stores one event row in a per-account history table. hist_dat_id_m8 reads 13 array positions,
' converts the date and time, passes the event to hist_cuenta, makes sure the hst_Tellatra schema
' and the account's table exist, then inserts the row through parameters. tabla_hist_m8 builds the
' quoted table name for every statement, so the create, alter and insert steps all address the
' same table. base_ver is used for the schema check, dbs for the cost center lookup, and adoconn,
' handed to carga_db, for the table statements. When a failure escapes the inner handlers, the
' original fields go to re_hist_dat_id.
Partial Module Module2_8

    ''' <summary>
    ''' The array must hold at least 13 items in the order read below; a shorter one throws before
    ''' any Try, so the exception reaches the caller without being logged here.
    ''' </summary>
    Private Sub hist_dat_id_m8(array_id_m8())
        Dim cuenta = array_id_m8(0)
        Dim num_part = array_id_m8(1)
        Dim codigo = array_id_m8(2)
        Dim Tipo = array_id_m8(3)
        Dim prioridad = array_id_m8(4)
        Dim Descripcion = array_id_m8(5)
        Dim Nombre = array_id_m8(6)
        Dim particion = array_id_m8(7)
        Dim hora = array_id_m8(8)
        Dim fecha = array_id_m8(9)
        Dim opr = array_id_m8(10)
        Dim receptor = array_id_m8(11)
        Dim linea = array_id_m8(12)

        Dim fecha_d As String = ""
        Dim hora_d As String = ""
        ' If fecha_format throws, both values stay empty; if only the time parse fails, fecha_d is
        ' kept and hora_d stays empty. For example, hora "9:05" becomes "09:05:00".
        Try
            fecha_d = fecha_format(fecha)
            hora_d = Format(DateTime.Parse(hora), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8.0 - hist_dat_id_m8 - Convierte fecha y hora - " & fecha & " - " & hora)
        End Try
        Dim adoconn As ADODB.Connection
        adoconn = New ADODB.Connection
        Dim rs As New ADODB.Recordset
        Try
            hist_cuenta(fecha_d, hora_d, cuenta, Nombre, particion, num_part, codigo, Tipo, Descripcion)
            ' From here on cuenta holds the value returned by val_cuenta_id, and the table name,
            ' the cost center lookup and any call to re_hist_dat_id all use that value.
            cuenta = val_cuenta_id(cuenta)

            Dim db_name As String = "hst_Tellatra"
            ' The schemata lookup on base_ver decides the path: with no row, the schema is created
            ' first and carga_db runs only if crear_basdat returns True; with a row, carga_db runs
            ' directly.
            rs.Open("select schema_name from schemata WHERE schema_name = '" & db_name & "'", base_ver)
            If rs.EOF Then
                If crear_basdat(base_ver, db_name) Then
                    If carga_db(adoconn, db_name) Then
                    End If
                End If
            Else
                carga_db(adoconn, db_name)
            End If
            rs.Close()

            Try
                ' The backtick-quoted name from tabla_hist_m8 is used here, and "if not exists"
                ' lets this run on every event without failing once the table exists.
                adoconn.Execute("CREATE TABLE if not exists " & tabla_hist_m8(cuenta) & " " & "(fecha  VARCHAR(255)  NULL," & "hora  TIME  NULL," & "fecha_d  VARCHAR(255)   NULL," & "fecha_organizacion  VARCHAR(25)  NULL," & "hora_organizacion  VARCHAR(25)  NULL," &
                                "fecha_recepcion  VARCHAR(25)  NULL," & "hora_recepcion  VARCHAR(25)  NULL," & "fecha_despacho  VARCHAR(25)  NULL," & "hora_despacho  VARCHAR(25)  NULL," & "hora_apertura1  VARCHAR(25)  NULL," & "hora_apertura2  VARCHAR(25)  NULL," &
                                "hora_cierre1  VARCHAR(25)  NULL," & "hora_cierre2  VARCHAR(25)  NULL," & "centro_costos  VARCHAR(25)  NULL," & "hora_d  TIME   NULL," & "nombre  VARCHAR(255)  NULL," & "particion  VARCHAR(255)  NULL," & "tipo  VARCHAR(255)  NULL," & "codigo VARCHAR(255)  NULL," & "descripcion  VARCHAR(1000)  NULL," & "comentario  text  NULL," &
                                "num_part  VARCHAR(255)  NULL," & "cuenta_mst  VARCHAR(255)  NULL," & "prioridad  VARCHAR(255)  NULL," & "receptor  VARCHAR(5)  NULL," & "linea VARCHAR(5)  NULL," & "clacificar  VARCHAR(255)  NULL, " & "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - Crear tabla -  " & cuenta & " - " & Nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & Descripcion)
            End Try

            ' Each ALTER has its own Try so that one failure, such as a column that already exists
            ' in a table just created with it, does not stop the rest; these errors are cleared
            ' and never logged.
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                adoconn.Execute("alter table " & tabla_hist_m8(cuenta) & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            ' hist_opr stamps the row with the fecha_mon and hora_mon values and a fixed text in
            ' the language set by idioma; it fills both the opr and the clacificar columns.
            Dim hist_opr = ""
            If idioma = "English" Then
                hist_opr = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                hist_opr = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If
            Dim centro_costos = ""
            ' A missing client row or any lookup error leaves centro_costos empty, and the insert
            ' still runs.
            Try
                Dim DataCliente As New ADODB.Recordset
                Dim cmdCliente As New ADODB.Command
                cmdCliente.let_ActiveConnection(dbs)
                cmdCliente.CommandType = ADODB.CommandTypeEnum.adCmdText
                cmdCliente.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim cuenta_txt As String = cuenta & ""
                ' The size is kept at least 1, so an empty account text, length 0, is still
                ' declared as a one-character parameter.
                cmdCliente.Parameters.Append(cmdCliente.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, cuenta_txt.Length), cuenta_txt))
                DataCliente.Open(cmdCliente, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not DataCliente.EOF Then
                    ' A NULL cent_cost is a DBNull value, whose ToString gives empty text.
                    centro_costos = DataCliente.Fields("cent_cost").Value.ToString
                End If
                DataCliente.Close()
                DataCliente = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - Centro Costos -  " & cuenta & " - " & Nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & Descripcion)
            End Try

            ' Insert errors are logged here and do not reach the outer handler, so re_hist_dat_id
            ' is not called for them.
            Try
                Dim cmd As New ADODB.Command
                cmd.ActiveConnection = adoconn
                cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
                cmd.CommandText = "insert into " & tabla_hist_m8(cuenta) & " " & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," &
                                "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos" &
                                ") VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Values bind by position and must follow the column list, 24 of each: the
                ' converted fecha_d goes to fecha, hora_mon and fecha_mon go to hora_d and
                ' fecha_d, and opr goes to comentario.
                For Each valor In New Object() {cuenta, fecha_d, prioridad, If(hora_d = "", CObj(DBNull.Value), hora_d), Nombre,
                                    particion, Tipo, codigo, Descripcion, num_part, hora_mon, fecha_mon, opr, hist_opr, receptor, linea,
                                    hist_opr, fecha_d, hora_d, fecha_d, hora_d, fecha_mon, hora_mon, centro_costos}
                    ' Nothing becomes "" here, so missing values are stored as empty text rather
                    ' than NULL. DBNull, an empty hora_d, is sent as NULL, since the TIME column
                    ' hora refuses empty text.
                    Dim texto As String = valor & ""
                    ' A DBNull value is passed as is, so the parameter carries NULL; every other
                    ' value is sent as its text.
                    cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd.Execute()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - Graba Registro Hst -  " & cuenta & " - " & Nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & Descripcion)
            End Try
            ' adoconn is closed here only on the success path; the outer handler closes it when an
            ' exception skips this line.
            adoconn.Close()
            adoconn = Nothing
        Catch ex As Exception
            ' Only failures outside the inner Try blocks land here, for example in hist_cuenta,
            ' val_cuenta_id or the schemata check, so the cleanup must handle rs still being open.
            Err.Clear()
            If rs.State > 0 Then rs.Close()
            If Not adoconn Is Nothing Then
                If adoconn.State > ADODB.ObjectStateEnum.adStateClosed Then adoconn.Close()
                adoconn = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 -  " & cuenta & " - " & Nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & Descripcion)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            'Reponemos el evento
            Try
                ' The original hora and fecha strings are passed on, not the converted ones, so
                ' the next attempt converts them again.
                re_hist_dat_id(cuenta, num_part, codigo, Tipo, prioridad, Descripcion, Nombre, particion, hora, fecha, opr, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.8 - hist_dat_id_m8 - re_hist_dat_id - " & cuenta & " - " & fecha & " - " & hora)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Quotes the account text as a MySQL-style identifier and doubles any backtick so it cannot
    ''' close the quote. For example, 12`3 gives `t_12``3historia`, and Nothing gives `t_historia`.
    ''' </summary>
    Private Function tabla_hist_m8(cuenta As Object) As String
        Dim nombre_cuenta As String = cuenta & ""
        Return "`t_" & nombre_cuenta.Replace("`", "``") & "historia`"
    End Function

End Module
