Imports ADODB

Partial Module Module2_1

    ''' <summary>
    ''' Reads the event fields by position from array_id, which must hold at least 13 elements, and
    ''' stores them as one row in the account's history table. The date and time conversion, table
    ''' creation, column additions, cost-centre lookup and insert each have their own Try, so a
    ''' failure in one is logged or ignored and the remaining steps still run. Only an exception
    ''' outside those inner blocks reaches the outer Catch, which closes the connection and hands
    ''' the event to re_hist_dat_id.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        Dim id_cuenta = array_id(0)
        Dim num_part = array_id(1)
        Dim cod = array_id(2)
        Dim des = array_id(3)
        Dim id = array_id(4)
        Dim pa = array_id(5)
        Dim nom = array_id(6)
        Dim prioridad = array_id(7)
        Dim fecha_d = array_id(8)
        Dim hora_d = array_id(9)
        Dim coment = array_id(10)
        Dim cuenta_mst = array_id(11)
        Dim id_hst = array_id(12)
        Dim fecha_h = ""
        Dim hora_h = ""
        Dim cx_hist As ADODB.Connection
        Try
            ' fecha_h is built from hora_d and hora_h from fecha_d. If the first call throws, both
            ' stay empty. If only Date.Parse throws, fecha_h keeps its value and hora_h stays
            ' empty. In either case the event is still stored.
            fecha_h = fecha_format(hora_d)
            hora_h = Format(Date.Parse(fecha_d), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1.0 - hist_dat_id - Convierte fecha y hora - " & hora_d & " - " & fecha_d)
        End Try
        ' The connection is created before the main Try so that the outer Catch can check its
        ' state and close it.
        cx_hist = New ADODB.Connection
        Dim rs101 As New ADODB.Recordset
        Try
            ' hist_cuenta runs before val_cuenta_id, so it receives the account id exactly as it
            ' arrived in the array.
            hist_cuenta(fecha_h, hora_h, id_cuenta, nom, prioridad, num_part, cod, des, pa)
            ' From here on id_cuenta holds the value returned by val_cuenta_id. The table name,
            ' the cost-centre lookup, the inserted row and any retry call all use this value, not
            ' the raw one.
            id_cuenta = val_cuenta_id(id_cuenta)
            Dim tabla_h As String = tabla_hist(id_cuenta)
            Dim base_h = "hst_Tellatra"
            ' base_h is a fixed name, so building this query by concatenation uses no outside
            ' input. An empty result means the history database does not exist yet and has to be
            ' created before carga_db is called with cx_hist.
            Dim qr101 = "select schema_name from schemata WHERE schema_name = '" & base_h & "'"
            rs101.Open(qr101, base_ver, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)
            If rs101.EOF = True Then
                If crear_basdat(base_ver, base_h) = True Then
                    If carga_db(cx_hist, base_h) = True Then
                    End If
                End If
            Else
                Call carga_db(cx_hist, base_h)
            End If
            rs101.Close()
            Try
                ' "if not exists" lets this run on every event. An existing table is left
                ' unchanged, so older tables only gain columns through the ALTER statements that
                ' follow.
                cx_hist.Execute("CREATE TABLE if not exists " & tabla_h & " " & "(fecha  VARCHAR(255)  NULL," &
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
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_id - Crear tabla - " & " " & id_cuenta & " - " & nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & pa)
            End Try
            Try
                ' Each ALTER sits in its own Try and swallows its error. On a table that already
                ' has the column the statement fails, and that failure must not stop the other
                ' additions or the insert.
                cx_hist.Execute("alter table " & tabla_h & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                cx_hist.Execute("alter table " & tabla_h & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim cx_eventos = ""
            ' Only the exact value "English" picks the English text; any other idioma gives the
            ' Spanish one. The resulting string is written to both the opr and clacificar columns.
            If idioma = "English" Then
                cx_eventos = fecha_mon & " - " & hora_mon & " - " & "Automatic Control System"
            Else
                cx_eventos = fecha_mon & " - " & hora_mon & " - " & "Control Automático del Sistema"
            End If
            Dim cent_cost = ""
            Try

                Dim rs12 As New ADODB.Recordset
                Dim cmd_cc As New ADODB.Command
                ' The cost centre is read through dbs, not cx_hist, because the cliente table is
                ' in the main database rather than the history database.
                cmd_cc.let_ActiveConnection(dbs)
                cmd_cc.CommandType = CommandTypeEnum.adCmdText
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim texto_cuenta As String = CStr(id_cuenta & "")
                ' The parameter size is at least 1, so an empty account string still gets a valid
                ' length for adVarWChar.
                cmd_cc.Parameters.Append(cmd_cc.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(texto_cuenta), 1), texto_cuenta))
                rs12.Open(cmd_cc, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' If no client row matches, cent_cost stays empty. A DBNull value also becomes an
                ' empty string through ToString.
                If rs12.EOF = False Then
                    cent_cost = rs12.Fields("cent_cost").Value.ToString
                End If
                rs12.Close()
                rs12 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_id - Centro Costos - " & " " & id_cuenta & " - " & nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & pa)
            End Try
            Try
                Dim cmd_hist As New ADODB.Command
                cmd_hist.ActiveConnection = cx_hist
                cmd_hist.CommandType = CommandTypeEnum.adCmdText
                ' The table name was quoted by tabla_hist, while every value is bound through one
                ' of the 24 placeholders. The placeholders are matched to valores only by
                ' position, so the order of the column list and the order of the array must change
                ' together.
                cmd_hist.CommandText = "insert into " & tabla_h & " " &
                               "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," &
                               "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" &
                               "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Several values go to columns with other names. id goes to prioridad, prioridad
                ' to particion, des to tipo, pa to descripcion, cuenta_mst to receptor and id_hst
                ' to linea. hora_mon and fecha_mon fill hora_d and fecha_d. fecha_h and hora_h
                ' fill both the organizacion and recepcion pairs.
                Dim valores() As Object = {id_cuenta,
                               fecha_h,
                               id,
                               If(hora_h = "", CObj(DBNull.Value), hora_h),
                               nom,
                               prioridad,
                               des,
                               cod,
                               pa,
                               num_part,
                               hora_mon,
                               fecha_mon,
                               coment,
                               cx_eventos,
                               cuenta_mst,
                               id_hst,
                               cx_eventos,
                               fecha_h,
                               hora_h,
                               fecha_h,
                               hora_h,
                               fecha_mon,
                               hora_mon,
                               cent_cost}
                For Each valor As Object In valores
                    ' Concatenating with "" turns Nothing into an empty string, so every value is
                    ' bound as text. The database then converts it for the TIME column hora; an
                    ' empty hora_h goes there as NULL, since the column refuses empty text.
                    Dim texto As String = CStr(valor & "")
                    cmd_hist.Parameters.Append(cmd_hist.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_hist.Execute()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_id - Graba Registro Hst - " & " " & id_cuenta & " - " & nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & pa)
            End Try
            ' This close only runs on the success path; the outer Catch handles the connection
            ' when something fails earlier.
            cx_hist.Close()
            cx_hist = Nothing
        Catch ex As Exception
            Err.Clear()
            If rs101.State > 0 Then rs101.Close()
            If Not cx_hist Is Nothing Then
                ' A State of 0 is adStateClosed, so Close is only called on a connection that is
                ' not already closed.
                If cx_hist.State > 0 Then
                    cx_hist.Close()
                End If
                cx_hist = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - hist_dat_id - " & " " & id_cuenta & " - " & nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & prioridad & " descrip: " & pa)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message())
            ' If the failure came after the account id was replaced, the retry receives the value
            ' returned by val_cuenta_id rather than the original one.
            Try
                re_hist_dat_id(id_cuenta, num_part, cod, des, id, pa, nom, prioridad, fecha_d, hora_d, coment, cuenta_mst, id_hst)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.1 - hist_dat_id - re_hist_dat_id - " & id_cuenta & " - " & hora_d & " - " & fecha_d)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds the quoted table name from the account. For example, 1234 gives `t_1234historia`.
    ''' Doubling each backtick keeps a name that contains one as a single quoted identifier, and
    ''' Nothing gives `t_historia`.
    ''' </summary>
    Private Function tabla_hist(ByVal cuenta As Object) As String
        Return "`t_" & CStr(cuenta & "").Replace("`", "``") & "historia`"
    End Function


End Module
