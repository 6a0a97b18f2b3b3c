Imports ADODB
Imports System.ServiceProcess
Imports System.Configuration.Install
Partial Module Module2_4
    ''' <summary>
    ''' Records one alarm event in the account's history table. The steps run in this order: convert
    ''' the date and time, call hist_cuenta, make sure the database, table and columns exist, read
    ''' the cost centre, then insert. A failure that no inner handler catches is logged and passed
    ''' to re_hist_dat_id.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        ' array_id needs at least 13 elements in this fixed order, from the account at index 0 to
        ' the receptor at index 12. These reads sit outside any Try, so a shorter array raises
        ' straight to the caller.
        Dim cuenta_id As Object = array_id(0)
        Dim tmp_num_particion As Object = array_id(1)
        Dim tmp_codigo_stand As Object = array_id(2)
        Dim tmp_codigo As Object = array_id(3)
        Dim tmp_num_zon As Object = array_id(4)
        Dim tmp_descrip As Object = array_id(5)
        Dim tmp_nombre_alarm As Object = array_id(6)
        Dim tmp_particion_alarm As Object = array_id(7)
        Dim tmp_hora_d As Object = array_id(8)
        Dim tmp_fecha_d As Object = array_id(9)
        Dim tmp_opr As Object = array_id(10)
        Dim tmp_comentario As Object = array_id(11)
        Dim tmp_receptor As Object = array_id(12)
        ' Both stay empty if conversion fails, and the row is still written, with empty date and
        ' time values.
        Dim fecha_conv As String = ""
        Dim hora_conv As String = ""
        Try
            fecha_conv = fecha_format(tmp_fecha_d)
            ' DateTime.Parse follows the current culture, so "7:05:09 PM" becomes "19:05:09". If
            ' fecha_format throws, this line is skipped and hora_conv stays empty too.
            hora_conv = Format(DateTime.Parse(tmp_hora_d), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4.0 - hist_dat_id - Convierte fecha y hora - " & tmp_fecha_d & " - " & tmp_hora_d)
        End Try
        ' Declared before the Try so the outer Catch can still close it when a later step fails.
        Dim db As New ADODB.Connection
        Dim rs6 As New Recordset
        Try
            ' hist_cuenta gets the account value exactly as received, before val_cuenta_id
            ' normalises it.
            hist_cuenta(fecha_conv, hora_conv, cuenta_id, tmp_nombre_alarm, tmp_particion_alarm, tmp_num_particion, tmp_codigo_stand, tmp_codigo, tmp_descrip)
            cuenta_id = val_cuenta_id(cuenta_id)
            ' Backticks in the account are doubled so the name stays a single quoted identifier;
            ' account 1234 gives `t_1234historia`.
            Dim tabla_hist As String = "`t_" & Convert.ToString(cuenta_id).Replace("`", "``") & "historia`"
            Dim basname As String = "hst_Tellatra"
            ' Looks up the history database by name through base_ver; EOF means it does not exist
            ' yet.
            rs6.Open("select schema_name from schemata WHERE schema_name = '" & basname & "'", base_ver)
            If rs6.EOF Then
                ' db is opened only if creating the database succeeds; the result of carga_db is
                ' not acted on.
                If crear_basdat(base_ver, basname) Then
                    If carga_db(db, basname) Then
                    End If
                End If
            Else
                ' The database already exists, so only the connection is opened; the return value
                ' is ignored.
                carga_db(db, basname)
            End If
            rs6.Close()
            Try
                ' IF NOT EXISTS leaves existing tables untouched, so this runs on every event. A
                ' failure is logged and processing continues with the column additions. The id
                ' serial column gives each row its own increasing key.
                db.Execute("CREATE TABLE if not exists " & tabla_hist & " " & _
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
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_id - Crear tabla -  " & cuenta_id & " - " & tmp_nombre_alarm & " num_part: " & tmp_num_particion & " codigo: " & tmp_codigo_stand & " particion:" & tmp_particion_alarm & " descrip: " & tmp_descrip)
            End Try
            Try
                ' Each ALTER adds a column that older tables may lack. When the column already
                ' exists the statement fails and the error is discarded, so every statement runs
                ' on every event and their order does not matter.
                db.Execute("alter table " & tabla_hist & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                db.Execute("alter table " & tabla_hist & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Dim comm As String = ""
            ' Any idioma value other than "English" selects the Spanish label. The same comm text
            ' fills two of the inserted columns.
            If idioma = "English" Then
                comm = fecha_mon & " - " & hora_mon & " - Automatic Control System"
            Else
                comm = fecha_mon & " - " & hora_mon & " - Control Automático del Sistema"
            End If
            Dim centrocostos As String = ""
            Try
                Dim rs1 As New Recordset
                Dim cmd1 As New ADODB.Command
                ' The cost centre is read from the cliente table over dbs, a connection separate
                ' from db.
                cmd1.ActiveConnection = dbs
                cmd1.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                ' DBNull becomes an empty string. Math.Max keeps the declared parameter size at
                ' least 1 when the text is empty.
                Dim cuenta_txt As String = If(IsDBNull(cuenta_id), "", CStr(cuenta_id))
                cmd1.Parameters.Append(cmd1.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(cuenta_txt.Length, 1), cuenta_txt))
                rs1.Open(cmd1, , CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' When no client row matches, centrocostos stays empty. Only the first row is
                ' read, and a DBNull cent_cost becomes an empty string through ToString.
                If rs1.EOF = False Then
                    centrocostos = rs1.Fields("cent_cost").Value.ToString()
                End If
                rs1.Close()
                rs1 = Nothing
            Catch ex As Exception
                Err.Clear()
                ' A lookup failure is only logged; the insert still runs, with an empty cost
                ' centre.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_id - Centro Costos -  " & cuenta_id & " - " & tmp_nombre_alarm & " num_part: " & tmp_num_particion & " codigo: " & tmp_codigo_stand & " particion:" & tmp_particion_alarm & " descrip: " & tmp_descrip)
            End Try
            Try
                ' Values bind to the placeholders by position, so these 24 entries must stay in
                ' the same order as the 24 columns. For example, the third value, tmp_num_zon,
                ' lands in prioridad, and the last, centrocostos, lands in centro_costos.
                Dim valores As Object() = {cuenta_id, fecha_conv, tmp_num_zon, If(hora_conv = "", CObj(DBNull.Value), hora_conv), tmp_nombre_alarm, tmp_particion_alarm, tmp_codigo, tmp_codigo_stand, tmp_descrip, tmp_num_particion, hora_mon, fecha_mon, tmp_opr, comm, tmp_comentario, tmp_receptor, comm, fecha_conv, hora_conv, fecha_conv, hora_conv, fecha_mon, hora_mon, centrocostos}
                Dim cmd As New ADODB.Command
                cmd.ActiveConnection = db
                cmd.CommandText = "insert into " & tabla_hist & " " & _
                          "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & _
                          "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" & _
                          "?,?,?,?,?,?," & _
                          "?,?,?,?,?,?," & _
                          "?,?,?,?,?,?," & _
                          "?,?,?,?,?,?)"
                For Each valor As Object In valores
                    ' Every value is sent as text and left to the server to convert. For example,
                    ' hora_conv "19:05:09" goes into the TIME column hora. An empty hora_conv is
                    ' sent as NULL (DBNull), since that column refuses empty text.
                    Dim texto As String = If(IsDBNull(valor), "", CStr(valor))
                    cmd.Parameters.Append(cmd.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), If(IsDBNull(valor), valor, texto)))
                Next
                ' The command text is run as a plain SQL statement.
                cmd.Execute(, , CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                ' An insert failure is handled here, not by the outer Catch. It is logged but
                ' never passed to re_hist_dat_id.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Hist_dat_id - Graba Registro Hst -  " & cuenta_id & " - " & tmp_nombre_alarm & " num_part: " & tmp_num_particion & " codigo: " & tmp_codigo_stand & " particion:" & tmp_particion_alarm & " descrip: " & tmp_descrip)
            End Try
            db.Close()
            db = Nothing
        Catch ex As Exception
            ' Reached by failures no inner handler catches, such as the schemata query, creating
            ' or opening the database, or closing db.
            Err.Clear()
            If rs6.State > 0 Then rs6.Close()
            If (Not db Is Nothing) Then
                ' A State above zero means the connection is open, so Close is called only on an
                ' open connection.
                If (db.State > 0) Then
                    db.Close()
                End If
                db = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - hist_dat_id -  " & cuenta_id & " - " & tmp_nombre_alarm & " num_part: " & tmp_num_particion & " codigo: " & tmp_codigo_stand & " particion:" & tmp_particion_alarm & " descrip: " & tmp_descrip)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)
            ' If the failure came after val_cuenta_id, the normalised account is passed on; every
            ' other value is the raw event data. CInt and CDate throw if the zone, time or date
            ' cannot be converted; that failure is logged here and not passed to the caller.
            Try
                re_hist_dat_id(cuenta_id, tmp_num_particion, tmp_codigo_stand, tmp_codigo, CInt(tmp_num_zon), tmp_descrip, tmp_nombre_alarm, tmp_particion_alarm, CDate(tmp_hora_d), CDate(tmp_fecha_d), tmp_opr, tmp_comentario, tmp_receptor)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.4 - hist_dat_id - re_hist_dat_id - " & cuenta_id & " - " & tmp_fecha_d & " - " & tmp_hora_d)
            End Try
        End Try
    End Sub
End Module
