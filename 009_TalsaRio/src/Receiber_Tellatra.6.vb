' Runs an endless supervision loop for the receiver's IP and serial alarm channels, one pass about
' every five seconds. Each pass starts the two SG IP receivers when they are enabled. It then
' reads the first row of puerto_ip and the first row of puerto to decide which channel sockets or
' serial ports to reopen, with each channel in its own Try block so one channel's error is logged
' and the pass moves on. A channel is reopened in two ways: a conectar flag that reconnects on any
' pass where it reads "True", and a per-channel pass counter that, once past its threshold,
' records a failure and reconnects when the row's flags allow it. Each pass also writes '@' rows
' to receiber_serial on fixed pass counts and sets carga_ip_rcb in control_servicios, using the
' class-level counters, configured ports and the shared dbs connection.
Imports System.Threading
Imports System.Threading.Timer
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Net.IPAddress
Imports System.Net.Dns
Imports System.Timers
Imports System.Object

Partial Public Class Receiber_Tellatra
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Blocks its calling thread for as long as it runs, sleeping five seconds at the end of each
    ''' pass. The While True loop ends only when an exception gets past every inner Try; the outer
    ''' Catch then calls inicia_carga_ip and this call returns.
    ''' </summary>
    Private Sub carga_ip()

        ' rcb and rst are created anew on every pass and closed at the end of their sections, so
        ' no cursor stays open during the sleep.
        Dim rcb As ADODB.Recordset
        Dim rst As ADODB.Recordset
        ' Turns the replica Boolean into the literal text 'True' or 'False' that goes into the
        ' replica column of the inserted receiber_serial rows. It is computed once before the
        ' loop, so a later change to replica is not seen by this running call.
        Dim replica_1 As String = "False"
        If replica = True Then
            replica_1 = "True"
        End If
        Try
            While True
                ' Each SG IP receiver is started on every pass where its validation flag is set. A
                ' False result is only logged, and the call is repeated on the next pass. These
                ' calls sit outside the inner Try blocks, so an exception from them ends the loop
                ' through the outer Catch.
                If valida_sg_ip1 = True Then
                    If receiber_ip1() = False Then
                        eventlog_receiber.WriteEntry("Error - No se Inicio Receiber SG IP1")
                        errors_log("Inicio Receiber", "Servicio Receiber - No se Inicio Receiber SG IP1")
                    End If
                End If

                If valida_sg_ip2 = True Then
                    If receiber_ip2() = False Then
                        eventlog_receiber.WriteEntry("Error - No se Inicio Receiber SG IP2")
                        errors_log("Inicio Receiber", "Servicio Receiber - No se Inicio Receiber SG IP2")
                    End If
                End If

                Try
                    ' Only the first row of puerto_ip is read, and every IP channel below takes
                    ' its port, enable and ack values from that row. This method never writes
                    ' those flags back, so a conectar flag that stays "True" reconnects its
                    ' channel on every pass.
                    rcb = New ADODB.Recordset
                    rcb.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' When the table is empty, all IP channels are skipped for this pass and none
                    ' of their counters advance.
                    If rcb.EOF = False Then

                        Try
                            ' Flags are compared as text, so a stored Boolean must render exactly
                            ' as "True". DBNull is tested first because a null field never counts
                            ' as set.
                            If IsDBNull(rcb.Fields("conectar_ip3").Value) = False Then
                                If rcb.Fields("conectar_ip3").Value.ToString = "True" Then
                                    ' A port of zero or less means the DSC listener has no
                                    ' configured port, so the reconnect request is ignored.
                                    If puerto_dsc_listen > 0 Then
                                        Dim ip3 As DSC_Listen_Socket = New DSC_Listen_Socket()
                                        ip3.desconectar()
                                        inicia_dsc_listen(puerto_dsc_listen)

                                    End If
                                End If
                            End If
                            ' Watchdog for the DSC listener. Starting from 0, the counter gains
                            ' one per pass and first exceeds 30 after 31 passes, so the check runs
                            ' on the 32nd pass, about 160 seconds at five seconds a pass. The
                            ' counter is reset only when every nested condition holds. If the port
                            ' is empty, the channel is inactive or the ack is not "True", the
                            ' counter stays above 30 and the check repeats on every pass.
                            If contador_ip3 > 30 Then
                                ' And does not short-circuit, but a DBNull field renders as an
                                ' empty string through ToString, so the text test does not throw
                                ' on null.
                                If IsDBNull(rcb.Fields("puerto_ip3_dsc").Value) = False And rcb.Fields("puerto_ip3_dsc").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("dsc_ip3").Value) = False Then
                                        If rcb.Fields("dsc_ip3").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_ip3_dsc").Value) = False Then
                                                If rcb.Fields("ack_ip3_dsc").Value.ToString = "True" Then
                                                    ' The counter is cleared before the failure is
                                                    ' recorded and the socket restarted, so the next
                                                    ' watchdog check waits a full cycle even if the
                                                    ' restart throws.
                                                    contador_ip3 = 0
                                                    registra_falla_ip3()
                                                    If puerto_dsc_listen > 0 Then
                                                        Dim ip3 As DSC_Listen_Socket = New DSC_Listen_Socket()
                                                        ip3.desconectar()
                                                        inicia_dsc_listen(puerto_dsc_listen)
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                contador_ip3 = contador_ip3 + 1
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The exception message is passed through valida_textbox before it is
                            ' written to the event log. IP channel errors here go only to the
                            ' event log, not to errors_log.
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP3 DSC Listen")
                        End Try

                        'powe manage
                        '..............................................................................................
                        Try
                            ' Power manage follows the DSC pattern: an immediate reconnect when
                            ' conectar_pm is "True" and puerto_pm is positive, then the
                            ' pass-counter watchdog gated by puerto_pm, activo_pm and ack_pm.
                            If IsDBNull(rcb.Fields("conectar_pm").Value) = False Then
                                If rcb.Fields("conectar_pm").Value.ToString = "True" Then
                                    If puerto_pm > 0 Then
                                        Dim pm_ As pm_Socket = New pm_Socket()
                                        pm_.desconectar()
                                        inicia_pm_socket(puerto_pm)

                                    End If
                                End If
                            End If
                            If contador_pm > 30 Then
                                If IsDBNull(rcb.Fields("puerto_pm").Value) = False And rcb.Fields("puerto_pm").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("activo_pm").Value) = False Then
                                        If rcb.Fields("activo_pm").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_pm").Value) = False Then
                                                If rcb.Fields("ack_pm").Value.ToString = "True" Then
                                                    contador_pm = 0
                                                    ' The failure is recorded through the general
                                                    ' registra_falla_puerto with a channel label, while
                                                    ' the other channels call their own registra_falla
                                                    ' routines.
                                                    registra_falla_puerto("POWER MANAGE")
                                                    If puerto_pm > 0 Then
                                                        Dim pm_ As pm_Socket = New pm_Socket()
                                                        pm_.desconectar()
                                                        inicia_pm_socket(puerto_pm)

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                contador_pm = contador_pm + 1
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto Power Manage")
                        End Try

                        'Ademco 1
                        '................................................................................................................

                        Try
                            ' All four address octets and the port must be present. The first and
                            ' last octets must not be "0", and the last must come to 254 or less
                            ' through Val, so "300" is rejected while "020" passes as 20. Only the
                            ' last octet is range-checked. When this test fails, neither reconnect
                            ' path runs and contador_ademco_ip1 does not advance.
                            If IsDBNull(rcb.Fields("puerto_ip_ademco").Value) = False AndAlso rcb.Fields("puerto_ip_ademco").Value.ToString <> "" AndAlso IsDBNull(rcb.Fields("ip1_ademco").Value) = False AndAlso rcb.Fields("ip1_ademco").Value.ToString <> "" AndAlso Not rcb.Fields("ip1_ademco").Value = "0" AndAlso IsDBNull(rcb.Fields("ip2_ademco").Value) = False AndAlso rcb.Fields("ip2_ademco").Value.ToString <> "" AndAlso IsDBNull(rcb.Fields("ip3_ademco").Value) = False AndAlso rcb.Fields("ip3_ademco").Value.ToString <> "" AndAlso IsDBNull(rcb.Fields("ip4_ademco").Value) = False AndAlso (rcb.Fields("ip4_ademco").Value.ToString <> "" And rcb.Fields("ip4_ademco").Value.ToString <> "0" And Val(rcb.Fields("ip4_ademco").Value.ToString) <= 254) Then
                                Dim ip_ademco As String = rcb.Fields("ip1_ademco").Value.ToString & "." & rcb.Fields("ip2_ademco").Value.ToString & "." & rcb.Fields("ip3_ademco").Value.ToString & "." & rcb.Fields("ip4_ademco").Value.ToString
                                ' The port text is converted to Integer implicitly. Non-numeric
                                ' text throws and is caught below, which skips Ademco for this
                                ' pass.
                                Dim puerto_ip_ademco As Integer = rcb.Fields("puerto_ip_ademco").Value.ToString
                                If IsDBNull(rcb.Fields("conectar_ademco_ip1").Value) = False Then
                                    If rcb.Fields("conectar_ademco_ip1").Value.ToString = "True" Then
                                        Dim ademco_ip As tcp_Ademco = New tcp_Ademco
                                        ademco_ip.Desconectar()
                                        carga_tcp_ademco(ip_ademco, puerto_ip_ademco)
                                        eventlog_receiber.WriteEntry(" Carga IP - Cargado Puerto IP Ademco")
                                    End If
                                End If
                                ' This watchdog checks no active or ack flag. Once the counter
                                ' passes 30 (the 32nd qualifying pass from 0), it records a
                                ' failure and reconnects unconditionally, then starts counting
                                ' again. If conectar_ademco_ip1 was also "True", the connection is
                                ' reopened twice in the same pass.
                                If contador_ademco_ip1 > 30 Then

                                    contador_ademco_ip1 = 0
                                    registra_falla_ademco()
                                    Dim ademco_ip As tcp_Ademco = New tcp_Ademco
                                    ademco_ip.Desconectar()
                                    carga_tcp_ademco(ip_ademco, puerto_ip_ademco)
                                    eventlog_receiber.WriteEntry(" Carga IP - Cargado Puerto IP Ademco")


                                Else
                                    contador_ademco_ip1 = contador_ademco_ip1 + 1
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP Ademco")
                        End Try

                        'Risco
                        '..............................................................................................
                        Try
                            ' Risco uses the same two paths, with conectar_risco and puerto_risco
                            ' for the immediate reconnect and puerto_ip3_risco, risco and
                            ' ack_ip3_risco gating the watchdog.
                            If IsDBNull(rcb.Fields("conectar_risco").Value) = False Then
                                If rcb.Fields("conectar_risco").Value.ToString = "True" Then
                                    If puerto_risco > 0 Then
                                        Dim risco_ As Risco_Socket = New Risco_Socket()
                                        risco_.desconectar()
                                        inicia_risco_socket(puerto_risco)

                                    End If
                                End If
                            End If
                            ' As with DSC, the counter is cleared only when all nested tests pass,
                            ' so a Risco channel that is inactive or unacknowledged is rechecked
                            ' on every pass once past 30.
                            If contador_risco > 30 Then
                                If IsDBNull(rcb.Fields("puerto_ip3_risco").Value) = False And rcb.Fields("puerto_ip3_risco").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("risco").Value) = False Then
                                        If rcb.Fields("risco").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_ip3_risco").Value) = False Then
                                                If rcb.Fields("ack_ip3_risco").Value.ToString = "True" Then
                                                    contador_risco = 0
                                                    registra_falla_risco()
                                                    If puerto_risco > 0 Then
                                                        Dim risco_ As Risco_Socket = New Risco_Socket()
                                                        risco_.desconectar()
                                                        inicia_risco_socket(puerto_risco)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                contador_risco = contador_risco + 1
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP Risco")
                        End Try


                        'netio
                        '..............................................................................................
                        Try
                            ' Netio follows the same pattern, gated by conectar_netio and
                            ' puerto_netio for the immediate reconnect and by puerto_netio,
                            ' activo_netio and ack_netio for the watchdog.
                            If IsDBNull(rcb.Fields("conectar_netio").Value) = False Then
                                If rcb.Fields("conectar_netio").Value.ToString = "True" Then
                                    If puerto_netio > 0 Then
                                        Dim netio_ As Netio_Socket = New Netio_Socket()
                                        netio_.desconectar()
                                        inicia_netio_socket(puerto_netio)

                                    End If
                                End If
                            End If
                            If contador_netio > 30 Then
                                If IsDBNull(rcb.Fields("puerto_netio").Value) = False And rcb.Fields("puerto_netio").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("activo_netio").Value) = False Then
                                        If rcb.Fields("activo_netio").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_netio").Value) = False Then
                                                If rcb.Fields("ack_netio").Value.ToString = "True" Then
                                                    contador_netio = 0
                                                    registra_falla_netio()
                                                    If puerto_netio > 0 Then
                                                        Dim netio_ As Netio_Socket = New Netio_Socket()
                                                        netio_.desconectar()
                                                        inicia_netio_socket(puerto_netio)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                contador_netio = contador_netio + 1
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP Netio")
                        End Try






                        'conectar aja
                        '.........................................................................................
                        Try
                            ' SIA Ajax uses conectar_ajax and puerto_ajax for the immediate
                            ' reconnect. Its watchdog counter is contador_SIA_ajax, gated by
                            ' puerto_ip3_ajax, ajax and ack_ip3_ajax.
                            If IsDBNull(rcb.Fields("conectar_ajax").Value) = False Then
                                If rcb.Fields("conectar_ajax").Value.ToString = "True" Then
                                    If puerto_ajax > 0 Then
                                        Dim ajax_ As SIA_Ajax_Socket = New SIA_Ajax_Socket()
                                        ajax_.desconectar()
                                        inicia_ajax_socket(puerto_ajax)
                                    End If
                                End If
                            End If
                            If contador_SIA_ajax > 30 Then
                                If IsDBNull(rcb.Fields("puerto_ip3_ajax").Value) = False And rcb.Fields("puerto_ip3_ajax").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("ajax").Value) = False Then
                                        If rcb.Fields("ajax").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_ip3_ajax").Value) = False Then
                                                If rcb.Fields("ack_ip3_ajax").Value.ToString = "True" Then
                                                    contador_SIA_ajax = 0
                                                    registra_falla_sia_ajax()
                                                    If puerto_ajax > 0 Then
                                                        Dim ajax_ As SIA_Ajax_Socket = New SIA_Ajax_Socket()
                                                        ajax_.desconectar()
                                                        inicia_ajax_socket(puerto_ajax)
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                contador_SIA_ajax = contador_SIA_ajax + 1
                            End If


                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP SIA Ajax")
                        End Try

                        'sia
                        '................................................................................................
                        Try
                            ' SIA uses conectar_sia and puerto_sia for the immediate reconnect.
                            ' Its watchdog is gated by puerto_ip3_sia, sia_ip3 and ack_ip3_sia
                            ' before registra_falla_sia runs and the socket is restarted.
                            If IsDBNull(rcb.Fields("conectar_sia").Value) = False Then
                                If rcb.Fields("conectar_sia").Value.ToString = "True" Then
                                    If puerto_sia > 0 Then
                                        Dim sia As SIA_Socket = New SIA_Socket()
                                        sia.desconectar()
                                        inicia_sia_socket(puerto_sia)

                                    End If
                                End If
                            End If
                            If contador_sia > 30 Then
                                If IsDBNull(rcb.Fields("puerto_ip3_sia").Value) = False And rcb.Fields("puerto_ip3_sia").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("sia_ip3").Value) = False Then
                                        If rcb.Fields("sia_ip3").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_ip3_sia").Value) = False Then
                                                If rcb.Fields("ack_ip3_sia").Value.ToString = "True" Then
                                                    contador_sia = 0
                                                    registra_falla_sia()
                                                    If puerto_sia > 0 Then
                                                        Dim sia As SIA_Socket = New SIA_Socket()
                                                        sia.desconectar()
                                                        inicia_sia_socket(puerto_sia)
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                contador_sia = contador_sia + 1
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP SIA 3")
                        End Try

                        'SIA BOSCH 1
                        '.............................................................................................................
                        Try
                            ' SIA Bosch has a shorter cycle: a counter above 10 is reached on the
                            ' 12th pass from 0, about a minute. Both Bosch channels share this Try
                            ' and the single conecte_SIA_Bosch call, so an error on channel 1 also
                            ' skips channel 2 for this pass.
                            If contador_SIA_bosch_1 > 10 Then
                                ' Channel 1 counts as configured only when the puerto field holds
                                ' text. When it is empty, nothing happens and the counter stays
                                ' above 10, so the test repeats on every pass.
                                If IsDBNull(rcb.Fields("puerto").Value) = False And rcb.Fields("puerto").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("puerto_sia_bosch_1").Value) = False Then
                                        If rcb.Fields("puerto_sia_bosch_1").Value.ToString <> "" Then
                                            ' A "True" value records a failure for channel 1 and
                                            ' reconnects. The counter is reset only on this
                                            ' branch.
                                            If rcb.Fields("puerto_sia_bosch_1").Value.ToString = "True" Then
                                                registra_falla_sia_Bosch(1, "SIA BOSCH 1")
                                                receiber_sia_bosch.conecte_SIA_Bosch()
                                                contador_SIA_bosch_1 = 0
                                            Else
                                                ' Any other value, including empty or null, inserts
                                                ' an '@' row with tipo 1 and canal SIA BOSCH 1. The
                                                ' counter is not reset here, so one such row is
                                                ' inserted on every later pass until the flag reads
                                                ' "True".
                                                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA BOSCH 1','" & replica_1 & "')")

                                            End If
                                        Else
                                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA BOSCH 1','" & replica_1 & "')")
                                        End If
                                    Else
                                        dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA BOSCH 1','" & replica_1 & "')")
                                    End If

                                End If
                            Else
                                contador_SIA_bosch_1 = contador_SIA_bosch_1 + 1
                            End If

                            ' Channel 2 mirrors channel 1, using puerto1, puerto_sia_bosch_2 and
                            ' its own counter, and it inserts rows with canal SIA BOSCH 2.
                            If contador_SIA_bosch_2 > 10 Then
                                ' AndAlso skips the text comparison when puerto1 is null.
                                If IsDBNull(rcb.Fields("puerto1").Value) = False AndAlso rcb.Fields("puerto1").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("puerto_sia_bosch_2").Value) = False Then
                                        If rcb.Fields("puerto_sia_bosch_2").Value.ToString <> "" Then
                                            If rcb.Fields("puerto_sia_bosch_2").Value.ToString = "True" Then
                                                registra_falla_sia_Bosch(2, "SIA BOSCH 2")
                                                receiber_sia_bosch.conecte_SIA_Bosch()
                                                contador_SIA_bosch_2 = 0
                                            Else
                                                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA BOSCH 2','" & replica_1 & "')")
                                            End If
                                        Else
                                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA BOSCH 2','" & replica_1 & "')")
                                        End If
                                    Else
                                        dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA BOSCH 2','" & replica_1 & "')")
                                    End If
                                End If
                            Else
                                contador_SIA_bosch_2 = contador_SIA_bosch_2 + 1
                            End If


                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP SIA BOSCH")
                        End Try


                        'ademco listen
                        '..............................................................................................
                        Try
                            ' Ademco listen uses the same two paths: conectar_ademco_listen with
                            ' puerto_ademco_listen for the immediate reconnect, and
                            ' puerto_ademco_listen, ademco_listen and ack_ademco_listen gating the
                            ' watchdog.
                            If IsDBNull(rcb.Fields("conectar_ademco_listen").Value) = False Then
                                If rcb.Fields("conectar_ademco_listen").Value.ToString = "True" Then
                                    If puerto_ademco_listen > 0 Then
                                        Dim new_ademco_listen As Ademco_Listen_Socket = New Ademco_Listen_Socket()
                                        new_ademco_listen.desconectar()
                                        inicia_ademco_listen(puerto_ademco_listen)

                                    End If
                                End If
                            End If
                            ' Once past 30, this counter is reset only when every flag holds, so
                            ' an inactive or unacknowledged listener is rechecked on every pass.
                            If contador_ademco_listen > 30 Then
                                If IsDBNull(rcb.Fields("puerto_ademco_listen").Value) = False And rcb.Fields("puerto_ademco_listen").Value.ToString <> "" Then
                                    If IsDBNull(rcb.Fields("ademco_listen").Value) = False Then
                                        If rcb.Fields("ademco_listen").Value.ToString = "True" Then
                                            If IsDBNull(rcb.Fields("ack_ademco_listen").Value) = False Then
                                                If rcb.Fields("ack_ademco_listen").Value.ToString = "True" Then
                                                    contador_ademco_listen = 0
                                                    registra_falla_ademco_listen()
                                                    If puerto_ademco_listen > 0 Then
                                                        Dim new_ademco_listen As Ademco_Listen_Socket = New Ademco_Listen_Socket()
                                                        new_ademco_listen.desconectar()
                                                        inicia_ademco_listen(puerto_ademco_listen)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                contador_ademco_listen = contador_ademco_listen + 1
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Conectar Puerto IP Ademco Listen")
                        End Try
                    End If
                    ' An ADO State above zero means the recordset is open (zero is closed), so
                    ' Close is called only on an open cursor. The reference is then dropped, and
                    ' the next pass opens a fresh one.
                    If rcb IsNot Nothing Then
                        If rcb.State > 0 Then
                            rcb.Close()
                        End If
                        rcb = Nothing
                    End If
                Catch ex As Exception
                    ' Reached when opening puerto_ip fails or an error escapes the channel blocks.
                    ' The recordset is still closed here, and the serial section below runs anyway
                    ' on this pass.
                    Err.Clear()
                    If rcb IsNot Nothing Then
                        If rcb.State > 0 Then
                            rcb.Close()
                        End If
                        rcb = Nothing
                    End If
                    eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " -Carga IP -  Reciver IP Rst Listen")
                End Try

                Try
                    rst = New ADODB.Recordset
                    ' Only the first row of puerto is read. It is opened with an optimistic lock,
                    ' although this method only reads its fields.
                    rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rst.EOF = False Then

                        'serial 1
                        '...........................................................................................................
                        Try
                            ' A conectar1 value of "True" reconfigures serial port 1 through
                            ' receiber_serial on this pass, with no port or counter test.
                            If IsDBNull(rst.Fields("conectar1").Value) = False Then
                                If rst.Fields("conectar1").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto1()
                                End If
                            End If
                            ' An empty or null puerto1 turns off the serial 1 watchdog and leaves
                            ' its counter untouched.
                            If IsDBNull(rst.Fields("puerto1").Value) = False Then
                                If rst.Fields("puerto1").Value.ToString <> "" Then
                                    If contador_serial1 > 30 Then
                                        ' For serial ports the counter is reset as soon as it
                                        ' passes 30, before the ack test. The check therefore runs
                                        ' once every 32 passes whatever ack_s1 holds, and an
                                        ' unacknowledged port just waits for the next cycle.
                                        contador_serial1 = 0
                                        If IsDBNull(rst.Fields("ack_s1").Value) = False Then
                                            If rst.Fields("ack_s1").Value.ToString = "True" Then
                                                registra_falla_serial("1")
                                                receiber_serial.conf_puerto1()
                                            End If
                                        End If
                                    Else
                                        contador_serial1 = contador_serial1 + 1
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Serial errors go to both the event log and errors_log, and each
                            ' carries its own carga_ip number so the failing port can be told
                            ' apart.
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 1")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 7")
                            Err.Clear()
                        End Try

                        'serial 2
                        '.............................................................................................................
                        Try
                            ' Serial 2 follows serial 1, with conectar2, puerto2, ack_s2 and its
                            ' own counter.
                            If IsDBNull(rst.Fields("conectar2").Value) = False Then
                                If rst.Fields("conectar2").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto2()
                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto2").Value) = False Then
                                If rst.Fields("puerto2").Value.ToString <> "" Then
                                    If contador_serial2 > 30 Then
                                        contador_serial2 = 0
                                        If IsDBNull(rst.Fields("ack_s2").Value) = False Then
                                            If rst.Fields("ack_s2").Value.ToString = "True" Then
                                                registra_falla_serial("2")
                                                receiber_serial.conf_puerto2()
                                            End If
                                        End If
                                    Else
                                        contador_serial2 = contador_serial2 + 1
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 2")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 8")
                            Err.Clear()
                        End Try

                        'serial 3
                        '..............................................................................................................
                        Try
                            ' Serial 3 follows the same pattern as serial 1, with one extra step
                            ' at the end of each cycle.
                            If IsDBNull(rst.Fields("conectar3").Value) = False Then
                                If rst.Fields("conectar3").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto3()
                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto3").Value) = False Then
                                If rst.Fields("puerto3").Value.ToString <> "" Then

                                    If contador_serial3 > 30 Then
                                        contador_serial3 = 0
                                        If IsDBNull(rst.Fields("ack_s3").Value) = False Then
                                            If rst.Fields("ack_s3").Value.ToString = "True" Then
                                                registra_falla_serial("3")
                                                receiber_serial.conf_puerto3()
                                            End If
                                        End If
                                        ' At the end of every 32-pass cycle, serial 3 also writes
                                        ' Chr(6), the ASCII ACK control character, to serialport3,
                                        ' whether or not ack_s3 caused a reconfiguration. If the
                                        ' port cannot be written, the call throws and the Catch
                                        ' below logs it.
                                        receiber_serial.serialport3.Write(Chr(6))
                                    Else
                                        contador_serial3 = contador_serial3 + 1
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 3")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 9")
                            Err.Clear()
                        End Try

                        'serial 4
                        '.........................................................................................................
                        Try
                            ' Serial 4 follows serial 1, with conectar4, puerto4, ack_s4 and its
                            ' own counter.
                            If IsDBNull(rst.Fields("conectar4").Value) = False Then
                                If rst.Fields("conectar4").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto4()
                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto4").Value) = False Then
                                If rst.Fields("puerto4").Value.ToString <> "" Then
                                    If contador_serial4 > 30 Then
                                        contador_serial4 = 0
                                        If IsDBNull(rst.Fields("ack_s4").Value) = False Then
                                            If rst.Fields("ack_s4").Value.ToString = "True" Then
                                                registra_falla_serial("4")
                                                receiber_serial.conf_puerto4()
                                            End If
                                        End If
                                    Else
                                        contador_serial4 = contador_serial4 + 1
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 4")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 10")
                            Err.Clear()
                        End Try
                        'serial 5
                        '......................................................................................................
                        Try
                            ' Serial 5 follows serial 1, with conectar5, puerto5, ack_s5 and its
                            ' own counter.
                            If IsDBNull(rst.Fields("conectar5").Value) = False Then
                                If rst.Fields("conectar5").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto5()

                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto5").Value) = False Then
                                If rst.Fields("puerto5").Value.ToString <> "" Then

                                    If contador_serial5 > 30 Then
                                        contador_serial5 = 0
                                        If IsDBNull(rst.Fields("ack_s5").Value) = False Then
                                            If rst.Fields("ack_s5").Value.ToString = "True" Then
                                                registra_falla_serial("5")
                                                receiber_serial.conf_puerto5()
                                            End If
                                        End If
                                    Else
                                        contador_serial5 = contador_serial5 + 1
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 5")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 11")
                            Err.Clear()
                        End Try

                        'serial 6
                        '.............................................................................
                        Try
                            ' Serial 6 follows serial 1, with conectar6, puerto6, ack_s6 and its
                            ' own counter.
                            If IsDBNull(rst.Fields("conectar6").Value) = False Then
                                If rst.Fields("conectar6").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto6()
                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto6").Value) = False Then
                                If rst.Fields("puerto6").Value.ToString <> "" Then
                                    If contador_serial6 > 30 Then
                                        contador_serial6 = 0
                                        If IsDBNull(rst.Fields("ack_s6").Value) = False Then
                                            If rst.Fields("ack_s6").Value.ToString = "True" Then
                                                registra_falla_serial("6")
                                                receiber_serial.conf_puerto6()
                                            End If
                                        End If
                                    Else
                                        contador_serial6 = contador_serial6 + 1
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 6")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 12")
                            Err.Clear()
                        End Try

                        'serial 7
                        '................................................................................................
                        Try
                            ' Serial 7 follows serial 1, with conectar7, puerto7, ack_s7 and its
                            ' own counter.
                            If IsDBNull(rst.Fields("conectar7").Value) = False Then
                                If rst.Fields("conectar7").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto7()
                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto7").Value) = False Then
                                If rst.Fields("puerto7").Value.ToString <> "" Then
                                    If contador_serial7 > 30 Then
                                        contador_serial7 = 0
                                        If IsDBNull(rst.Fields("ack_s7").Value) = False Then
                                            If rst.Fields("ack_s7").Value.ToString = "True" Then
                                                registra_falla_serial("7")
                                                receiber_serial.conf_puerto7()
                                            End If
                                        End If
                                    Else
                                        contador_serial7 = contador_serial7 + 1
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 7")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 13")
                            Err.Clear()
                        End Try
                        'serail 8
                        '.................................................................................
                        Try
                            ' Serial 8 follows serial 1, with conectar8, puerto8, ack_s8 and its
                            ' own counter.
                            If IsDBNull(rst.Fields("conectar8").Value) = False Then
                                If rst.Fields("conectar8").Value.ToString = "True" Then
                                    receiber_serial.conf_puerto8()
                                End If
                            End If
                            If IsDBNull(rst.Fields("puerto8").Value) = False Then
                                If rst.Fields("puerto8").Value.ToString <> "" Then
                                    If contador_serial8 > 30 Then
                                        contador_serial8 = 0
                                        If IsDBNull(rst.Fields("ack_s8").Value) = False Then
                                            If rst.Fields("ack_s8").Value.ToString = "True" Then
                                                registra_falla_serial("8")
                                                receiber_serial.conf_puerto8()
                                            End If
                                        End If
                                    Else
                                        contador_serial8 = contador_serial8 + 1
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Err.Clear runs first here but does not touch ex, whose message is
                            ' still logged below.
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Serial 8")
                            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 14")
                        End Try
                    End If
                    ' The serial recordset is closed before the pass goes on, so no cursor on
                    ' puerto stays open during the sleep.
                    If rst IsNot Nothing Then
                        If rst.State > 0 Then
                            rst.Close()
                        End If
                        rst = Nothing
                    End If
                Catch ex As Exception
                    ' An error opening puerto or one escaping the serial blocks is logged only to
                    ' errors_log, after the cursor is closed.
                    If rst IsNot Nothing Then
                        If rst.State > 0 Then
                            rst.Close()
                        End If
                        rst = Nothing
                    End If
                    errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 15")
                    Err.Clear()
                End Try

                ' Counts passes for the IP '@' row. The count is raised and then compared to 10,
                ' so every 10th pass (about 50 seconds) inserts one row with canal IP and resets
                ' it. This insert is outside any inner Try, so a database error here ends the loop
                ' through the outer Catch.
                contador = contador + 1

                If contador = 10 Then
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','IP','" & replica_1 & "')")
                    contador = 0
                End If
                ' On each pass carga_ip_rcb in control_servicios is set to 'True'. When the table
                ' has any row, the UPDATE has no WHERE clause and changes every row; otherwise an
                ' insert is tried.
                Dim ip As New ADODB.Recordset
                Try
                    ip.Open("select carga_ip_rcb from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If ip.EOF = False Then
                        dbs.Execute("update control_servicios set carga_ip_rcb ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(carga_ip_rcb) value ('True')")
                    End If
                    If ip.State > 0 Then
                        ip.Close()
                    End If
                    ip = Nothing
                Catch ex As Exception
                    ' Errors in this step are discarded without logging, and only the recordset is
                    ' closed.
                    Err.Clear()
                    If ip IsNot Nothing Then
                        If ip.State > 0 Then
                            ip.Close()
                        End If
                        ip = Nothing
                    End If

                End Try
                Try
                    ' This pause is the unit for every pass counter above, so a threshold in
                    ' passes works out to about five seconds each plus the time the pass itself
                    ' takes.
                    Thread.Sleep(5000)
                Catch ex As Exception
                    Err.Clear()
                End Try
            End While
        Catch ex As Exception
            ' Only exceptions outside the per-section Try blocks reach here, such as those from
            ' the SG IP receiver calls or the contador insert.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Tread Carga_ip")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 16")
            Err.Clear()
            ' After logging and a one-second pause, inicia_carga_ip is called, and this call
            ' returns once it is done.
            Thread.Sleep(1000)
            inicia_carga_ip()
        End Try


    End Sub

End Class
