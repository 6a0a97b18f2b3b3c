' Writes one event into a per-account history table in the hst_Tellatra database. hist_dat_id
' unpacks an event array and normalizes its date and time. It then makes sure the history
' database, the account's table and all of that table's columns exist, looks up the account's cost
' center and inserts one row. The two helper functions escape text values and build the quoted
' table name used in every statement. Most steps log or silently clear their own failure and move
' on, while a failure outside those inner handlers, such as the history database not opening,
' closes the open objects and hands the event's fields to re_hist_dat_id for a retry.
Partial Module Module2_2

    ''' <summary>
    ''' The array must hold at least 13 elements in the order read below, from the account ID at
    ''' index 0 to the line at index 12; a shorter array throws here, before any Try, so the
    ''' exception reaches the caller.
    ''' </summary>
    Private Sub hist_dat_id(ByVal array_id As Object())
        Dim ID As Object = array_id(0)
        Dim num_part As Object = array_id(1)
        Dim codigo As Object = array_id(2)
        Dim tipo As Object = array_id(3)
        Dim prioridad As Object = array_id(4)
        Dim descrip As Object = array_id(5)
        Dim nombre As Object = array_id(6)
        Dim particion As Object = array_id(7)
        Dim hora As Object = array_id(8)
        Dim fecha As Object = array_id(9)
        Dim comentario As Object = array_id(10)
        Dim receptor As Object = array_id(11)
        Dim linea As Object = array_id(12)
        Dim fecha_hist As String = ""
        Dim hora_hist As String = ""
        ' If fecha_format throws, both strings stay empty; if only the time parse throws, the date
        ' is kept and the time stays empty. Execution continues either way, so a row is still
        ' written with whatever was converted.
        Try
            fecha_hist = fecha_format(fecha)
            ' The time is reformatted to 24-hour form with seconds, e.g. an hora of "7:05:09"
            ' becomes "07:05:09".
            hora_hist = Format(DateTime.Parse(hora), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2.0 - hist_dat_id - Convierte fecha y hora - " & fecha & " - " & hora)
        End Try
        Dim cn_hist = New ADODB.Connection
        Dim recordset = New ADODB.Recordset
        Try
            'Historicos
            'Valida si existe la base historica
            'HIST_DAT
            Call hist_cuenta(fecha_hist, hora_hist, ID, nombre, particion, num_part, codigo, tipo, descrip)
            ' From here on ID holds val_cuenta_id's result, which names the table and fills
            ' cuenta_mst. hist_cuenta above received the value as it came in the array, and a
            ' retry from the outer Catch after this point receives the converted value.
            ID = val_cuenta_id(ID)
            Dim base As String = "hst_Tellatra"
            ' The schema name is looked up through base_ver; an empty result means the history
            ' database is missing, so it is created before being opened.
            recordset.Open("select schema_name from schemata WHERE schema_name = '" & base & "'", base_ver)
            If recordset.EOF Then
                ' If creating or opening the database fails, cn_hist stays closed and the state
                ' check below throws, which sends control to the outer Catch and the retry.
                If crear_basdat(base_ver, base) = True Then
                    If carga_db(cn_hist, base) = True Then
                    End If
                End If
            Else
                carga_db(cn_hist, base)
            End If
            recordset.Close()
            If cn_hist.State = ADODB.ObjectStateEnum.adStateClosed Then
                Throw New Exception("No se pudo abrir la base historica " & base)
            End If
            Try

                ' CREATE TABLE IF NOT EXISTS leaves an existing table untouched, so a table
                ' created earlier with fewer columns keeps its old layout until the ALTER TABLE
                ' statements below add the newer columns. The serial id column numbers the rows.
                cn_hist.Execute("CREATE TABLE if not exists " & hist_tabla(ID) & " " &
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
                                "opr  VARCHAR(255)  NULL, " &
                                "id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Crear tabla -  " & ID & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' Each ALTER runs in its own Try, so a failure for one column, such as the column
            ' already existing, does not stop the others; these errors are cleared and not logged.
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cn_hist.Execute("alter table " & hist_tabla(ID) & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim comentario_hist As String = ""
            ' The same text is stored in both opr and clacificar of the new row; any idioma other
            ' than exactly "English" gets the Spanish text.
            If idioma = "English" Then
                comentario_hist = fecha_mon & " - " & hora_mon & " - " & "Automatic Control System"
            Else
                comentario_hist = fecha_mon & " - " & hora_mon & " - " & "Control Automático del Sistema"
            End If
            Dim costos_cent As String = ""
            ' The cost center comes from the cliente table on the main connection dbs, matched on
            ' the converted ID. When no client matches or the query fails, centro_costos is stored
            ' as an empty string.
            Try

                Dim recordset_Cto = New ADODB.Recordset
                recordset_Cto.Open("select cuenta,cent_cost from cliente where cuenta = '" & hist_txt_sql(ID) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If recordset_Cto.EOF = False Then
                    costos_cent = recordset_Cto("cent_cost").Value.ToString
                End If
                recordset_Cto.Close()
                recordset_Cto = Nothing

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Centro Costos -  " & ID & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try
            Try
                ' fecha/hora and the organizacion/recepcion pairs take the event's date and time;
                ' an empty hora_hist goes to the TIME column hora as NULL, since it refuses ''.
                ' fecha_d/hora_d and the despacho pair take fecha_mon/hora_mon. An insert failure is
                ' only logged, and only errors that reach the outer Catch queue a retry.
                cn_hist.Execute("insert into " & hist_tabla(ID) & " " &
                                "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," &
                                "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES ('" &
                                hist_txt_sql(ID) & "','" & fecha_hist & "','" & hist_txt_sql(prioridad) & "'," & If(hora_hist = "", "NULL", "'" & hora_hist & "'") & ",'" & hist_txt_sql(nombre) & "','" & hist_txt_sql(particion) & "','" & hist_txt_sql(tipo) & "','" & hist_txt_sql(codigo) & "','" & hist_txt_sql(descrip) &
                                "','" & hist_txt_sql(num_part) & "','" & hora_mon & "','" & fecha_mon & "','" & hist_txt_sql(comentario) & "','" & hist_txt_sql(comentario_hist) & "','" & hist_txt_sql(receptor) & "','" & hist_txt_sql(linea) &
                                "','" & hist_txt_sql(comentario_hist) & "','" & fecha_hist & "','" & hora_hist & "','" & fecha_hist & "','" & hora_hist & "','" & fecha_mon & "','" & hora_mon & "','" & hist_txt_sql(costos_cent) & "')", , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - Hist_dat_id - Graba Registro Hst -  " & ID & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' This is reached on the success path and also after a logged insert failure, so the
            ' connection is closed in both cases.
            cn_hist.Close()
            cn_hist = Nothing
        Catch ex As Exception
            Err.Clear()
            ' A State above zero means the object is still open; only open objects are closed
            ' here, so the cleanup does not throw on objects that never opened.
            If recordset.State > 0 Then recordset.Close()
            If Not cn_hist Is Nothing Then
                If cn_hist.State > 0 Then
                    cn_hist.Close()
                End If
                cn_hist = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_dat_id -  " & ID & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' The retry receives the raw fecha and hora rather than the formatted ones. A
                ' failure of the retry is only logged, so an event that fails twice is not queued
                ' again from here.
                Call re_hist_dat_id(ID, num_part, codigo, tipo, prioridad, descrip, nombre, particion, hora, fecha, comentario, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.2 - hist_dat_id - re_hist_dat_id - " & ID & " - " & fecha & " - " & hora)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Turns any value into text for a single-quoted SQL literal. Concatenating with "" turns
    ''' Nothing into "" and a number into its text, and then every backslash and every single quote
    ''' is doubled. For example, O'Neil\A becomes O''Neil\\A.
    ''' </summary>
    Private Function hist_txt_sql(ByVal valor As Object) As String
        Dim texto As String = "" & valor
        Return texto.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds the backtick-quoted table name t_&lt;account&gt;historia and doubles any backtick
    ''' inside the account so it cannot end the quoted name early. For example, account 1234 gives
    ''' `t_1234historia`, and Nothing gives `t_historia`.
    ''' </summary>
    Private Function hist_tabla(ByVal cuenta As Object) As String
        Dim texto As String = "" & cuenta
        Return "`t_" & texto.Replace("`", "``") & "historia`"
    End Function

End Module
