' Writes one event into a per-account history table, creating the database, the table and any
' missing columns first, so the insert works against old or new installs. The date and time are
' normalised, the account value is passed to hist_cuenta and then replaced by val_cuenta_id, the
' cost center is looked up in cliente through dbs, and the row is inserted through a parameterised
' command on its own connection. Each step has its own Try, so most failures are logged and the
' next step still runs. A failure outside those inner blocks closes what is open, logs it, writes
' to the event log and hands the raw values to re_hist_dat_id.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Module Module2_9
    ''' <summary>
    ''' Stores one event in the per-account table t_&lt;account&gt;historia of database
    ''' hst_Tellatra. array_id must hold at least 13 items, in the order read below.
    ''' </summary>
    Private Sub hist_dat_id(ByVal array_id As Object())
        Dim fecha_str As String
        Dim hora_str As String
        Dim Connection1_m As Connection
        Dim used_account As Object
        Dim num_part As Object
        Dim codigo As Object
        Dim tipo As Object
        Dim prioridad As Object
        Dim descripcion As Object
        Dim nombre As Object
        Dim particion As Object
        Dim hora As Object
        Dim fecha As Object
        Dim comentario As Object
        Dim receptor As Object
        Dim linea As Object
        Dim sql_check_base As String
        Dim rsc As Recordset

        used_account = array_id(0)
        num_part = array_id(1)
        codigo = array_id(2)
        tipo = array_id(3)
        prioridad = array_id(4)
        descripcion = array_id(5)
        nombre = array_id(6)
        particion = array_id(7)
        hora = array_id(8) 'hora (original del server)
        fecha = array_id(9)
        comentario = array_id(10)
        receptor = array_id(11)
        linea = array_id(12)
        ' These empty defaults stand when parsing below fails. If fecha_format throws, hora_str
        ' also stays empty, because the second line is never reached. An empty hora_str is later
        ' sent as NULL, while an empty fecha_str is stored as empty text.
        fecha_str = ""
        hora_str = ""
        Try
            fecha_str = fecha_format(fecha)
            ' DateTime.Parse reads hora under the current culture and the format gives a 24-hour
            ' clock, e.g. "7:05:09 PM" becomes "19:05:09", which is the form the TIME column hora
            ' takes.
            hora_str = Format(DateTime.Parse(hora), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            ' The error is logged with the raw fecha and hora, and the method goes on with
            ' whatever strings were set.
            errors_log(ex.Message, "Servicio Eventos - Module2.9.0 - hist_dat_id - Convierte fecha y hora - " & fecha & " - " & hora)
        End Try

        ' The connection is not opened here. The Execute calls below rely on carga_db having been
        ' given it first.
        Connection1_m = New Connection
        'graba historia
        Try
            ' hist_cuenta receives the account as it arrived. After the next line every table
            ' name, lookup and insert uses the value returned by val_cuenta_id.
            Call hist_cuenta(fecha_str, hora_str, used_account, nombre, particion, num_part, codigo, tipo, descripcion)
            used_account = val_cuenta_id(used_account)
            'verifica que exista historia, sino la crea
            Dim sqldb As String = "hst_Tellatra" 'BD - historia particiones
            ' The schema name is a constant, so concatenating it is fixed text. No row (EOF) means
            ' the database is missing.
            sql_check_base = "select schema_name from schemata WHERE schema_name = '" & sqldb & "'"
            rsc = New Recordset
            rsc.Open(sql_check_base, base_ver)
            If rsc.EOF Then
                'si no existe la crea
                If crear_basdat(base_ver, sqldb) Then
                    ' carga_db runs only when crear_basdat returns True, and its own result is
                    ' ignored. If creation fails, the later statements run on the connection as it
                    ' is and log their errors.
                    If carga_db(Connection1_m, sqldb) Then
                    End If
                End If
            Else
                carga_db(Connection1_m, sqldb)
            End If
            rsc.Close()
            Try
                ' "if not exists" makes this a no-op on later calls. The table name is built by
                ' concatenating used_account, so that value must form a valid identifier.
                Connection1_m.Execute("CREATE TABLE if not exists t_" & used_account & "historia " & _
                 "(fecha  VARCHAR(255)  NULL," + _
                 "hora  TIME  NULL," + _
                 "fecha_d  VARCHAR(255)   NULL," + _
                 "fecha_organizacion  VARCHAR(25)  NULL," + _
                 "hora_organizacion  VARCHAR(25)  NULL," + _
                 "fecha_recepcion  VARCHAR(25)  NULL," + _
                 "hora_recepcion  VARCHAR(25)  NULL," + _
                 "fecha_despacho  VARCHAR(25)  NULL," + _
                 "hora_despacho  VARCHAR(25)  NULL," + _
                 "hora_apertura1  VARCHAR(25)  NULL," + _
                 "hora_apertura2  VARCHAR(25)  NULL," + _
                 "hora_cierre1  VARCHAR(25)  NULL," + _
                 "hora_cierre2  VARCHAR(25)  NULL," + _
                 "centro_costos  VARCHAR(25)  NULL," + _
                 "hora_d  TIME   NULL," + _
                 "nombre  VARCHAR(255)  NULL," + _
                 "particion  VARCHAR(255)  NULL," + _
                 "tipo  VARCHAR(255)  NULL," + _
                 "codigo VARCHAR(255)  NULL," + _
                 "descripcion  VARCHAR(1000)  NULL," + _
                 "comentario  text  NULL," + _
                 "num_part  VARCHAR(255)  NULL," + _
                 "cuenta_mst  VARCHAR(255)  NULL," + _
                 "prioridad  VARCHAR(255)  NULL," + _
                 "receptor  VARCHAR(5)  NULL," + _
                 "linea VARCHAR(5)  NULL," + _
                 "clacificar  VARCHAR(255)  NULL, " + _
                 "opr  VARCHAR(255)  NULL, " + _
                 "id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_id - Crear tabla -  " & used_account & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try
            Try
                ' Each ALTER adds a column that tables made by older versions of the CREATE may
                ' lack. On a table that already has the column the statement fails, and the error
                ' is dropped on purpose. Every ALTER runs on every call, each in its own Try so
                ' one failure does not skip the rest.
                Connection1_m.Execute("alter table t_" & used_account & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                Connection1_m.Execute("alter table t_" & used_account & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim textos_adjuntos As String = ""
            ' Any idioma other than "English" gives the Spanish label. The text stamps the monitor
            ' date and time from Module1 and is stored in both opr and clacificar.
            If idioma = "English" Then
                textos_adjuntos = Module1.fecha_mon & " - " & Module1.hora_mon & " - " & "Automatic Control System"
            Else
                textos_adjuntos = Module1.fecha_mon & " - " & Module1.hora_mon & " - " & "Control Automático del Sistema"
            End If
            'centros de costo
            Dim centro_costos__ As String
            ' This stays empty when cliente has no row for the account or the lookup fails, so the
            ' insert still goes ahead with an empty centro_costos.
            centro_costos__ = ""
            Try
                Dim rsc2 As Recordset
                Dim cmd_cc As New Command
                ' Concatenating with "" turns a Nothing account into "", so the parameter below
                ' always gets a string.
                Dim cuenta_cc As String = "" & used_account
                cmd_cc.ActiveConnection = dbs
                cmd_cc.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                ' Size is clamped to at least 1, so an empty account still gets a positive
                ' parameter size.
                cmd_cc.Parameters.Append(cmd_cc.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(cuenta_cc), 1), cuenta_cc))
                rsc2 = New Recordset
                rsc2.Open(cmd_cc, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rsc2.EOF Then
                    ' Only the first matching row is read. A DBNull cent_cost becomes "" through
                    ' ToString.
                    centro_costos__ = rsc2.Fields("cent_cost").Value.ToString()
                End If
                rsc2.Close()
                rsc2 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_id - Centro Costos -  " & used_account & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try

            Try
                Dim cmd_hst As New Command
                ' There are 24 values for the 24 columns and 24 placeholders, bound by position.
                ' fecha_mon and hora_mon fill fecha_d and hora_d. The event's own date and time
                ' fill both the organizacion and recepcion pairs, and the despacho pair gets the
                ' monitor time again. Reorder this array and the column list together.
                Dim valores_hst As Object() = {used_account, fecha_str, prioridad, If(hora_str = "", CObj(DBNull.Value), hora_str), nombre, particion, tipo, codigo, descripcion, num_part, hora_mon, fecha_mon, comentario, textos_adjuntos, receptor, linea, textos_adjuntos, fecha_str, hora_str, fecha_str, hora_str, fecha_mon, hora_mon, centro_costos__}
                cmd_hst.ActiveConnection = Connection1_m
                cmd_hst.CommandText = "insert into t_" & used_account & "historia " & _
                            "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                            "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" & _
                            "?,?,?,?,?,?,?,?,?,?,?,?," & _
                            "?,?,?,?,?,?,?,?,?,?,?,?)"
                For Each valor_hst As Object In valores_hst
                    ' Every value goes as text, and Nothing becomes "". Only DBNull, an empty
                    ' hora_str, is sent as NULL, since the TIME column hora refuses empty text.
                    Dim texto_hst As String = "" & valor_hst
                    ' For DBNull, texto_hst is "", so Size becomes 1 while the value sent is NULL.
                    cmd_hst.Parameters.Append(cmd_hst.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(texto_hst), 1), If(TypeOf valor_hst Is DBNull, valor_hst, texto_hst)))
                Next
                ' adCmdText makes ADO treat the text as SQL with positional ? markers.
                cmd_hst.Execute(, , CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                ' A failed insert is only logged. The connection is still closed below and the
                ' retry path is not taken.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - Hist_dat_id - Graba Registro Hst -  " & used_account & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try

            ' This line is reached even after failures in the inner blocks, since each of them
            ' catches its own exception.
            Connection1_m.Close()
            Connection1_m = Nothing
        Catch ex As Exception
            Err.Clear()
            ' State above zero means still open. rsc can be left open when an exception falls
            ' between its Open and its Close.
            If rsc IsNot Nothing AndAlso rsc.State > 0 Then rsc.Close()
            If Not Connection1_m Is Nothing Then
                If Connection1_m.State > 0 Then
                    Connection1_m.Close()
                End If
                Connection1_m = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - hist_dat_id -  " & used_account & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)

            'escribe evento informativo HIST_DAT
            eventlog_control.WriteEntry("HIST_DAT - " + ex.Message)
            Try
                ' The retry gets the original field values. used_account is the val_cuenta_id
                ' result if that replacement had already happened before the failure.
                re_hist_dat_id(used_account, num_part, codigo, tipo, prioridad, descripcion, nombre, particion, hora, fecha, comentario, receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                ' Failures of the retry are logged rather than propagated.
                errors_log(ex_re.Message, "Servicio Eventos - Module2.9 - hist_dat_id - re_hist_dat_id - " & used_account & " - " & fecha & " - " & hora)
            End Try
        End Try
    End Sub
End Module
