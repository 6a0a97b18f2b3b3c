' Records one alarm event as a row in a per-account history table inside the hst_Tellatra
' database. hist_dat_id formats the event date and time and passes the event to hist_cuenta. It
' then makes sure the database and the table t_<cuenta>historia exist with every current column,
' looks up the client's cost centre, and inserts the row through a parameterized command whose
' parameters are all built by param_texto. Most steps that fail are logged and skipped, so the
' insert is still tried. Only errors outside those inner handlers close the open resources and
' pass the arguments to re_hist_dat_id.
Imports ADODB

Partial Module Module2_9

#Region "Historia"

    ''' <summary>
    ''' Expects at least 13 positional values in the order unpacked below. With fewer, an index
    ''' error is raised before any Try, so it reaches the caller unlogged. Every value is Object and
    ''' is turned into text later by param_texto.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)

        Dim cuenta = array_id(0)
        Dim num_part = array_id(1)
        Dim codigo = array_id(2)
        Dim particion = array_id(3)
        Dim tipo = array_id(4)
        Dim descrip = array_id(5)
        Dim point = array_id(6)
        Dim zonas = array_id(7)
        Dim fecha = array_id(8)
        Dim hora = array_id(9)
        Dim operador = array_id(10)

        Dim centro_costos = array_id(11)
        Dim classificar = array_id(12)

        Dim fecha_t As String = ""
        Dim hora_t As String = ""

        Try
            ' fecha_t is built from hora, and hora_t from fecha. If this line fails, both stay
            ' empty. If only the next line fails, fecha_t keeps its value and hora_t stays empty.
            ' An empty hora_t later becomes NULL in the hora column.
            fecha_t = fecha_format(hora)
            hora_t = Format(DateTime.Parse(fecha), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9.0 - hist_dat_id - Convierte fecha y hora - " & hora & " - " & fecha)
        End Try

        Dim conn_h_1 As New Connection
        Dim rsx As New Recordset

        Try

            'ACTUALIZA ULTIMO NUMERO DE CUENTA
            hist_cuenta(fecha_t, hora_t, cuenta, point, zonas, num_part, codigo, particion, descrip)

            ' cuenta is replaced by what val_cuenta_id returns. That value then names the table,
            ' drives the client lookup and is passed to any retry in the outer Catch.
            cuenta = val_cuenta_id(cuenta)

            'verifica si existe base de datos
            Dim nom_base As String = "hst_Tellatra"
            rsx.Open("select schema_name from schemata WHERE schema_name = '" & nom_base & "'", base_ver)

            ' No row from schemata means the database is missing, so it is created first and only
            ' then loaded into conn_h_1. Otherwise it is loaded directly. If crear_basdat returns
            ' False, conn_h_1 is never loaded and the statements below fail inside their own
            ' handlers.
            If rsx.EOF Then
                If crear_basdat(base_ver, nom_base) Then
                    If carga_db(conn_h_1, nom_base) Then

                    End If
                End If
            Else
                carga_db(conn_h_1, nom_base)
            End If
            rsx.Close()

            'grabar historia
            Try
                ' There is one history table per account, named t_ plus cuenta plus historia; for
                ' example, cuenta 1234 gives t_1234historia. The id serial column numbers the
                ' rows.
                conn_h_1.Execute("CREATE TABLE if not exists t_" & cuenta & "historia " _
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
               & "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_id - Crear tabla -  " & cuenta & " - " & point & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zonas & " descrip: " & descrip)
            End Try

            Try
                ' Each ALTER adds a column that an older table may lack. On a table that already
                ' has the column, such as one just made by the CREATE above, the statement fails
                ' and the error is cleared without logging. Each ALTER sits in its own Try so that
                ' one failure does not stop the rest.
                conn_h_1.Execute("alter table t_" & cuenta & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Try
                conn_h_1.Execute("alter table t_" & cuenta & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()

            End Try

            Dim eventos_txt As String = ""

            ' idioma, fecha_mon and hora_mon come from outside this method. The resulting text is
            ' stored in both opr and clacificar.
            If idioma = "English" Then
                eventos_txt = fecha_mon & " - " & hora_mon & " - " & "Automatic Control System"
            Else
                eventos_txt = fecha_mon & " - " & hora_mon & " - " & "Control Automático del Sistema"
            End If

            Dim centro_costos_txt = ""

            Try
                Dim rso_1 As New Recordset

                Dim cmd_cc As New Command
                cmd_cc.ActiveConnection = dbs
                ' The cost centre lookup runs on dbs, not conn_h_1. If no client matches, or
                ' cent_cost is NULL (DBNull.ToString gives empty text), centro_costos_txt stays
                ' empty.
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                cmd_cc.Parameters.Append(param_texto(cmd_cc, cuenta))
                rso_1.Open(cmd_cc, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If Not rso_1.EOF Then
                    centro_costos_txt = rso_1.Fields("cent_cost").Value.ToString
                End If
                rso_1.Close()
                rso_1 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_id - Centro Costos -  " & cuenta & " - " & point & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zonas & " descrip: " & descrip)
            End Try

            Try
                Dim cmd_h As New Command
                cmd_h.ActiveConnection = conn_h_1
                ' The placeholders bind by position, so the value array on the next line must
                ' follow this column order exactly: 24 columns and 24 values.
                cmd_h.CommandText = "insert into t_" & cuenta & "historia " _
                & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," _
                & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" _
                & "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' For example, the 4th value fills hora and the 15th fills receptor. Only hora
                ' receives DBNull when hora_t is empty, because it is a TIME column. The later
                ' VARCHAR columns that also receive hora_t get empty text instead.
                For Each valor As Object In New Object() {cuenta, fecha_t, tipo, If(hora_t = "", CObj(DBNull.Value), hora_t), point, zonas, particion, codigo, descrip, num_part, hora_mon, fecha_mon, operador, eventos_txt, centro_costos, classificar, eventos_txt, fecha_t, hora_t, fecha_t, hora_t, fecha_mon, hora_mon, centro_costos_txt}
                    cmd_h.Parameters.Append(param_texto(cmd_h, valor))
                Next
                cmd_h.Execute(, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_id - Graba Registro Hst -  " & cuenta & " - " & point & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zonas & " descrip: " & descrip)
            End Try

            ' This point is reached only when every earlier step either succeeded or was handled
            ' by its own inner Try.
            conn_h_1.Close()
            conn_h_1 = Nothing

        Catch ex As Exception
            Err.Clear()
            ' Only errors not caught by an inner handler land here, such as failures in
            ' hist_cuenta, val_cuenta_id, the schemata query or loading the database. The
            ' recordset and connection are closed if still open before logging.
            If rsx.State > 0 Then rsx.Close()

            If Not conn_h_1 Is Nothing Then
                If conn_h_1.State > 0 Then
                    conn_h_1.Close()
                End If
                conn_h_1 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.9 - hist_dat_id -  " & cuenta & " - " & point & " num_part: " & num_part & " codigo: " & codigo & " particion:" & zonas & " descrip: " & descrip)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            Try
                ' The retry gets the original arguments, except cuenta, which already holds the
                ' val_cuenta_id result if the failure came after that call. A failure of the retry
                ' is logged and not rethrown.
                re_hist_dat_id(cuenta, num_part, codigo, particion, tipo, descrip, point, zonas, fecha, hora, operador, centro_costos, classificar)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.9 - hist_dat_id - re_hist_dat_id - " & cuenta & " - " & hora & " - " & fecha)
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Builds an input adVarChar parameter for any value. Nothing becomes empty text rather than
    ''' NULL, because IsDBNull(Nothing) is False. The size is the text length with a floor of 1,
    ''' since an empty string would otherwise give size 0; for example, "abc" gives 3 and "" gives
    ''' 1.
    ''' </summary>
    Private Function param_texto(ByVal cmd As Command, ByVal valor As Object) As Parameter
        Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
        ' DBNull, an empty hora_t, is sent as NULL, since the TIME column hora refuses empty text.
        Return cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), If(IsDBNull(valor), valor, texto))
    End Function

#End Region

End Module
