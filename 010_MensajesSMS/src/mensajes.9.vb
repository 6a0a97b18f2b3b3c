Imports System.Threading

Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Worker loop for the port 3 queue, the same as puerto_2 with sms_msj_3, conf_puerto3 and
    ''' enviar_msg_3.
    ''' </summary>
    Private Sub puerto_3()
        Dim id As Double
        Dim msj As String
        Dim rst_msgs_3 As ADODB.Recordset = Nothing
        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try
            Do While 1
                If Not valida_registro Then
                    dbs.Execute("update sms_conf set estado3 = 'False', mensaje3 = 'Registro Tellatra Bloqueado'")
                Else
                    If Not rst_sms_conf.EOF Then
                        If conf_puerto3(rst_sms_conf) Then
                            rst_msgs_3 = New ADODB.Recordset
                            rst_msgs_3.Open("select * from sms_msj_3", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst_msgs_3.EOF Then
                                rst_msgs_3.MoveFirst()
                                id = CDbl(rst_msgs_3.Fields("id").Value.ToString)
                                If rst_msgs_3.Fields("cuenta").Value.ToString = "@" Then
                                    ejecuta_parametros(dbs, "delete from sms_msj_3 where id = ?", id)
                                Else
                                    msj = "ALERTA DE - " & rst_sms_conf.Fields("empresa").Value.ToString
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_3.Fields("fecha").Value.ToString) & " - " & lea_text(rst_msgs_3.Fields("hora").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_3.Fields("cuenta").Value.ToString) & " - " & lea_text(rst_msgs_3.Fields("nom_cuenta").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_3.Fields("num_part").Value.ToString) & " - " & lea_text(rst_msgs_3.Fields("particion").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_3.Fields("tipo").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_3.Fields("descripcion").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_3.Fields("url").Value.ToString)
                                    ejecuta_parametros(dbs, "delete from sms_msj_3 where id = ?", id)
                                    Try
                                        If IsDBNull(rst_msgs_3.Fields("num_sms1").Value) = False Then
                                            If rst_msgs_3.Fields("num_sms1").Value.ToString <> "" Then
                                                enviar_msg_3(rst_msgs_3.Fields("num_sms1").Value.ToString, msj)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        carga_hst_db("Error Módem 3", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), msj & " - " & ex.Message)
                                        Err.Clear()
                                    End Try
                                    carga_hst_db("Módem 3", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), msj)
                                End If
                            Else
                                dbs.Execute("insert into sms_msj_3(cuenta)values('@')")
                            End If
                            If Not rst_msgs_3 Is Nothing Then
                                If rst_msgs_3.State > 0 Then rst_msgs_3.Close()
                                rst_msgs_3 = Nothing
                            End If
                        Else
                            EventLog.WriteEntry("No Está configurado el Puerto 3", "Módem 3")
                        End If
                    End If
                End If
                Thread.Sleep(1000)
                Dim rst_serv As New ADODB.Recordset
                Try
                    rst_serv.Open("select puerto_3 from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_serv.EOF Then
                        dbs.Execute("update control_servicios set puerto_3 ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(puerto_3) value ('True')")
                    End If
                    If rst_serv.State > 0 Then rst_serv.Close()
                Catch ex As Exception
                    Err.Clear()
                    If Not rst_serv Is Nothing Then
                        If rst_serv.State > 0 Then rst_serv.Close()
                        rst_serv = Nothing
                    End If
                End Try
            Loop
        Catch ex As ThreadAbortException
            ' An Abort (reset_modem, the end of the process) ends this loop instead of restarting it.
        Catch ex As Exception
            If Not rst_msgs_3 Is Nothing Then
                If rst_msgs_3.State > 0 Then rst_msgs_3.Close()
                rst_msgs_3 = Nothing
            End If
            EventLog.WriteEntry(ex.Message, "Módem 3")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_3")
            Err.Clear()
            Thread.Sleep(1000)
            inicialize_3()
        End Try
    End Sub

    ''' <summary>
    ''' Worker loop for the port 4 queue, the same as puerto_2 with sms_msj_4, conf_puerto4 and
    ''' enviar_msg_4.
    ''' </summary>
    Private Sub puerto_4()
        Dim id As Double
        Dim msj As String
        Dim rst_msgs_4 As ADODB.Recordset = Nothing
        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try
            Do While 1
                If Not valida_registro Then
                    dbs.Execute("update sms_conf set estado4 = 'False', mensaje4 = 'Registro Tellatra Bloqueado'")
                Else
                    If Not rst_sms_conf.EOF Then
                        If conf_puerto4(rst_sms_conf) Then
                            rst_msgs_4 = New ADODB.Recordset
                            rst_msgs_4.Open("select * from sms_msj_4", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst_msgs_4.EOF Then
                                rst_msgs_4.MoveFirst()
                                id = CDbl(rst_msgs_4.Fields("id").Value.ToString)
                                If rst_msgs_4.Fields("cuenta").Value.ToString = "@" Then
                                    ejecuta_parametros(dbs, "delete from sms_msj_4 where id = ?", id)
                                Else
                                    msj = "ALERTA DE - " & rst_sms_conf.Fields("empresa").Value.ToString
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_4.Fields("fecha").Value.ToString) & " - " & lea_text(rst_msgs_4.Fields("hora").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_4.Fields("cuenta").Value.ToString) & " - " & lea_text(rst_msgs_4.Fields("nom_cuenta").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_4.Fields("num_part").Value.ToString) & " - " & lea_text(rst_msgs_4.Fields("particion").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_4.Fields("tipo").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_4.Fields("descripcion").Value.ToString)
                                    msj = msj & Environment.NewLine & lea_text(rst_msgs_4.Fields("url").Value.ToString)
                                    ejecuta_parametros(dbs, "delete from sms_msj_4 where id = ?", id)
                                    Try
                                        If IsDBNull(rst_msgs_4.Fields("num_sms1").Value) = False Then
                                            If rst_msgs_4.Fields("num_sms1").Value.ToString <> "" Then
                                                enviar_msg_4(rst_msgs_4.Fields("num_sms1").Value.ToString, msj)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        carga_hst_db("Error Módem 4", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), msj & " - " & ex.Message)
                                        Err.Clear()
                                    End Try
                                    carga_hst_db("Módem 4", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), msj)
                                End If
                            Else
                                dbs.Execute("insert into sms_msj_4(cuenta)values('@')")
                            End If
                            If Not rst_msgs_4 Is Nothing Then
                                If rst_msgs_4.State > 0 Then rst_msgs_4.Close()
                                rst_msgs_4 = Nothing
                            End If
                        Else
                            EventLog.WriteEntry("No Está configurado el Puerto 4", "Módem 4")
                        End If
                    End If
                End If
                Thread.Sleep(1000)
                Dim rst_serv As New ADODB.Recordset
                Try
                    rst_serv.Open("select puerto_4 from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_serv.EOF Then
                        dbs.Execute("update control_servicios set puerto_4 ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(puerto_4) value ('True')")
                    End If
                    If rst_serv.State > 0 Then rst_serv.Close()
                Catch ex As Exception
                    Err.Clear()
                    If Not rst_serv Is Nothing Then
                        If rst_serv.State > 0 Then rst_serv.Close()
                        rst_serv = Nothing
                    End If
                End Try
            Loop
        Catch ex As ThreadAbortException
            ' An Abort (reset_modem, the end of the process) ends this loop instead of restarting it.
        Catch ex As Exception
            If Not rst_msgs_4 Is Nothing Then
                If rst_msgs_4.State > 0 Then rst_msgs_4.Close()
                rst_msgs_4 = Nothing
            End If
            EventLog.WriteEntry(ex.Message, "Módem 4")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_4")
            Err.Clear()
            Thread.Sleep(1000)
            inicialize_4()
        End Try
    End Sub

    ''' <summary>
    ''' Modem 4's error watch, as SerialPort3_DataReceived: a heartbeat '@' row every 101 events,
    ''' then a "+CME ERROR" or "+CMS ERROR" reply goes to the history labelled "Módem 4" with the
    ''' reply's own text; CME codes 0 and 1 reset the modem and 21 restarts it.
    ''' </summary>
    Private Sub SerialPort4_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
        Try
            contador4 = contador4 + 1
            If contador4 > 100 Then
                dbs.Execute("insert into sms_msj_4(cuenta)values('@')")
                contador4 = 0
            End If
            Dim buff As String = serialport4.ReadExisting().Trim
            If InStr(buff, "+CME ERROR:") > 0 Then
                Dim error_cel As Integer = Val(Mid$(buff, InStr(buff, "+CME ERROR:") + Len("+CME ERROR") + 1, 4))
                carga_hst_db("Módem 4", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - " & buff)
                If error_cel = 0 Or error_cel = 1 Then
                    reset_modem(4)
                ElseIf error_cel = 21 Then
                    reinicia_modem(4)
                End If
            End If
            If InStr(buff, "+CMS ERROR:") > 0 Then
                carga_hst_db("Módem 4", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - " & buff)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
