' Writes one event into a per-account history table in the hst_Tellatra database. hist_dat_id
' unpacks thirteen values and formats a date and a time from them. It passes them to hist_cuenta,
' then builds the table name from the account returned by val_cuenta_id. It makes sure the
' database, the table and the later-added columns exist, looks up the account's cost centre, and
' inserts the row. Most steps sit in their own Try, so a failure is logged and the next step still
' runs. A failure outside those blocks closes both connections and hands the same values to
' re_hist_dat_id.
Imports ADODB

Partial Module Module2_4

    Private Sub hist_dat_id(ByVal array_id As Object())

        ' array_id needs at least 13 elements. These reads run before any Try, so a shorter array
        ' throws straight to the caller.
        Dim cuenta As Object = array_id(0)

        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim particion As Object = array_id(3)
        Dim id_evento As Object = array_id(4)
        Dim descrip As Object = array_id(5)
        Dim TipoEvento As Object = array_id(6)
        Dim fecha_str_sql As Object = array_id(7)
        Dim fecha_d As Object = array_id(8)
        Dim hora_d As Object = array_id(9)
        Dim fecha_d2 As Object = array_id(10)
        Dim clacificar As Object = array_id(11) ''clasificar
        Dim fecha_organizacion As Object = array_id(12)


        ' Both stay "" when conversion fails. If only the second conversion fails, fecha_formato
        ' keeps its value and hora_formato stays "".
        Dim fecha_formato As String = ""
        Dim hora_formato As String = ""


        Try
            ' The date text comes from hora_d through fecha_format, and the time comes from
            ' fecha_d. For example, fecha_d holding "2:05:09 PM" gives hora_formato "14:05:09".
            fecha_formato = fecha_format(hora_d)
            hora_formato = Format(DateTime.Parse(fecha_d), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4.0 - hist_dat_id - Convierte fecha y hora - " & hora_d & " - " & fecha_d)
        End Try


        ' Nothing in this method opens con_hst except carga_db. If database creation reports
        ' failure, the later Execute calls each throw and are handled by their own Try blocks.
        Dim con_hst As New ADODB.Connection
        Dim con_h As New ADODB.Recordset

        Try


            ' hist_cuenta receives the account as it arrived, before val_cuenta_id replaces it.
            hist_cuenta(fecha_formato, hora_formato, cuenta, TipoEvento, fecha_str_sql, num_part, codigo, particion, descrip) ''graba en cuenta historia

            cuenta = val_cuenta_id(cuenta)

            ' The backticks quote the identifier, and an embedded backtick is doubled. An account
            ' of 1001 gives `t_1001historia`, and Nothing gives `t_historia`.
            Dim tabla_hist As String = "`t_" & Replace(cuenta & "", "`", "``") & "historia`"

            Dim DB_validas As String = "hst_Tellatra"
            ' This runs on base_ver and checks the schemata table for the schema name. An empty
            ' result (EOF) means the database has to be created first.
            con_h.Open("select schema_name from schemata WHERE schema_name = '" & DB_validas & "'", base_ver)

            If con_h.EOF Then
                'crear base de datos
                Dim valor_creacion As Boolean = False
                valor_creacion = crear_basdat(base_ver, DB_validas)
                If valor_creacion Then
                    If carga_db(con_hst, DB_validas) Then
                    End If
                End If
            Else
                'cargar base de datos
                carga_db(con_hst, DB_validas)


            End If

            ' con_h is closed here on the normal path. The outer Catch closes it only if an error
            ' left it open.
            con_h.Close()



            '' crear tabla historia de la cuenta

            Try

                ' IF NOT EXISTS makes this a no-op on repeat calls for the same account. On a new
                ' table, the id serial column supplies the row key.
                con_hst.Execute("CREATE TABLE if not exists " & tabla_hist & " " & _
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
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_id - Crear tabla -  " & cuenta & " - " & TipoEvento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_str_sql & " descrip: " & descrip)
            End Try

            ' Each ALTER has its own Try so that one can fail without stopping the rest. On a
            ' table that already has a column, the duplicate-column error is swallowed. Older
            ' tables gain the missing columns, and current ones pass through unchanged.
            Try

                con_hst.Execute("alter table " & tabla_hist & " add clacificar varchar(255) null")

            Catch ex As Exception
                Err.Clear()

            End Try


            Try

                con_hst.Execute("alter table " & tabla_hist & " add fecha_organizacion varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_organizacion varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add fecha_recepcion varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_recepcion varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_apertura1 varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_despacho varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add fecha_despacho varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try


            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_apertura2 varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_cierre1 varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                con_hst.Execute("alter table " & tabla_hist & " add hora_cierre2 varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Try

                ' This is the last of the column catch-ups. The insert below names centro_costos
                ' and the other added columns, so they must exist by then or the insert fails.
                con_hst.Execute("alter table " & tabla_hist & " add centro_costos varchar(25) null")

            Catch ex As Exception
                Err.Clear()

            End Try

            Dim comentario As String = ""


            ' Only the exact text "English" selects English. Any other idioma value, including
            ' empty, gets the Spanish text.
            If idioma = "English" Then

                comentario = fecha_mon & " - " & hora_mon & " - Automatic Control System"

            Else


                comentario = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If


            Dim cent_cost = ""

            ' sql_txt doubles backslashes and single quotes, and turns Nothing into "" through the
            ' concatenation. For example, O'Neil\A becomes O''Neil\\A inside the quoted literal.
            Dim sql_txt As Func(Of Object, String) = Function(v) Replace(Replace(v & "", "\", "\\"), "'", "''")


            Try
                Dim recset As New ADODB.Recordset
                ' The cost centre is read through dbs, a different connection from the history
                ' one. It is opened read-only because it is only read once.
                recset.Open("select cuenta,cent_cost from cliente where cuenta = '" & sql_txt(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                ' With no matching client, cent_cost stays "". A DBNull value also gives ""
                ' through ToString.
                If Not recset.EOF Then
                    cent_cost = recset("cent_cost").Value.ToString
                End If

                ' The lookup's errors are logged without stopping the method, so the row is still
                ' inserted, with an empty cost centre.
                recset.Close()
                recset = Nothing


            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_id - Centro Costos -  " & cuenta & " - " & TipoEvento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_str_sql & " descrip: " & descrip)

            End Try

            ' Event fields go through sql_txt. fecha_formato, hora_formato, fecha_mon, hora_mon
            ' and comentario are built in code and concatenated as they are. A failed insert is
            ' only logged and does not reach re_hist_dat_id.
            Try

                ' Values bind by position to the 24 listed columns. A new column needs its value
                ' at the same place. The particion column takes fecha_str_sql and tipo takes
                ' particion, matching the log text. An empty hora_formato goes to the TIME column
                ' hora as NULL, since that column refuses ''.
                con_hst.Execute("insert into " & tabla_hist & " " & _
                                "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                                "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES ('" & _
                                sql_txt(cuenta) & "','" & fecha_formato & "','" & sql_txt(id_evento) & "'," & If(hora_formato = "", "NULL", "'" & hora_formato & "'") & ",'" & sql_txt(TipoEvento) & "','" & sql_txt(fecha_str_sql) & "','" & _
                                sql_txt(particion) & "','" & sql_txt(codigo) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & hora_mon & "','" & fecha_mon & "','" & sql_txt(fecha_d2) & "','" & comentario & "','" & _
                                sql_txt(clacificar) & "','" & sql_txt(fecha_organizacion) & "','" & comentario & "','" & fecha_formato & "','" & hora_formato & "','" & fecha_formato & "','" & hora_formato & "','" & _
                                fecha_mon & "','" & hora_mon & "','" & sql_txt(cent_cost) & "')", , CommandTypeEnum.adCmdText)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_id - Graba Registro Hst -  " & cuenta & " - " & TipoEvento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_str_sql & " descrip: " & descrip)

            End Try

            ' On the normal path the connection is released here. That leaves con_hst as Nothing,
            ' which the outer Catch checks before closing.
            con_hst.Close()
            con_hst = Nothing

        Catch ex As Exception
            Err.Clear()
            ' State > 0 means the recordset is still open, for example when the schema query threw
            ' before its Close.
            If con_h.State > 0 Then con_h.Close()

            ' con_hst can already be Nothing if the error came after the normal-path release, so
            ' it is tested before State is read.
            If Not con_hst Is Nothing Then
                If con_hst.State > 0 Then
                    con_hst.Close()
                End If
                con_hst = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.4 - hist_dat_id -  " & cuenta & " - " & TipoEvento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha_str_sql & " descrip: " & descrip)

            ' The error goes both to errors_log and to the service event log through
            ' eventlog_control.
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)

            Try
                ' The retry gets the values in their original array order. If the error came after
                ' val_cuenta_id, cuenta holds the validated account rather than the raw one.
                re_hist_dat_id(cuenta, num_part, codigo, particion, id_evento, descrip, TipoEvento, fecha_str_sql, fecha_d, hora_d, fecha_d2, clacificar, fecha_organizacion)
            Catch ex_re As Exception
                ' A failed retry is logged and not rethrown, so errors from this catch path do not
                ' reach the caller.
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.4 - hist_dat_id - re_hist_dat_id - " & cuenta & " - " & hora_d & " - " & fecha_d)
            End Try


        End Try


    End Sub

End Module
