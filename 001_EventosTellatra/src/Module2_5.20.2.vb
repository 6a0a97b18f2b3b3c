' Records one event in a per-account history table. hist_dat_id unpacks a 13-slot array,
' normalises the event date and time, passes the fields to hist_cuenta, then makes sure the
' hst_Tellatra schema and the table t_<account>historia exist with all the columns it writes,
' reads the account's cost centre from cliente, and inserts one row. agregar_param appends each
' value as a positional text parameter, so the insert depends on values and column names staying
' in the same order. A failure outside the inner Try blocks closes the open objects, logs, and
' hands the fields to re_hist_dat_id.
Partial Module Module2_5
    Private Sub hist_dat_id(ByVal array_id() As Object)
        Dim cte_clave As Object
        Dim comentario As Object
        Dim descrip As Object
        Dim particion As Object
        Dim prioridad As Object
        Dim tipo As Object
        Dim codigo As Object
        Dim num_part As Object
        Dim fecha_d As Object
        Dim nombre As Object
        Dim hora As Object
        Dim linea As Object
        Dim receptor As Object

        ' The slot order is set by the caller; an array with fewer than 13 items throws here,
        ' outside every Try, so the error reaches the caller.
        cte_clave = array_id(0)
        num_part = array_id(1)
        codigo = array_id(2)
        tipo = array_id(3)
        prioridad = array_id(4)
        descrip = array_id(5)
        nombre = array_id(6)
        particion = array_id(7)
        hora = array_id(8)
        fecha_d = array_id(9)
        comentario = array_id(10)
        receptor = array_id(11)
        linea = array_id(12)

        Dim fecha_sql As String = ""
        Dim hora_sql As String = ""
        ' A failure here leaves hora_sql, and also fecha_sql if fecha_format threw, as empty
        ' strings, and processing continues; an empty hora_sql is later written as NULL.
        Try
            fecha_sql = fecha_format(fecha_d)
            ' Parsing and then formatting with HH gives a 24-hour time, so "2:05 PM" becomes
            ' "14:05:00".
            hora_sql = Format(DateTime.Parse(hora), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5.0 - hist_dat_id - Convierte fecha y hora - " & fecha_d & " - " & hora)
        End Try

        Dim baset As New ADODB.Connection
        Dim rsta As New ADODB.Recordset
        Try
            hist_cuenta(fecha_sql, hora_sql, CType(cte_clave, String), CType(nombre, String), CType(particion, String), CType(num_part, String), CType(codigo, String), CType(tipo, String), CType(descrip, String))

            ' hist_cuenta has already received the incoming key; from here on cte_clave holds the
            ' value returned by val_cuenta_id, which names the table and is the cliente lookup
            ' key.
            cte_clave = val_cuenta_id(CType(cte_clave, String))

            Dim var_original As String = "hst_Tellatra"
            ' base_ver is asked for the schema by name. When no row comes back the schema is
            ' created first, and baset is opened on it only if crear_basdat returns True.
            rsta.Open("select schema_name from schemata WHERE schema_name = '" & var_original & "'", base_ver)
            If rsta.EOF Then
                If crear_basdat(base_ver, var_original) Then
                    If carga_db(baset, var_original) Then
                    End If
                End If
            Else
                carga_db(baset, var_original)
            End If
            rsta.Close()

            Try
                ' IF NOT EXISTS leaves an existing table untouched; an error is logged and
                ' processing continues.
                baset.Execute("CREATE TABLE if not exists t_" & cte_clave & "historia " & "(fecha  VARCHAR(255)  NULL," & "hora  TIME  NULL," & "fecha_d  VARCHAR(255)   NULL," & "fecha_organizacion  VARCHAR(25)  NULL," & "hora_organizacion  VARCHAR(25)  NULL," & "fecha_recepcion  VARCHAR(25)  NULL," & "hora_recepcion  VARCHAR(25)  NULL," & "fecha_despacho  VARCHAR(25)  NULL," & "hora_despacho  VARCHAR(25)  NULL," & "hora_apertura1  VARCHAR(25)  NULL," & "hora_apertura2  VARCHAR(25)  NULL," & "hora_cierre1  VARCHAR(25)  NULL," & "hora_cierre2  VARCHAR(25)  NULL," & "centro_costos  VARCHAR(25)  NULL," & "hora_d  TIME   NULL," & "nombre  VARCHAR(255)  NULL," & "particion  VARCHAR(255)  NULL," & "tipo  VARCHAR(255)  NULL," & "codigo VARCHAR(255)  NULL," & "descripcion  VARCHAR(1000)  NULL," & "comentario  text  NULL," & "num_part  VARCHAR(255)  NULL," & "cuenta_mst  VARCHAR(255)  NULL," & "prioridad  VARCHAR(255)  NULL," & "receptor  VARCHAR(5)  NULL," & "linea VARCHAR(5)  NULL," & "clacificar  VARCHAR(255)  NULL, " & "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_id - Crear tabla -  " & cte_clave & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            Try
                ' Each ALTER adds one column that an older table may lack. Each sits in its own
                ' Try, so an error on one column, expected when it already exists, skips only that
                ' column and the rest are still tried.
                baset.Execute("alter table t_" & cte_clave & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baset.Execute("alter table t_" & cte_clave & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Dim descripcion As String = ""
            ' Any idioma other than "English" gives the Spanish text; this text is written to both
            ' opr and clacificar.
            If idioma = "English" Then
                descripcion = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                descripcion = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If


            ' Stays empty when the account has no cliente row or the lookup fails, and is then
            ' inserted as empty text in centro_costos.
            Dim cent_cost_ As String = ""
            Try
                Dim rsta_ As New ADODB.Recordset
                Dim cmd_cc As New ADODB.Command
                cmd_cc.ActiveConnection = dbs
                cmd_cc.CommandType = ADODB.CommandTypeEnum.adCmdText
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                agregar_param(cmd_cc, cte_clave)
                rsta_.Open(cmd_cc, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rsta_.EOF = False Then
                    ' A DBNull cent_cost gives an empty string through ToString.
                    cent_cost_ = rsta_.Fields("cent_cost").Value.ToString
                End If
                rsta_.Close()
                rsta_ = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_id - Centro Costos -  " & cte_clave & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try


            Try
                Dim cmd_ins As New ADODB.Command
                cmd_ins.ActiveConnection = baset
                cmd_ins.CommandType = ADODB.CommandTypeEnum.adCmdText
                ' The 24 placeholders are bound by position, so valores must keep its 24 entries
                ' in the same order as this column list; a new column needs a value at the
                ' matching position.
                cmd_ins.CommandText = "insert into t_" & cte_clave & "historia " & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' descrip goes to descripcion, while the generated descripcion text goes to opr
                ' and clacificar; fecha_mon and hora_mon fill fecha_d, hora_d, fecha_despacho and
                ' hora_despacho; the event date and time fill fecha and the organizacion and
                ' recepcion columns. Only hora gets DBNull when the time is empty.
                Dim valores() As Object = {cte_clave, fecha_sql, prioridad, If(hora_sql = "", CObj(DBNull.Value), hora_sql), nombre, particion, tipo, codigo, descrip, num_part, hora_mon, fecha_mon, comentario, descripcion, receptor, linea, descripcion, fecha_sql, hora_sql, fecha_sql, hora_sql, fecha_mon, hora_mon, cent_cost_}
                For Each valor As Object In valores
                    agregar_param(cmd_ins, valor)
                Next
                cmd_ins.Execute(, , ADODB.ExecuteOptionEnum.adExecuteNoRecords)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Hist_dat_id - Graba Registro Hst -  " & cte_clave & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            End Try

            ' Reached even when the steps above failed, because their Catch blocks do not rethrow.
            baset.Close()
            baset = Nothing
        Catch ex As Exception
            ' Only errors raised outside the inner Try blocks land here: in hist_cuenta,
            ' val_cuenta_id, the schema check, carga_db or the final Close. A State greater than 0
            ' means the object is still open.
            Err.Clear()
            If rsta.State > 0 Then rsta.Close()
            If baset IsNot Nothing Then
                If baset.State > 0 Then
                    baset.Close()
                End If
                baset = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - hist_dat_id -  " & cte_clave & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' cte_clave is the value from val_cuenta_id if that call already ran; a failure of
                ' this second attempt is only logged.
                re_hist_dat_id(cte_clave, num_part, codigo, tipo, prioridad, descrip, nombre, particion, hora, fecha_d, comentario, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.5 - hist_dat_id - re_hist_dat_id - " & cte_clave & " - " & fecha_d & " - " & hora)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Every value is sent as an adVarChar input, leaving the database to convert the text to the
    ''' column type. The size is the text length but at least 1, because a zero size is not accepted
    ''' for a variable-length parameter.
    ''' </summary>
    Private Sub agregar_param(ByVal cmd As ADODB.Command, ByVal valor As Object)
        ' Concatenating with an empty string turns any value into text, with Nothing giving an
        ' empty string.
        Dim texto As String = "" & valor
        ' DBNull, an empty hora_sql, is sent as NULL, since the TIME column hora refuses empty text.
        cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), If(TypeOf valor Is DBNull, valor, texto)))
    End Sub

End Module
