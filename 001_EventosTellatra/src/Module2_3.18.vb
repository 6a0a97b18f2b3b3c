Imports System.Net.Sockets
Imports System.Net

Imports System.Text
Imports System.Threading
Imports System.Security.Cryptography

Imports System.Data
Imports System.Data.OleDb

Imports System.Net.Mail
Imports System.ServiceProcess
Imports ADODB

Partial Module Module2_3


    ''' <summary>
    ''' Builds a text command on the given connection and appends one positional parameter per
    ''' value, in argument order, so callers must pass values in the same order as the ?
    ''' placeholders in the SQL. Every value is sent as adVarWChar.
    ''' </summary>
    Private Function comando_param(conexion As ADODB.Connection, sql As String, ParamArray valores() As Object) As ADODB.Command

        Dim cmd As New ADODB.Command

        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText

        For Each valor As Object In valores

            ' Nothing and DBNull both become an empty string, so such fields are stored as ''
            ' rather than NULL.
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))

            ' The declared size is the text length with a floor of 1. For example, "" gets size 1
            ' and "ABC" gets size 3.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))

        Next

        Return cmd

    End Function

    ''' <summary>
    ''' Keeps one row per (cuenta_mst, num_part) pair in hist_cuentas that holds the latest event:
    ''' it updates the row if one exists and inserts one if not. The work is done only when
    ''' val_cuenta_rpt returns False for the event code. The result is True when the code finishes
    ''' normally, including when it skips the work, and stays False only when an exception is
    ''' caught.
    ''' </summary>
    Private Function hist_cuenta(fecha_hst_cta0 As String, hora_hst_cta0 As String, cuenta_mst_hst_cta0 As String, nom_cuenta_hst_cta0 As String, particion_hst_cta0 As String, num_part_hst_cta0 As String, codigo_hst_cta0 As String, tipo_hst_cta0 As String, descripcion_hst_cta As String) As Boolean

        Dim rec_hst_cta As New ADODB.Recordset

        Try

            If val_cuenta_rpt(codigo_hst_cta0) = False Then

                ' The recordset is used only to test whether a row exists, keyed on both the
                ' account and the partition number.
                rec_hst_cta.Open(comando_param(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rec_hst_cta.EOF = False Then

                    ' The values follow the SET columns first and then the two WHERE keys,
                    ' matching the placeholder order.
                    comando_param(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()

                Else

                    ' The insert column order differs from the update. Here cuenta_mst comes
                    ' before nom_cuenta and num_part before particion, and the values are passed
                    ' in that same order.
                    comando_param(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()

                End If

                rec_hst_cta.Close()

            End If

            hist_cuenta = True

        Catch ex As Exception

            ' The recordset is closed only if it is still open. The error is then logged twice,
            ' once briefly and once with the event's identifying fields.
            Microsoft.VisualBasic.Err.Clear()

            If rec_hst_cta Is Nothing = False Then

                If rec_hst_cta.State > 0 Then rec_hst_cta.Close()

                rec_hst_cta = Nothing

            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.3 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)

        End Try

    End Function

    ''' <summary>
    ''' Takes a 14-element event array and handles it in a fixed order: it updates the account
    ''' history, inserts the pending record into temporales, reads the new row's id, then starts a
    ''' thread that forwards the event. Index 0 is the account, stored as cuenta_mst, and fecha_mon
    ''' and hora_mon stamp every row.
    ''' </summary>
    Private Sub temp_dat_id_m3(ByVal ParamArray array_temp_dat_id_m3() As Object)

        Dim linea_temp_dat_id_m3 = array_temp_dat_id_m3(0)
        Dim nom_cuenta_temp_dat_id_m3 = array_temp_dat_id_m3(1)
        Dim particion_temp_dat_id_m3 = array_temp_dat_id_m3(2)
        Dim tipo_temp_dat_id_m3 = array_temp_dat_id_m3(3)
        Dim prioridad_temp_dat_id_m3 = array_temp_dat_id_m3(4)
        Dim codigo_temp_dat_id_m3 = array_temp_dat_id_m3(5)
        Dim descripcion_temp_dat_id_m3 = array_temp_dat_id_m3(6)
        Dim num_part_temp_dat_id_m3 = array_temp_dat_id_m3(7)
        Dim estacion_temp_dat_id_m3 = array_temp_dat_id_m3(8)
        Dim estado_temp_dat_id_m3 = array_temp_dat_id_m3(9)
        Dim procedimiento_temp_dat_id_m3 = array_temp_dat_id_m3(10)
        Dim receptor_temp_dat_id_m3 = array_temp_dat_id_m3(11)
        Dim particion_array_temp_dat_id_m3 = array_temp_dat_id_m3(12)
        Dim id_pop_up_temp_dat_id_m3 = array_temp_dat_id_m3(13)

        Try

            ' The history result is ignored, so the pending record is inserted even when the
            ' history update fails.
            Call hist_cuenta(fecha_mon, hora_mon, linea_temp_dat_id_m3, nom_cuenta_temp_dat_id_m3, particion_temp_dat_id_m3, num_part_temp_dat_id_m3, codigo_temp_dat_id_m3, tipo_temp_dat_id_m3, descripcion_temp_dat_id_m3)

            ' Index 8 is stored in the color column and index 12 in the linea column. id_pop_up,
            ' index 13, is stored here but is not forwarded.
            comando_param(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, linea_temp_dat_id_m3, nom_cuenta_temp_dat_id_m3, particion_temp_dat_id_m3, tipo_temp_dat_id_m3, prioridad_temp_dat_id_m3, codigo_temp_dat_id_m3, descripcion_temp_dat_id_m3, num_part_temp_dat_id_m3, estacion_temp_dat_id_m3, estado_temp_dat_id_m3, procedimiento_temp_dat_id_m3, receptor_temp_dat_id_m3, particion_array_temp_dat_id_m3, id_pop_up_temp_dat_id_m3).Execute()

            'Reenvio de datos de servidor Extranet
            Try

                Dim rs As New ADODB.Recordset

                ' This stays 0 if the id query returns no row, and the forwarded indice is then 0.
                Dim ultimo_ID As Long = 0

                Try

                    rs.CursorLocation = CursorLocationEnum.adUseClient

                    rs.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                    If rs.EOF = False Then

                        ultimo_ID = Convert.ToInt64(rs.Fields("UltimoID").Value)

                    End If

                Catch ex As Exception

                    ' A failure goes to the handler below, which logs it, and nothing is forwarded.
                    Throw

                Finally

                    If rs Is Nothing = False Then

                        If rs.State > 0 Then rs.Close()

                        rs = Nothing

                    End If

                End Try

                ' The array is rebuilt with fecha and hora first, so input index i lands at i+2,
                ' and ultimo_ID takes index 15. The receiver reads indices 0 to 15, and the
                ' trailing Nothing is not read.
                Dim send_url_app_ext_0 = New String() {fecha_mon, hora_mon, linea_temp_dat_id_m3, nom_cuenta_temp_dat_id_m3, particion_temp_dat_id_m3, tipo_temp_dat_id_m3, prioridad_temp_dat_id_m3, codigo_temp_dat_id_m3, descripcion_temp_dat_id_m3, num_part_temp_dat_id_m3, estacion_temp_dat_id_m3, estado_temp_dat_id_m3, procedimiento_temp_dat_id_m3, receptor_temp_dat_id_m3, particion_array_temp_dat_id_m3, ultimo_ID, Nothing}

                ' A new thread is started for each event, so the external post never blocks the
                ' insert path. thread_app_ext is overwritten each time and refers only to the
                ' latest thread.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m3)

                thread_app_ext.Start(send_url_app_ext_0)

            Catch ex As Exception

                Err.Clear()

                ' A failure here goes only to the event log, not to errors_log.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m3 " & codigo_temp_dat_id_m3 & " - " & ex.Message)

            End Try


        Catch ex As Exception

            Microsoft.VisualBasic.Err.Clear()

            ' Any failure in the history or insert steps is logged twice to errors_log and once to
            ' the event log, and the forwarding is then skipped.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - temp_dat_id_m3")
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - temp_dat_id_m3 -  " & linea_temp_dat_id_m3 & " - " & nom_cuenta_temp_dat_id_m3 & " num_part: " & num_part_temp_dat_id_m3 & " codigo: " & codigo_temp_dat_id_m3 & " particion:" & particion_temp_dat_id_m3 & " descrip: " & descripcion_temp_dat_id_m3)
            eventlog_control.WriteEntry("temp_dat_id_m3 " & codigo_temp_dat_id_m3 & " - " & ex.Message)

        End Try

    End Sub

    'Reenvio App Ext Thread
    Private Sub send_url_app_ext_m3(ByVal array_datos_m3 As Object)

        Dim fecha_m3 As String = array_datos_m3(0)
        Dim hora_m3 As String = array_datos_m3(1)
        Dim cuenta_m3 As String = array_datos_m3(2)
        Dim nom_cuenta_m3 As String = array_datos_m3(3)
        Dim particion_m3 As String = array_datos_m3(4)
        Dim tipo_m3 As String = array_datos_m3(5)
        Dim prioridad_m3 As String = array_datos_m3(6)
        Dim codigo_m3 As String = array_datos_m3(7)
        Dim descripcion_m3 As String = array_datos_m3(8)
        Dim num_part_m3 As String = array_datos_m3(9)
        Dim estacion_m3 As String = array_datos_m3(10)
        Dim estado_m3 As String = array_datos_m3(11)
        Dim procedimiento_m3 As String = array_datos_m3(12)
        Dim receptor_m3 As String = array_datos_m3(13)
        Dim particion_array_m3 As String = array_datos_m3(14)
        Dim last_id_m3 As Double = array_datos_m3(15)

        Try

            Try

                Dim rec_cta_cliente As Recordset

                Dim rec_app_ext_web_tipo As New ADODB.Recordset

                ' Forwarding happens only when app_ext_web_tipo has a row for this account and
                ' event type. Otherwise nothing is sent and no notification is logged.
                rec_app_ext_web_tipo.Open(comando_param(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_m3, tipo_m3), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rec_app_ext_web_tipo.EOF = False Then

                    ' The notification is recorded before the post, so it exists even if the post
                    ' fails. registro_notify_m3 reads indices 0 to 7, and the trailing Nothing is
                    ' not read.
                    registro_notify_m3(New String() {cuenta_m3, nom_cuenta_m3, particion_m3, tipo_m3, prioridad_m3, codigo_m3, descripcion_m3, num_part_m3, Nothing})

                    Try

                        ' These ServicePointManager settings are process-wide. Setting
                        ' SecurityProtocol to Tls12 alone applies to every later connection the
                        ' process makes.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                        Dim objWebClient As New System.Net.WebClient

                        Dim postReqValues As New System.Collections.Specialized.NameValueCollection

                        'Agrega los elementos a la coleccion NameValueCollection.
                        postReqValues.Add("fecha", fecha_m3)
                        postReqValues.Add("hora", hora_m3)
                        postReqValues.Add("cuenta", cuenta_m3)
                        postReqValues.Add("nom_cuenta", nom_cuenta_m3)
                        postReqValues.Add("particion", particion_m3)
                        postReqValues.Add("tipo", tipo_m3)
                        postReqValues.Add("prioridad", prioridad_m3)
                        postReqValues.Add("codigo", codigo_m3)
                        postReqValues.Add("descripcion", descripcion_m3)
                        postReqValues.Add("num_part", num_part_m3)
                        postReqValues.Add("estacion", estacion_m3)
                        postReqValues.Add("estado", estado_m3)
                        postReqValues.Add("procedimiento", procedimiento_m3)
                        postReqValues.Add("receptor", receptor_m3)
                        ' The linea field carries index 14, the value that temp_dat_id_m3 stored
                        ' in the linea column.
                        postReqValues.Add("linea", particion_array_m3)
                        ' The Double id is converted to a string by the implicit conversion to
                        ' Add's String parameter.
                        postReqValues.Add("indice", last_id_m3)

                        rec_cta_cliente = New Recordset

                        ' Only the first row of app_ext_web is used. It is posted to only when
                        ' address and enable are both non-null, address is non-empty, and CBool of
                        ' enable's text is True. For example, "1" or "True" posts, "0" does not,
                        ' and text that cannot be converted throws and is logged below.
                        rec_cta_cliente.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        If rec_cta_cliente.EOF Then
                        Else

                            If IsDBNull(rec_cta_cliente.Fields("address").Value) = False AndAlso IsDBNull(rec_cta_cliente.Fields("enable").Value) = False Then

                                If rec_cta_cliente.Fields("address").Value.ToString <> "" AndAlso CBool(rec_cta_cliente.Fields("enable").Value.ToString) Then

                                    Dim responsebytes() As Byte

                                    ' UploadValues sends the collection as a form-urlencoded POST
                                    ' to the configured address.
                                    responsebytes = objWebClient.UploadValues(rec_cta_cliente.Fields("address").Value.ToString, "POST", postReqValues)

                                    Dim responsetext As String = New UTF8Encoding().GetString(responsebytes)

                                End If

                            End If

                        End If

                        rec_cta_cliente.Close()

                        rec_cta_cliente = Nothing

                    Catch ex As Exception

                        ' Post errors are handled here, so control still reaches the close of the
                        ' type lookup below.
                        Err.Clear()
                        If rec_cta_cliente IsNot Nothing AndAlso rec_cta_cliente.State > 0 Then rec_cta_cliente.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m3")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m3")
                        Err.Clear()

                    Finally

                    End Try

                End If

                rec_app_ext_web_tipo.Close()

                rec_app_ext_web_tipo = Nothing

                Exit Sub

            Catch ex As Exception

                ' A failure in the type lookup is logged under the _m3.1 tag, which tells it apart
                ' from post failures.
                Err.Clear()

                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m3.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m3.1")

            End Try

        Catch ex As Exception

            ' The outer catch swallows anything left, so no exception escapes the thread. An
            ' unhandled exception on a thread would end the process.
            Err.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Records a notification row in hst_noty, which lives in the separate noty_tellatra schema and
    ''' is created on first use. The row is stamped with fecha_mon and hora_mon and uses elements 0
    ''' to 7 of the array.
    ''' </summary>
    Public Sub registro_notify_m3(ByVal mensaje_m3 As Object)

        Dim cuenta As String = mensaje_m3(0)
        Dim nom_cuenta As String = mensaje_m3(1)
        Dim particion As String = mensaje_m3(2)
        Dim tipo As String = mensaje_m3(3)
        Dim prioridad As String = mensaje_m3(4)
        Dim codigo As String = mensaje_m3(5)
        Dim descripcion As String = mensaje_m3(6)
        Dim num_part As String = mensaje_m3(7)

        Dim rec_noty As New ADODB.Recordset
        Dim db_noty As New ADODB.Connection

        Try

            ' Checks for the schema through the base_ver connection before deciding whether to
            ' connect or create it.
            rec_noty.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)

            If rec_noty.EOF = False Then

                ' The insert happens only when carga_db reports that db_noty is connected to the
                ' schema.
                If carga_db(db_noty, "noty_tellatra") = True Then

                    comando_param(db_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part).Execute()

                End If

            Else

                ' When the schema is missing, both creating it and connecting must succeed. The
                ' table is then created before the first insert.
                If crear_basdat(base_ver, "noty_tellatra") = True AndAlso carga_db(db_noty, "noty_tellatra") = True Then

                    ' The id serial column numbers rows automatically, and the temp1 to temp4
                    ' columns are not written by this code.
                    db_noty.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                    comando_param(db_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part).Execute()

                End If

            End If

            ' This cleanup runs on the success path, and the same steps are repeated in the Catch
            ' because there is no Finally.
            If rec_noty Is Nothing = False Then

                If rec_noty.State > 0 Then rec_noty.Close()

                rec_noty = Nothing

            End If

            If db_noty Is Nothing = False Then

                If db_noty.State > 0 Then db_noty.Close()

                db_noty = Nothing

            End If

        Catch ex As Exception

            If rec_noty Is Nothing = False Then

                If rec_noty.State > 0 Then rec_noty.Close()

                rec_noty = Nothing

            End If

            If db_noty Is Nothing = False Then

                If db_noty.State > 0 Then db_noty.Close()

                db_noty = Nothing

            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - registro_notify_m3")
            Microsoft.VisualBasic.Err.Clear()

        End Try

    End Sub

End Module
