' Writes one event record into a history table for each cuenta, kept in the hst_Tellatra schema.
' hist_dat_id unpacks a 13-item array, formats the event date and time, and passes the event to
' hist_cuenta. It then makes sure the schema exists, opens conn through carga_db, and creates or
' extends the table t_<cuenta>historia. Next it looks up the client's cost centre and inserts the
' row with positional parameters, using tabla_hist_id for the table name in every statement.
' Errors in single statements are logged or ignored and the method goes on; an error outside them
' closes conn, logs it and hands the event to re_hist_dat_id.
Imports ADODB

Imports System.Math
Imports System.Reflection
Imports System


Partial Module Module2_1


    
    ''' <summary>
    ''' Builds a backtick-quoted identifier t_&lt;cuenta&gt;historia and doubles any backtick inside
    ''' cuenta so the quote cannot be closed early; for example, cuenta 12`3 gives
    ''' `t_12``3historia`.
    ''' </summary>
    Private Function tabla_hist_id(cuenta As Object) As String
        Return "`t_" & Convert.ToString(cuenta).Replace("`", "``") & "historia`"
    End Function

    ''' <summary>
    ''' array_id must hold at least 13 items in the fixed order read below. A shorter array throws
    ''' before any Try block, so the exception goes to the caller.
    ''' </summary>
    Private Sub hist_dat_id(array_id As Object())
        Dim cuenta_ As Object = array_id(0)
        Dim num_part_ As Object = array_id(1)
        Dim codigo_ As Object = array_id(2)
        Dim id_ As Object = array_id(3)
        Dim particion_num_ As Object = array_id(4)
        Dim descip_ As Object = array_id(5)
        Dim par_ As Object = array_id(6)
        Dim tipo_ As Object = array_id(7)
        Dim hora_d_ As Object = array_id(8)
        Dim fecha_d_ As Object = array_id(9)
        Dim comentario_ As Object = array_id(10)
        Dim receptor_ As Object = array_id(11)
        Dim linea_ As Object = array_id(12)

        Dim fecha_hist_dat As String = ""
        Dim hora_hist_dat As String = ""


        ' If a conversion fails, the value not yet set stays empty and processing continues. The
        ' row is then written with empty date text, and hora is sent as NULL.
        Try
            fecha_hist_dat = fecha_format(fecha_d_)
            hora_hist_dat = Format(DateTime.Parse(hora_d_), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1.0 - hist_dat_id - Convierte fecha y hora - " & fecha_d_ & " - " & hora_d_)
        End Try
        Dim conn As New ADODB.Connection
        Try
            ' hist_cuenta gets the event before cuenta_ is replaced by the result of
            ' val_cuenta_id. That new value is used for the table name, the cliente lookup and
            ' cuenta_mst.
            hist_cuenta(fecha_hist_dat, hora_hist_dat, cuenta_, par_, tipo_, num_part_, codigo_, id_, descip_)
            cuenta_ = val_cuenta_id(cuenta_)

            Dim schema_name As String = "hst_Tellatra"
            Dim rs11 As New ADODB.RecordsetClass
            ' When the schema is missing, conn is opened only if crear_basdat returns True.
            ' Otherwise conn stays unopened, and the statements below fail inside their own Try
            ' blocks.
            rs11.Open("select schema_name from schemata WHERE schema_name = '" & schema_name & "'", base_ver)
            Try
                If (rs11.EOF = True) Then
                    If (crear_basdat(base_ver, schema_name)) Then
                        carga_db(conn, schema_name)
                    End If
                Else
                    carga_db(conn, schema_name)
                End If
            Finally
                ' Closes rs11 even when crear_basdat or carga_db throws.
                rs11.Close()
            End Try

            Try
                ' IF NOT EXISTS leaves an existing table as it is, so older tables that lack newer
                ' columns need the ALTER statements that follow. The id serial column numbers each
                ' row.
                conn.Execute("CREATE TABLE if not exists " & tabla_hist_id(cuenta_) & " " &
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
                        "opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_id - Crear tabla -  " & cuenta_ & " - " & par_ & " num_part: " & num_part_ & " codigo: " & codigo_ & " particion:" & tipo_ & " descrip: " & descip_)
            End Try

            Try
                ' Each ALTER adds one column that an older table may lack. On a table that already
                ' has the column, the error is dropped silently. Each ALTER has its own Try, so
                ' one failure does not skip the rest.
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            ' The hora_apertura and hora_cierre columns are added here, but the insert below sets
            ' neither of them, so they stay NULL.
            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                conn.Execute("alter table " & tabla_hist_id(cuenta_) & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try


            ' This text fills both opr and clacificar. Its language follows idioma, and its
            ' timestamp comes from fecha_mon and hora_mon, not from the event.
            Dim comentario_eve1 As String = ""
            If (idioma = "English") Then
                comentario_eve1 = (fecha_mon & " - " & hora_mon & " - " & "Automatic Control System")
            Else
                comentario_eve1 = (fecha_mon & " - " & hora_mon & " - " & "Control Automático del Sistema")
            End If

            Dim cent_cost As String = ""
            Try
                Dim rs15 As New ADODB.Recordset
                ' Backslashes are doubled before quotes are doubled, so the cuenta value cannot
                ' end the string literal. With no matching cliente row, cent_cost stays empty; a
                ' lookup error is logged and the insert still runs.
                rs15.Open("select cuenta,cent_cost from cliente where cuenta = '" & Replace(Replace(CStr(cuenta_), "\", "\\"), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs15.EOF = False Then
                    cent_cost = (rs15.Fields("cent_cost").Value).ToString()
                End If
                rs15.Close()
                rs15 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_id - Centro Costos -  " & cuenta_ & " - " & par_ & " num_part: " & num_part_ & " codigo: " & codigo_ & " particion:" & tipo_ & " descrip: " & descip_)
            End Try

            Try
                Dim cmd_hst As New ADODB.Command
                cmd_hst.ActiveConnection = conn
                ' The 24 column names and the 24 values below are paired only by position, so
                ' adding, removing or moving a column means changing both lists. As paired, nombre
                ' takes par_, particion takes tipo_, tipo takes id_ and prioridad takes
                ' particion_num_.
                cmd_hst.CommandText = "insert into " & tabla_hist_id(cuenta_) & " " & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' The event's formatted date and time fill fecha, hora, fecha_organizacion,
                ' hora_organizacion, fecha_recepcion and hora_recepcion. fecha_mon and hora_mon
                ' fill fecha_d, hora_d, fecha_despacho and hora_despacho.
                For Each valor_hst As Object In New Object() {cuenta_, fecha_hist_dat, particion_num_, If(hora_hist_dat = "", CObj(DBNull.Value), hora_hist_dat), par_, tipo_, id_, codigo_, descip_, num_part_, hora_mon, fecha_mon, comentario_, comentario_eve1, receptor_, linea_, comentario_eve1, fecha_hist_dat, hora_hist_dat, fecha_hist_dat, hora_hist_dat, fecha_mon, hora_mon, cent_cost}
                    Dim texto_hst As String = Convert.ToString(valor_hst)
                    ' Every value is sent as text. The size is at least 1 because ADO does not
                    ' accept size 0 for a variable-length parameter. A Nothing value becomes an
                    ' empty string; DBNull, an empty hora_hist_dat, is sent as NULL, since the TIME
                    ' column hora refuses empty text.
                    cmd_hst.Parameters.Append(cmd_hst.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto_hst.Length), If(TypeOf valor_hst Is DBNull, valor_hst, texto_hst)))
                Next
                ' A failed insert is only logged here. It never reaches the outer Catch, so
                ' re_hist_dat_id is not called for it.
                cmd_hst.Execute(, , CommandTypeEnum.adCmdText)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - Hist_dat_id - Graba Registro Hst -  " & cuenta_ & " - " & par_ & " num_part: " & num_part_ & " codigo: " & codigo_ & " particion:" & tipo_ & " descrip: " & descip_)
            End Try

            ' This closes conn on the normal path. The outer Catch checks State first, so it
            ' closes only a connection that is open.
            conn.Close()
            conn = Nothing
        Catch ex As Exception
            Err.Clear()
            If (conn IsNot Nothing) Then
                If (conn.State > ConnectionState.Closed) Then conn.Close()
                conn = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - hist_dat_id -  " & cuenta_ & " - " & par_ & " num_part: " & num_part_ & " codigo: " & codigo_ & " particion:" & tipo_ & " descrip: " & descip_)
            ' Besides errors_log, the failure is also written through eventlog_control.
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)

            ' cuenta_ may already hold the value from val_cuenta_id here. CInt and CDate can throw
            ' for input that cannot be converted; that failure is logged here.
            Try
                re_hist_dat_id(cuenta_, num_part_, codigo_, id_, CInt(particion_num_), descip_, par_, tipo_, CDate(hora_d_), CDate(fecha_d_), comentario_, receptor_, linea_)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.1 - hist_dat_id - re_hist_dat_id - " & cuenta_ & " - " & fecha_d_ & " - " & hora_d_)
            End Try

        End Try
    End Sub

End Module
