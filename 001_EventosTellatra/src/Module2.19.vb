Imports System.Linq
Imports System.Drawing.Text
Imports System.Data
Imports System.Data.Odbc


Partial Module Module2


    ''' <summary>
    ''' Stores one alarm event, passed as a 13-element object array, as a row in a per-account
    ''' history table inside the hst_Tellatra database, creating the database, the table and any
    ''' missing columns on the way. The event date and time are converted first, then the database
    ''' is found or created over base_ver, and the table is prepared over dblogs. The cost centre is
    ''' read from the cliente table over dbs, and the row is inserted with parameters. A failure in
    ''' a single step is logged and the remaining steps still run. A failure outside those steps
    ''' closes dblogs, logs the error and hands the event to re_hist_dat_id for retry.
    ''' </summary>
    Private Sub hist_dat_id_m0(ByVal ParamArray array_id_m0() As Object)

        ' Array positions are fixed by the caller: 0 is the account, 12 the line, and every
        ' element stays typed as Object until it is turned into text for the insert.
        Dim cuenta_nombre = array_id_m0(0)
        Dim num_part = array_id_m0(1)
        Dim codigo = array_id_m0(2)
        Dim array = array_id_m0(3)
        Dim Prioridad = array_id_m0(4)
        Dim Descripcion = array_id_m0(5)
        Dim Particion_ev = array_id_m0(6)
        Dim tipo = array_id_m0(7)
        Dim Fecha = array_id_m0(8)
        Dim Hora = array_id_m0(9)
        Dim Comentario = array_id_m0(10)
        Dim Receptor = array_id_m0(11)
        Dim linea = array_id_m0(12)

        ' These start empty so that a failed conversion still lets the event be stored, with blank
        ' date and time columns.
        Dim fecha_ent = ""
        Dim hora_ent = ""

        Try
            ' fecha_ent comes from element 9 and hora_ent from element 8 parsed as a date-time. If
            ' parsing fails after fecha_format succeeds, fecha_ent keeps its value and hora_ent
            ' stays empty.
            fecha_ent = fecha_format(Hora)
            hora_ent = Format(DateTime.Parse(Fecha), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0.0 - hist_dat_id_m0 - Convierte fecha y hora - " & Hora & " - " & Fecha)
        End Try

        Dim dblogs As New ADODB.Connection
        Dim rs_dbsbase As New ADODB.Recordset

        Try
            ' hist_cuenta receives the account name as it arrived, before val_cuenta_id replaces
            ' it on the next line.
            hist_cuenta(fecha_ent, hora_ent, cuenta_nombre, Particion_ev, tipo, num_part, codigo, array, Descripcion)

            ' From here on the replaced value names the table, for example account 1234 gives
            ' t_1234historia, and it is also the value handed to the retry.
            cuenta_nombre = val_cuenta_id(cuenta_nombre)
            Dim bas As String = "hst_Tellatra"

            ' The schema name is matched against the schemata catalog over base_ver, and EOF means
            ' the database does not exist yet.
            rs_dbsbase.Open("select schema_name from schemata WHERE schema_name = '" & bas & "'", base_ver)

            If rs_dbsbase.EOF = True Then
                If crear_basdat(base_ver, bas) = True Then
                    ' The Boolean results of carga_db are not acted on in either branch, so later
                    ' statements run whether or not dblogs was opened.
                    If carga_db(dblogs, bas) = True Then
                    Else
                    End If
                Else
                End If
            Else
                carga_db(dblogs, bas)
            End If

            rs_dbsbase.Close()

            Try

                ' The account value is concatenated into the table name, while id serial gives
                ' each row its own key.
                dblogs.Execute("CREATE TABLE if not exists t_" & cuenta_nombre & "historia " _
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
                ' A failure here is logged but does not stop the ALTER statements or the insert
                ' that follow.
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - Crear tabla -  " & cuenta_nombre & " - " & Particion_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & Descripcion)
            End Try

            Try
                ' Each ALTER adds one column that a table may lack if it was created with fewer
                ' columns. Any failure, such as the column already existing, is discarded without
                ' logging, so these blocks can run on every event.
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                dblogs.Execute("alter table t_" & cuenta_nombre & "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim Fecha_mon_h As String = ""

            ' The same text fills both the opr and clacificar columns, built from the module
            ' values fecha_mon and hora_mon with a suffix chosen by idioma.
            If idioma = "English" Then
                Fecha_mon_h = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                Fecha_mon_h = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If

            ' The value stays empty when the account has no cliente row or the lookup fails, and
            ' the insert then stores an empty cost centre.
            Dim centro_costos = ""

            Try
                Dim cmd_centro_costos As New ADODB.Command
                ' This lookup runs over dbs, not dblogs, because the cliente table is read from
                ' that connection.
                cmd_centro_costos.ActiveConnection = dbs
                cmd_centro_costos.CommandType = ADODB.CommandTypeEnum.adCmdText
                cmd_centro_costos.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                Dim texto_cuenta As String = "" & cuenta_nombre
                ' Math.Max keeps the declared parameter size at least 1, so an empty account value
                ' still gets a positive size.
                cmd_centro_costos.Parameters.Append(cmd_centro_costos.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_cuenta)), texto_cuenta))

                Dim rs_centro_costos As New ADODB.Recordset
                rs_centro_costos.Open(cmd_centro_costos, ,
         ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Only the first matching cliente row is read.
                If rs_centro_costos.EOF = True Then
                Else
                    centro_costos = rs_centro_costos("cent_cost").Value.ToString
                End If

                rs_centro_costos.Close()
                rs_centro_costos = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - Centro Costos -  " & cuenta_nombre & " - " & Particion_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & Descripcion)
            End Try

            Try
                Dim cmd_hist As New ADODB.Command
                cmd_hist.ActiveConnection = dblogs
                cmd_hist.CommandType = ADODB.CommandTypeEnum.adCmdText
                ' The 24 placeholders bind by position to the 24 entries of valores_hist below, so
                ' a column added here needs its value at the same position there.
                cmd_hist.CommandText = "insert into t_" & cuenta_nombre & "historia " _
                               & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," _
                               & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos)" _
                               & " VALUES " _
                               & "(?,?,?,?,?,?,?,?,?,?,?,?," _
                               & "?,?,?,?,?,?,?,?,?,?,?,?)"

                ' Several values are reused: fecha_ent and hora_ent also fill the organizacion and
                ' recepcion columns, and fecha_mon and hora_mon fill fecha_d, hora_d and the
                ' despacho columns. Particion_ev goes into nombre, tipo into particion and element
                ' 3 into tipo.
                Dim valores_hist() As Object = {cuenta_nombre, fecha_ent, Prioridad, If(hora_ent = "", CObj(DBNull.Value), hora_ent), Particion_ev, tipo, array, codigo, Descripcion, num_part, hora_mon, fecha_mon, Comentario, Fecha_mon_h, Receptor, linea, Fecha_mon_h, fecha_ent, hora_ent, fecha_ent, hora_ent, fecha_mon, hora_mon, centro_costos}
                For Each valor_hist In valores_hist
                    ' Concatenating with an empty string turns Nothing into an empty string, and
                    ' every value is then sent as adVarChar. DBNull, an empty hora_ent, is sent as
                    ' NULL, since the TIME column hora refuses empty text.
                    Dim texto_hist As String = "" & valor_hist
                    cmd_hist.Parameters.Append(cmd_hist.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_hist)), If(TypeOf valor_hist Is DBNull, valor_hist, texto_hist)))
                Next

                cmd_hist.Execute()

            Catch ex As Exception
                Err.Clear()
                ' The insert failure is only logged, with no retry, because this inner catch
                ' handles it before the outer handler can.
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - Graba Registro Hst -  " & cuenta_nombre & " - " & Particion_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & Descripcion)
            End Try

            ' dblogs is closed here only when no exception reached the outer handler, which does
            ' its own closing.
            dblogs.Close()
            dblogs = Nothing

        Catch ex As Exception
            Err.Clear()
            If rs_dbsbase.State > 0 Then rs_dbsbase.Close()
            If dblogs IsNot Nothing Then
                ' State above zero means the connection is open, so Close is called only then and
                ' never on a connection that failed to open.
                If dblogs.State > 0 Then
                    dblogs.Close()
                End If
                dblogs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 -  " & cuenta_nombre & " - " & Particion_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipo & " descrip: " & Descripcion)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)

            ' The retry receives the raw date and time and the current account value, which is the
            ' val_cuenta_id result whenever the failure came after that call.
            Try
                re_hist_dat_id(cuenta_nombre, num_part, codigo, array, Prioridad, Descripcion, Particion_ev, tipo, Fecha, Hora, Comentario, Receptor, linea)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.0 - hist_dat_id_m0 - re_hist_dat_id - " & cuenta_nombre & " - " & Hora & " - " & Fecha)
            End Try

            Exit Sub

        End Try
    End Sub

End Module
