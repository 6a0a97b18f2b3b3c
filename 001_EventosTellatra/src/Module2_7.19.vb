Imports System
Imports System.IO.Ports
Imports ADODB


Partial Module Module2_7
    ''' <summary>
    ''' Writes one alarm event into the account's history table: it formats the event date and time,
    ''' makes sure the schema and table exist with every current column, looks up the client's cost
    ''' centre, and inserts the row. Failures in each single step are logged and the method moves
    ''' on, while any failure that reaches the outer handler closes the connection and passes the
    ''' event to re_hist_dat_id. The array must hold the thirteen values in the order read below.
    ''' </summary>
    Private Sub hist_dat_id(ByVal ParamArray array_id() As Object)
        Dim cuenta_mst = array_id(0)
        Dim num_part = array_id(1)
        Dim codigo = array_id(2)
        Dim tipo = array_id(3)
        Dim recepto = array_id(4)
        Dim descripcion = array_id(5)
        Dim nombre = array_id(6)
        Dim particion = array_id(7)
        Dim hora_dat = array_id(8)
        Dim fecha_dat = array_id(9)
        Dim comentario = array_id(10)
        Dim fecha_org = array_id(11)
        Dim hora_org = array_id(12)
        Dim d_fecha As String = ""
        Dim d_hora As String = ""

        Try
            ' If either conversion throws, the variable not yet assigned stays empty and the row
            ' is still written with that empty text. For example, a parsable "2:05 PM" becomes
            ' "14:05:00".
            d_fecha = fecha_format(fecha_dat)
            d_hora = Format(DateTime.Parse(hora_dat), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7.0 - hist_dat_id - Convierte fecha y hora - " & fecha_dat & " - " & hora_dat)
        End Try

        ' Declared outside the Try so the outer handler can still close it when a later step
        ' throws.
        Dim dbd As New ADODB.Connection
        Dim reg_hst As New ADODB.Recordset

        Try
            ' hist_cuenta gets the account as received. Only after this call is cuenta_mst
            ' replaced by val_cuenta_id's result, which names the table and is stored in the row.
            hist_cuenta(d_fecha, d_hora, cuenta_mst, nombre, particion, num_part, codigo, tipo, descripcion)
            cuenta_mst = val_cuenta_id(cuenta_mst)
            Dim tabla As String = nombre_tabla_hist(cuenta_mst)

            Dim hst As String = "hst_Tellatra"
            With reg_hst
                ' Queries the schemata table through base_ver. No row (EOF) means the history
                ' schema does not exist yet and must be created before the connection is opened on
                ' it.
                .Open("select schema_name from schemata" & " WHERE schema_name = '" & hst & "'", base_ver)
            End With

            If reg_hst.EOF = True Then
                ' carga_db runs only when the schema was created successfully. If creation fails,
                ' dbd is never opened.
                If crear_basdat(base_ver, hst) = True Then
                    If carga_db(dbd, hst) = True Then

                    End If
                End If
            Else
                ' With the schema already present, the connection is opened directly and its
                ' result is not checked.
                carga_db(dbd, hst)

            End If
            reg_hst.Close()

            Try
                With dbd
                    ' Builds the table with the full column set when it is missing. id is a MySQL
                    ' SERIAL, an auto-increment key that the insert never supplies. A failure here
                    ' is logged, but the method still goes on to the ALTERs and the insert.
                    .Execute("CREATE TABLE if not exists " & tabla & " " _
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
                             & "opr  VARCHAR(255)  NULL, " _
                             & "id serial)")
                End With
            Catch er As Exception
                Err.Clear()
                errors_log(er.Message, "Servicio Eventos - Module2.7 - Hist_dat_id - Crear tabla -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try

            Try
                With dbd
                    ' Each ALTER brings an older table up to the current layout. MySQL rejects
                    ' adding a column that already exists, so on an up-to-date table every one of
                    ' these throws and the error is silently cleared. Separate Try blocks let each
                    ' missing column be added on its own, whatever happens to the others.
                    .Execute("alter table " & tabla & " add clacificar varchar(255) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add fecha_organizacion varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_organizacion varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add fecha_recepcion varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_recepcion varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_apertura1 varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_despacho varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add fecha_despacho varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_apertura2 varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_cierre1 varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add hora_cierre2 varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Try
                With dbd
                    .Execute("alter table " & tabla & " add centro_costos varchar(25) null")
                End With
            Catch er As Exception
                Err.Clear()
            End Try

            Dim salida_1 = ""
            ' The same text fills both the opr and clacificar columns of the row.
            If idioma = "English" Then
                salida_1 = fecha_mon & " - " & hora_mon & " - " & "Automatic Control System"
            Else
                salida_1 = fecha_mon & " - " & hora_mon & " - " & "Control Automático del Sistema"
            End If

            ' Stays empty when the lookup fails or the client has no row, and the empty value is
            ' then written to centro_costos.
            Dim centro_cst = ""
            Try
                Dim b_r As New ADODB.Recordset
                Dim cmd_cst As New ADODB.Command
                ' The lookup runs on dbs, not on the history connection dbd.
                cmd_cst.ActiveConnection = dbs
                cmd_cst.CommandText = "select cuenta,cent_cost from cliente where cuenta = ?"
                ' Concatenating with "" turns Nothing into an empty string, so the parameter
                ' always gets text.
                Dim cuenta_txt As String = "" & cuenta_mst
                ' The size is at least 1 because ADO rejects a zero-length variable-length
                ' parameter. An empty account is sent as "" with size 1.
                cmd_cst.Parameters.Append(cmd_cst.CreateParameter("cuenta", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, cuenta_txt.Length), cuenta_txt))
                b_r.Open(cmd_cst, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not b_r.EOF Then
                    ' Only the first matching client row is read.
                    centro_cst = b_r("cent_cost").Value.ToString
                End If
                b_r.Close()
                b_r = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Hist_dat_id - Centro Costos -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try

            Try
                Dim cmd_hst As New ADODB.Command
                cmd_hst.ActiveConnection = dbd
                ' Uses 24 columns and 24 placeholders, written as four groups of six.
                cmd_hst.CommandText = "insert into " & tabla & " " _
                        & "(cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar," _
                        & "fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (" _
                        & "?,?,?,?,?,?," & "?,?,?,?,?,?," & "?,?,?,?,?,?," & "?,?,?,?,?,?)"
                ' Values bind to placeholders by position only, so this array's order must match
                ' the column list exactly. Adding or moving a column means editing both lists
                ' together.
                Dim valores() As Object = {cuenta_mst, d_fecha, recepto, If(d_hora = "", CObj(DBNull.Value), d_hora), nombre, particion, tipo,
                        codigo, descripcion, num_part, hora_mon, fecha_mon,
                        comentario, salida_1, fecha_org, hora_org, salida_1, d_fecha, d_hora,
                        d_fecha, d_hora, fecha_mon, hora_mon,
                        centro_cst}
                ' Every value goes in as varchar text built the same way as the account, including
                ' the TIME columns hora and hora_d, which MySQL converts when it stores the row.
                ' An empty d_hora goes as NULL (DBNull), since hora refuses empty text.
                For Each valor As Object In valores
                    Dim texto As String = "" & valor
                    ' Parameters have no names, so only the order in which they are appended
                    ' decides which column gets which value.
                    cmd_hst.Parameters.Append(cmd_hst.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), If(TypeOf valor Is DBNull, valor, texto)))
                Next
                cmd_hst.Execute(, , CommandTypeEnum.adCmdText)
            Catch er As Exception
                Err.Clear()
                errors_log(er.Message, "Servicio Eventos - Module2.7 - Hist_dat_id - Graba Registro Hst -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            End Try

            ' This Close runs only on the success path. The outer handler closes the connection on
            ' every other path.
            dbd.Close()
            dbd = Nothing

        Catch ex As Exception
            ' Reaches here only from steps without their own handler, such as hist_cuenta,
            ' val_cuenta_id, the schema check, carga_db or the final Close.
            Err.Clear()
            If reg_hst.State > 0 Then reg_hst.Close()
            If dbd IsNot Nothing Then
                ' A State above 0 means the connection is open, so Close is called only on an open
                ' connection.
                If dbd.State > 0 Then dbd.Close()
                dbd = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.7 - hist_dat_id -  " & cuenta_mst & " - " & nombre & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            eventlog_control.WriteEntry("HIST_DAT - " & ex.Message)

            ' The retry receives the same fields. If the failure came after val_cuenta_id,
            ' cuenta_mst already holds its converted value rather than the one received.
            Try
                re_hist_dat_id(cuenta_mst, num_part, codigo, tipo, recepto, descripcion, nombre, particion, hora_dat, fecha_dat, comentario, fecha_org, hora_org)
            Catch ex_re As Exception
                Err.Clear()
                errors_log(ex_re.Message, "Servicio Eventos - Module2.7 - hist_dat_id - re_hist_dat_id - " & cuenta_mst & " - " & fecha_dat & " - " & hora_dat)
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Builds a backtick-quoted MySQL identifier from the account. Each backtick in the account is
    ''' doubled so it stays inside the quotes: for example, 12`3 gives `t_12``3historia`, and an
    ''' empty account gives `t_historia`.
    ''' </summary>
    Private Function nombre_tabla_hist(cuenta As Object) As String
        Dim texto As String = "" & cuenta
        Return "`t_" & texto.Replace("`", "``") & "historia`"
    End Function


End Module
