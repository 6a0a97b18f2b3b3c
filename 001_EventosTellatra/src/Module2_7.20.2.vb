' Records one event as a row in a per-account history table inside the hst_Tellatra database,
' creating the database, table and columns when they are missing. hist_dat_id unpacks a 13-element
' array, formats the event date and time, and passes them to hist_cuenta. It then normalizes the
' account with val_cuenta_id to name the table t_<account>historia, reads the account's cost
' centre from cliente over dbs, and inserts one row through a parameterized command on its own
' connection. Failures in single steps are logged and skipped. Any other error closes the
' connection, is logged to errors_log and the event log, and hands the same fields to
' re_hist_dat_id.
Partial Module Module2_7

    Private Sub hist_dat_id(array_id As Object())
        ' The array is read by position, indexes 0 to 12; these reads sit outside every Try, so an
        ' array shorter than 13 throws straight to the caller.
        Dim cuenta_hst = array_id(0)
        Dim num_part_hst = array_id(1)
        Dim codigo_hst = array_id(2)
        Dim tipo_hst = array_id(3)
        Dim particion_hst = array_id(4)
        Dim descripcion_hst = array_id(5)
        Dim cuenta_mst_hst = array_id(6)
        Dim prioridad_hst = array_id(7)
        Dim fecha_hst = array_id(8)
        Dim fecha_d_hst = array_id(9)
        Dim opr_hst = array_id(10)
        Dim receptor_hst = array_id(11)
        Dim linea_hst = array_id(12)
        Dim f_d As String = ""
        Dim h_d As String = ""

        Try
            ' If either conversion throws, the one that failed stays "" and the row is still
            ' written; an empty h_d later becomes NULL in the TIME column hora.
            f_d = fecha_format(fecha_d_hst)
            ' HH gives a 24-hour clock, so 2:05:09 PM becomes "14:05:09", text the TIME columns
            ' accept.
            h_d = Format(DateTime.Parse(fecha_hst), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7.0 - hist_dat_id - Convierte fecha y hora - " & fecha_d_hst & " - " & fecha_hst)
        End Try


        Dim connect As New ADODB.Connection
        Dim resultSet As New ADODB.Recordset

        Try
            ''-----CAPTURA DATOS DE LA CUENTA Y CONFIGURA LA BASE DE DATOS 
            hist_cuenta(f_d, h_d, cuenta_hst, cuenta_mst_hst, prioridad_hst, num_part_hst, codigo_hst, tipo_hst, descripcion_hst)
            ' hist_cuenta gets the raw account; only later steps use the value val_cuenta_id
            ' returns, including the retry in the outer Catch if the failure comes after this
            ' line.
            cuenta_hst = val_cuenta_id(cuenta_hst)
            Dim nombre As String = "hst_Tellatra"
            ' An empty result means the schema does not exist yet, so it is created on base_ver
            ' before connect is loaded; otherwise connect is loaded directly.
            resultSet.Open("select schema_name from schemata WHERE schema_name = '" & nombre & "'", base_ver)


            If resultSet.EOF Then

                If crear_basdat(base_ver, nombre) Then
                    If carga_db(connect, nombre) Then
                    End If
                End If
            Else
                carga_db(connect, nombre)
            End If
            resultSet.Close()

            Try

                ' The table name is built from the account, so account 1234 writes to
                ' t_1234historia; a failure here is logged but the column and insert steps still
                ' run.
                connect.Execute("" & "CREATE TABLE if not exists t_" & cuenta_hst & "historia " & "(fecha " & " VARCHAR(255)  NULL," & "hora " & " TIME  NULL," & "fecha_d " & " VARCHAR(255)   NULL,fecha_organizacion  VARCHAR(25)  NULL," &
                "hora_organizacion  VARCHAR(25)  NULL,fecha_recepcion  VARCHAR(25)  NULL,hora_recepcion  VARCHAR(25)  NULL,fecha_despacho  VARCHAR(25)  NULL,hora_despacho  VARCHAR(25)  NULL," &
                "hora_apertura1  VARCHAR(25)  NULL,hora_apertura2  VARCHAR(25)  NULL,hora_cierre1  VARCHAR(25)  NULL,hora_cierre2  VARCHAR(25)  NULL,centro_costos  VARCHAR(25)  NULL," &
                "hora_d " & " TIME   NULL," & "nombre  VARCHAR(255)  NULL," & "particion  VARCHAR(255)  NULL," & "tipo  VARCHAR(255)  NULL," &
                "codigo VARCHAR(255)  NULL," & "descripcion  VARCHAR(1000)  NULL," & "comentario  text  NULL," &
                "num_part  VARCHAR(255)  NULL," & "cuenta_mst  VARCHAR(255)  NULL," & "prioridad  VARCHAR(255)  NULL," &
                "receptor  VARCHAR(5)  NULL," & "linea VARCHAR(5)  NULL," & "clacificar  VARCHAR(255)  NULL, " &
                "opr  VARCHAR(255)  NULL, id serial)")

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_id - Crear tabla -  " & cuenta_hst & " - " & cuenta_mst_hst & " num_part: " & num_part_hst & " codigo: " & codigo_hst & " particion:" & prioridad_hst & " descrip: " & descripcion_hst)
            End Try

            ''-------AGREGA CAMPOS SI LA TABLA NO ESTA COMPLETA--------

            Try

                ' Each ALTER has its own Try so that a column which already exists fails alone
                ' without skipping the rest; these errors are cleared without logging, which lets
                ' tables that lack any of these columns be brought up to the full set.
                connect.Execute("alter table t_" & cuenta_hst & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                connect.Execute("alter table t_" & cuenta_hst & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim histo As String = ""
            ' idioma picks the language of this note, which is written into two columns of the
            ' row.
            If idioma = "English" Then
                histo = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                histo = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If
            ''CARGAR CENTRO DE COSTOS
            Dim centro_costo As String = ""
            Try

                ' This lookup uses dbs, not connect, so the cost centre comes from the cliente
                ' table there; if no row matches or the query fails, centro_costo stays "" and the
                ' insert goes ahead.
                Dim cmd_cc As New ADODB.Command
                cmd_cc.ActiveConnection = dbs
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim cuenta_txt As String = cuenta_hst & ""
                ' The declared size is at least 1, so an empty account still gives ADO a valid
                ' variable-length parameter.
                cmd_cc.Parameters.Append(cmd_cc.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, cuenta_txt.Length), cuenta_txt))
                Dim rslt As New ADODB.Recordset
                rslt.Open(cmd_cc, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rslt.EOF Then
                    centro_costo = rslt.Fields("cent_cost").Value.ToString
                End If
                rslt.Close()
                rslt = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_id - Centro Costos -  " & cuenta_hst & " - " & cuenta_mst_hst & " num_part: " & num_part_hst & " codigo: " & codigo_hst & " particion:" & prioridad_hst & " descrip: " & descripcion_hst)
            End Try


            Try

                Dim cmd_ins As New ADODB.Command
                cmd_ins.ActiveConnection = connect
                ' The 24 placeholders bind by position to the 24 columns listed, so the value
                ' array below must keep the same order and count.
                cmd_ins.CommandText = "insert into t_" & cuenta_hst & "historia " &
                "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," &
                "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" &
                "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The event date and time fill the organizacion and recepcion pairs, while
                ' fecha_mon and hora_mon fill fecha_d, hora_d and the despacho pair.
                For Each valor As Object In New Object() {
                    cuenta_hst, f_d, particion_hst, If(h_d = "", CObj(DBNull.Value), h_d), cuenta_mst_hst, prioridad_hst, tipo_hst, codigo_hst, descripcion_hst, num_part_hst, hora_mon, fecha_mon,
                    opr_hst, histo, receptor_hst, linea_hst, histo, f_d, h_d, f_d, h_d, fecha_mon, hora_mon, centro_costo}
                    ' Concatenating with "" turns Nothing into an empty string, so every value,
                    ' including the TIME columns, is sent as text. DBNull, an empty h_d, is sent
                    ' as NULL, since the TIME column hora refuses empty text.
                    Dim texto As String = valor & ""
                    ' Sizing each parameter from its own text keeps it no shorter than the value
                    ' it carries, with the same minimum of 1 as above.
                    cmd_ins.Parameters.Append(cmd_ins.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                ' A failed insert is only logged, so the event is not retried through
                ' re_hist_dat_id in that case.
                cmd_ins.Execute(, , ADODB.CommandTypeEnum.adCmdText)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_id - Graba Registro Hst -  " & cuenta_hst & " - " & cuenta_mst_hst & " num_part: " & num_part_hst & " codigo: " & codigo_hst & " particion:" & prioridad_hst & " descrip: " & descripcion_hst)
            End Try

            ' Closing on the success path; an error thrown here lands in the outer Catch and also
            ' triggers the retry.
            connect.Close()
            connect = Nothing
        Catch ex As Exception
            Err.Clear()
            ' State above zero means the object is still open, so only open objects are closed,
            ' and closing cannot itself throw here.
            If resultSet.State > 0 Then resultSet.Close()
            If connect IsNot Nothing Then
                If (connect.State > 0) Then
                    connect.Close()
                End If
                connect = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - hist_dat_id -  " & cuenta_hst & " - " & cuenta_mst_hst & " num_part: " & num_part_hst & " codigo: " & codigo_hst & " particion:" & prioridad_hst & " descrip: " & descripcion_hst)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' The retry receives the unpacked fields, not the array; its own failure is logged
                ' so that no error leaves this method.
                re_hist_dat_id(cuenta_hst, num_part_hst, codigo_hst, tipo_hst, particion_hst, descripcion_hst, cuenta_mst_hst, prioridad_hst, fecha_hst, fecha_d_hst, opr_hst, receptor_hst, linea_hst)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.7 - hist_dat_id - re_hist_dat_id - " & cuenta_hst & " - " & fecha_d_hst & " - " & fecha_hst)
            End Try
        End Try
    End Sub

End Module
