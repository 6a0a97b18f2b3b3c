Partial Module Module2_5

    ''' <summary>
    ''' Takes one event as a 13-element array whose positions are fixed (0 account, 1 num_part … 12
    ''' tipo) and writes it to that account's history table in the hst_Tellatra database. The steps
    ''' are: format the date and time, call hist_cuenta, make sure the database, table and columns
    ''' exist, look up the cost centre, then insert. Only an error that escapes the inner handlers
    ''' reaches the outer catch, which closes the connection, logs the error and passes the fields
    ''' to re_hist_dat_id.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        Dim cuenta_mst As Object = array_id(0)
        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim linea As Object = array_id(4)
        Dim descripcion As Object = array_id(5)
        Dim nombre As Object = array_id(6)
        Dim prioridad As Object = array_id(7)
        Dim hora_d As Object = array_id(8)
        Dim fecha_d As Object = array_id(9)
        Dim opr As Object = array_id(10)
        Dim receptor As Object = array_id(11)
        Dim tipo As Object = array_id(12)

        Dim fecha As String = ""
        Dim hora As String = ""

        ' A bad date or time is only logged. Processing goes on with fecha and hora left as empty
        ' strings, and those empty strings reach hist_cuenta and the insert.
        Try
            fecha = fecha_format(fecha_d)
            ' Any time string that DateTime.Parse accepts is rewritten in 24-hour form, so
            ' "3:05:09 PM" becomes "15:05:09".
            hora = Format(DateTime.Parse(hora_d), "HH:mm:ss")
        Catch caz_fh_format As Exception
            Err.Clear()
            errors_log(caz_fh_format.Message, "Servicio Eventos - Module2.5.0 - hist_dat_id - Convierte fecha y hora - " & fecha_d & " - " & hora_d)
        End Try

        ' The connection is declared outside the Try so that the outer catch can close it.
        Dim cnhst As New ADODB.Connection
        Dim hbdd2 As New ADODB.Recordset

        Try
            ' hist_cuenta receives the account value before val_cuenta_id has run on it.
            Call hist_cuenta(fecha, hora, cuenta_mst, nombre, prioridad, num_part, codigo, particion, descripcion)

            ' From here on the account is the value returned by val_cuenta_id, and it forms every
            ' table name. A value of 1234 gives t_1234historia.
            cuenta_mst = val_cuenta_id(cuenta_mst)
            'Crear base de datos
            Dim cho2 As String = "hst_Tellatra"
            ' No row from schemata on base_ver means the schema does not exist yet.
            hbdd2.Open("select schema_name from schemata WHERE schema_name = '" & cho2 & "'", base_ver)

            If hbdd2.EOF Then
                ' cnhst is opened only when crear_basdat reports success. Otherwise it stays
                ' unopened, and every later Execute on it fails.
                If crear_basdat(base_ver, cho2) Then
                    If carga_db(cnhst, cho2) Then
                    End If
                End If
            Else
                Call carga_db(cnhst, cho2)
            End If
            hbdd2.Close()


            Try
                ' "if not exists" makes this a no-op for accounts that already have a table. The
                ' id serial column numbers the rows. A failure here is logged, and the method
                ' carries on.
                cnhst.Execute("CREATE TABLE if not exists t_" & cuenta_mst & "historia " & "(fecha  VARCHAR(255)  NULL," & "hora  TIME  NULL," & "fecha_d  VARCHAR(255)   NULL," & "fecha_organizacion  VARCHAR(25)  NULL," & "hora_organizacion  VARCHAR(25)  NULL," _
                           & "fecha_recepcion  VARCHAR(25)  NULL," & "hora_recepcion  VARCHAR(25)  NULL," & "fecha_despacho  VARCHAR(25)  NULL," & "hora_despacho  VARCHAR(25)  NULL," & "hora_apertura1  VARCHAR(25)  NULL," _
                           & "hora_apertura2  VARCHAR(25)  NULL," & "hora_cierre1  VARCHAR(25)  NULL," & "hora_cierre2  VARCHAR(25)  NULL," & "centro_costos  VARCHAR(25)  NULL," _
                           & "hora_d  TIME   NULL," & "nombre  VARCHAR(255)  NULL," & "particion  VARCHAR(255)  NULL," & "tipo  VARCHAR(255)  NULL," _
                           & "codigo VARCHAR(255)  NULL," & "descripcion  VARCHAR(1000)  NULL," & "comentario  text  NULL," _
                           & "num_part  VARCHAR(255)  NULL," & "cuenta_mst  VARCHAR(255)  NULL," & "prioridad  VARCHAR(255)  NULL," _
                           & "receptor  VARCHAR(5)  NULL," & "linea VARCHAR(5)  NULL," & "clacificar  VARCHAR(255)  NULL, " & "opr  VARCHAR(255)  NULL, id serial)")
            Catch cr_tbllerr As Exception
                Err.Clear()
                errors_log(cr_tbllerr.Message, "Servicio Eventos - Module2.5 - Hist_dat_id - Crear tabla -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descripcion)
            End Try

            ' Each ALTER adds a column that older tables may lack. On a table that already has the
            ' column the statement errors and the empty catch swallows it, so all of these run on
            ' every event. Each one has its own Try so that one failure does not skip the rest.
            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add clacificar varchar(255) null")
            Catch et_cl2 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add fecha_organizacion varchar(25) null")
            Catch et_cl2 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_organizacion varchar(25) null")
            Catch et_cl2 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add fecha_recepcion varchar(25) null")
            Catch et_cl3 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_recepcion varchar(25) null")
            Catch et_cl3 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura1 varchar(25) null")
            Catch et_ap1 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_despacho varchar(25) null")
            Catch et_cl3 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add fecha_despacho varchar(25) null")
            Catch et_cl3 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura2 varchar(25) null")
            Catch et_ap2 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre1 varchar(25) null")
            Catch et_ci1 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre2 varchar(25) null")
            Catch et_ci2 As Exception
                Err.Clear()
            End Try

            Try
                cnhst.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
            Catch et_ci2 As Exception
                Err.Clear()
            End Try


            ' The comment text follows the idioma setting and is stamped with fecha_mon and
            ' hora_mon, not with the event's own date and time.
            Dim coment As String = ""
            If idioma = "English" Then
                coment = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                coment = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If

            ' cest stays empty when the account is not in cliente or when the lookup fails.
            Dim cest As String = ""
            Try
                Dim cur As New ADODB.Recordset
                ' Backslashes are doubled and quotes doubled before the account is quoted, so
                ' O'Neil\ becomes O''Neil\\. Concatenating with "" turns Nothing into an empty string.
                cur.Open("select cuenta,cent_cost from cliente where cuenta = '" & Replace(Replace("" & cuenta_mst, "\", "\\"), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If cur.EOF = False Then
                    ' Only the first matching row is read.
                    cest = cur!cent_cost.Value.ToString
                End If
                cur.Close()
                cur = Nothing
            Catch ect As Exception
                Err.Clear()
                errors_log(ect.Message, "Servicio Eventos - Module2.5 - Hist_dat_id - Centro Costos -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descripcion)
            End Try

            Try
                Dim cmd_hst As New ADODB.Command
                cmd_hst.ActiveConnection = cnhst
                ' There are 24 columns and 24 placeholders, and ADO binds the parameters by
                ' position. The order of the array below alone decides which column each value
                ' lands in, so adding a column needs a placeholder and a value at the same
                ' position.
                cmd_hst.CommandText = "insert into t_" & cuenta_mst & "historia " & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each valor As Object In New Object() {cuenta_mst, fecha, linea, If(hora = "", CObj(DBNull.Value), hora), nombre, prioridad, particion, codigo, descripcion, num_part, hora_mon, fecha_mon, opr, coment, receptor, tipo, coment, fecha, hora, fecha, hora, fecha_mon, hora_mon, cest}
                    ' Every value is sent as a Unicode string of up to 4000 characters, and "" &
                    ' valor turns Nothing into an empty string. The server converts the strings
                    ' for the TIME columns; an empty hora goes as NULL (DBNull), since hora
                    ' refuses empty text.
                    cmd_hst.Parameters.Append(cmd_hst.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 4000, If(TypeOf valor Is DBNull, valor, "" & valor)))
                Next
                Dim afectados As Object = Nothing
                ' afectados receives the affected-row count, which is not used.
                cmd_hst.Execute(afectados, , ADODB.CommandTypeEnum.adCmdText)
            Catch cn2_hist As Exception
                ' A failed insert is only logged here; it does not reach the retry below.
                Err.Clear()
                errors_log(cn2_hist.Message, "Servicio Eventos - Module2.5 - Hist_dat_id - Graba Registro Hst -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descripcion)
            End Try

            cnhst.Close()
            cnhst = Nothing
        Catch cn2_err As Exception
            Err.Clear()
            If hbdd2.State > 0 Then hbdd2.Close()
            ' A State greater than zero means the connection is open, so Close is called only on
            ' an open connection.
            If cnhst IsNot Nothing Then
                If cnhst.State > 0 Then cnhst.Close()
                cnhst = Nothing
            End If
            errors_log(cn2_err.Message, "Servicio Eventos - Module2.5 - hist_dat_id -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & prioridad & " descrip: " & descripcion)
            ' The error also goes to the Windows event log through eventlog_control, besides
            ' errors_log.
            eventlog_control.WriteEntry("HIST_DAT - " & cn2_err.Message)

            ' The retry receives the same fields. If the failure came after val_cuenta_id,
            ' cuenta_mst is already that function's result rather than the original array value.
            Try
                re_hist_dat_id(cuenta_mst, num_part, codigo, particion, linea, descripcion, nombre, prioridad, hora_d, fecha_d, opr, receptor, tipo)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.5 - hist_dat_id - re_hist_dat_id - " & cuenta_mst & " - " & fecha_d & " - " & hora_d)
            End Try
        End Try
    End Sub
End Module
