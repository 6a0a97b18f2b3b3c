' Starts every receiver channel when the service starts, reading listen ports and panel addresses
' from the first row of the puerto_ip table through the shared dbs connection. Two four-part
' address sets launch the external Receiber.exe once their checks pass. The Ademco address set
' opens an outbound client through carga_tcp_ademco, and ports that are switched on start the DSC,
' Power Manage, AJAX, Netio, Risco, SIA and Ademco listeners. After the table work, the Bosch SIA
' receiver, the DSC emulator and serial ports one to eight are started whether or not the network
' or the table was usable. Each channel sits in its own Try, so a failure is logged and the later
' channels still start.
Partial Public Class Receiber_Tellatra
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Needs the dbs connection to be open already, because the recordset is opened on it directly.
    ''' Nothing is thrown to the caller: every block catches its error, logs it through
    ''' eventlog_receiber or errors_log, and clears the legacy Err object.
    ''' </summary>
    Public Function iniciar_comunicaciones() As Boolean
        Try

            ' Declared before the inner Try so that its Catch block can still reach and close the
            ' recordset.
            Dim rs As New ADODB.Recordset
            Try

                ' When the network is reported unavailable, no table-driven channel starts and
                ' only a localized message is logged, but the fixed receivers after this Try still
                ' run.
                If My.Computer.Network.IsAvailable Then
                    rs = New ADODB.Recordset
                    ' The settings are only read, never written back.
                    rs.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' Only the first row is used. An empty table skips every table-driven channel,
                    ' and the recordset is still closed further down.
                    If Not rs.EOF Then
                        Try
                            ' The first address set needs puerto and ip1 to ip4 all non-null and
                            ' non-empty, ip1 not equal to "0", and ip4 within 1 to 254. A failed
                            ' check skips this channel without a log entry, except the ip4 test,
                            ' which logs through errors_log.
                            If Not IsDBNull(rs.Fields("puerto").Value) Then
                                If rs.Fields("puerto").Value.ToString <> "" Then
                                    If Not IsDBNull(rs.Fields("ip1").Value) Then
                                        If rs.Fields("ip1").Value.ToString <> "" Then
                                            If Not (rs.Fields("ip1").Value = "0") Then

                                                If Not IsDBNull(rs.Fields("ip2").Value) Then
                                                    If rs.Fields("ip2").Value.ToString <> "" Then

                                                        If Not IsDBNull(rs.Fields("ip3").Value) Then
                                                            If rs.Fields("ip3").Value.ToString <> "" Then
                                                                If Not IsDBNull(rs.Fields("ip4").Value) Then
                                                                    ' Val reads the leading number of the text. "12"
                                                                    ' gives 12 and passes, "255" fails the upper bound,
                                                                    ' and "0" or "abc" gives 0 and fails. And evaluates
                                                                    ' every operand, which does no harm here because the
                                                                    ' field was already checked for DBNull.
                                                                    If rs.Fields("ip4").Value.ToString <> "" And ((Val(rs.Fields("ip4").Value.ToString) = 0) = False) And (Val(rs.Fields("ip4").Value.ToString) > 254) = False Then

                                                                        eventlog_receiber.WriteEntry("Inicio Puerto IP 1")

                                                                        ' Set only when every check above passes, and never
                                                                        ' reset in this method.
                                                                        valida_sg_ip1 = True

                                                                        ' Launching is skipped when a process named Receiber
                                                                        ' is already running. The number 6 is passed as the
                                                                        ' command-line argument text "6", and the executable
                                                                        ' is looked for in a tellatra folder under the
                                                                        ' common application data folder.
                                                                        If System.Diagnostics.Process.GetProcessesByName("Receiber").Length = 0 Then
                                                                            eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Procesos Pasado")
                                                                            System.Diagnostics.Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\Receiber.exe", 6)
                                                                            eventlog_receiber.WriteEntry("Inicio Normal Receiber IP 1 SG")
                                                                        End If


                                                                        eventlog_receiber.WriteEntry("Cargado Puerto IP 1")
                                                                    Else
                                                                        ' Reached when ip4 is empty or outside 1 to 254. The
                                                                        ' earlier checks in this chain fail without logging
                                                                        ' anything.
                                                                        errors_log("Error Receiber - frm_rec_DSC IP1 - conecte", "Falla de Red")
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' Err.Clear resets the legacy VB error object. The exception message
                            ' goes through valida_textbox before it is written to the event log.
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto IP 1")
                        End Try

                        ' The second address set applies the same rules to puerto1 and ip5 to ip8.
                        ' It is tried even when the first set failed its checks or threw.
                        Try
                            If Not IsDBNull(rs.Fields("puerto1").Value) Then
                                If rs.Fields("puerto1").Value.ToString <> "" Then
                                    If Not IsDBNull(rs.Fields("ip5").Value) Then
                                        If rs.Fields("ip5").Value.ToString <> "" Then

                                            If Not (rs.Fields("ip5").Value = "0") Then

                                                If Not IsDBNull(rs.Fields("ip6").Value) Then
                                                    If rs.Fields("ip6").Value.ToString <> "" Then

                                                        If Not IsDBNull(rs.Fields("ip7").Value) Then
                                                            If rs.Fields("ip7").Value.ToString <> "" Then

                                                                If Not IsDBNull(rs.Fields("ip8").Value) Then
                                                                    If rs.Fields("ip8").Value.ToString <> "" And ((Val(rs.Fields("ip8").Value.ToString) = 0) = False) And (Val(rs.Fields("ip8").Value.ToString) > 254) = False Then

                                                                        eventlog_receiber.WriteEntry("Inicio Puerto IP 2")


                                                                        valida_sg_ip2 = True


                                                                        ' If the first block already launched Receiber.exe,
                                                                        ' this check normally finds it running, so a second
                                                                        ' copy is not started.
                                                                        If System.Diagnostics.Process.GetProcessesByName("Receiber").Length = 0 Then
                                                                            eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Procesos Pasado")
                                                                            System.Diagnostics.Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\Receiber.exe", 6)
                                                                            eventlog_receiber.WriteEntry("Inicio Normal Receiber IP 1 SG")
                                                                        End If


                                                                        eventlog_receiber.WriteEntry("Cargado Puerto IP 2")

                                                                    Else
                                                                        ' Reached when ip8 is empty or outside 1 to 254,
                                                                        ' just like the ip4 case in the first set.
                                                                        errors_log("Error Receiber - frm_rec_DSC IP2 - conecte", "Falla de Red")
                                                                    End If

                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto IP 2")
                        End Try

                        ' The Ademco set opens an outbound connection from this service instead of
                        ' launching Receiber.exe. Its ip1_ademco empty and "0" tests are joined
                        ' with AndAlso, so the second test runs only on non-empty text.
                        Try
                            If Not IsDBNull(rs.Fields("puerto_ip_ademco").Value) Then
                                If rs.Fields("puerto_ip_ademco").Value.ToString <> "" Then

                                    If Not IsDBNull(rs.Fields("ip1_ademco").Value) Then
                                        If rs.Fields("ip1_ademco").Value.ToString <> "" AndAlso Not (rs.Fields("ip1_ademco").Value = "0") Then


                                            If Not IsDBNull(rs.Fields("ip2_ademco").Value) Then
                                                If rs.Fields("ip2_ademco").Value.ToString <> "" Then


                                                    If Not IsDBNull(rs.Fields("ip3_ademco").Value) Then
                                                        If rs.Fields("ip3_ademco").Value.ToString <> "" Then


                                                            If Not IsDBNull(rs.Fields("ip4_ademco").Value) Then
                                                                ' ip4_ademco passes when its text is not exactly "0"
                                                                ' and Val gives at most 254. For example, "254"
                                                                ' passes and "255" fails.
                                                                If rs.Fields("ip4_ademco").Value.ToString <> "" And rs.Fields("ip4_ademco").Value.ToString <> "0" And Val(rs.Fields("ip4_ademco").Value.ToString) <= 254 Then


                                                                    ' The network state is checked a second time here,
                                                                    ' right before connecting, so a drop since the first
                                                                    ' check logs a network failure instead of
                                                                    ' connecting.
                                                                    If My.Computer.Network.IsAvailable Then


                                                                        eventlog_receiber.WriteEntry("Inicio Puerto IP Ademco")

                                                                        Dim ip As String
                                                                        ip = rs.Fields("ip1_ademco").Value.ToString & "." & rs.Fields("ip2_ademco").Value.ToString & "." & rs.Fields("ip3_ademco").Value.ToString & "." & rs.Fields("ip4_ademco").Value.ToString


                                                                        ' The port text is converted to Integer implicitly.
                                                                        ' Non-numeric text throws here and lands in the
                                                                        ' Catch below, so no connection is attempted.
                                                                        Dim puerto As Integer = rs.Fields("puerto_ip_ademco").Value.ToString

                                                                        carga_tcp_ademco(ip, puerto)


                                                                        eventlog_receiber.WriteEntry("Cargado Puerto Ademco")
                                                                    Else
                                                                        errors_log("Error Receiber - frm_rec_ADEMCO IP1 - conecte", "Falla de Red")
                                                                    End If


                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Ademco IP ")
                        End Try


                        ' puerto dsc listen
                        Try
                            ' Each listener below follows the same pattern: the port field must be
                            ' non-null and non-empty, and an enable field must print exactly
                            ' "True", as a Boolean column does. Any other value leaves that
                            ' listener off without a log entry.
                            If IsDBNull(rs.Fields("puerto_ip3_dsc").Value) = False AndAlso rs.Fields("puerto_ip3_dsc").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("dsc_ip3").Value) Then
                                    If rs.Fields("dsc_ip3").Value.ToString = "True" Then

                                        eventlog_receiber.WriteEntry("Iniciar  DSC Listen IP3")

                                        ' The port is kept in the class field puerto_dsc_listen
                                        ' before it is passed on, so the value stays readable
                                        ' after this method returns.
                                        puerto_dsc_listen = rs.Fields("puerto_ip3_dsc").Value.ToString

                                        inicia_dsc_listen(puerto_dsc_listen)

                                        eventlog_receiber.WriteEntry("Conectar Puerto DSC Listen ")
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto DSC Listen ")
                        End Try


                        'Power Manage
                        Try
                            ' Power Manage is switched on by activo_pm. Its port text is stored in
                            ' puerto_pm and then given to inicia_pm_socket.
                            If IsDBNull(rs.Fields("puerto_pm").Value) = False AndAlso rs.Fields("puerto_pm").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("activo_pm").Value) Then
                                    If rs.Fields("activo_pm").Value.ToString = "True" Then

                                        puerto_pm = rs.Fields("puerto_pm").Value.ToString
                                        inicia_pm_socket(puerto_pm)
                                        eventlog_receiber.WriteEntry("Iniciar  Power Manage")

                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Power Manage Listen ")
                        End Try

                        'AJAX
                        Try

                            If IsDBNull(rs.Fields("puerto_ip3_ajax").Value) = False AndAlso rs.Fields("puerto_ip3_ajax").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("ajax").Value) Then
                                    If rs.Fields("ajax").Value.ToString = "True" Then
                                        ' AJAX is switched on by the ajax column. Its port goes
                                        ' through the puerto_ajax field to inicia_ajax_socket.
                                        puerto_ajax = rs.Fields("puerto_ip3_ajax").Value.ToString
                                        inicia_ajax_socket(puerto_ajax)
                                        eventlog_receiber.WriteEntry("Iniciar  Power Manage")
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto AJAX ")
                        End Try

                        'Netio Socket
                        Try
                            If IsDBNull(rs.Fields("puerto_netio").Value) = False AndAlso rs.Fields("puerto_netio").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("activo_netio").Value) Then
                                    If rs.Fields("activo_netio").Value.ToString = "True" Then
                                        ' Netio is switched on by activo_netio. The port from
                                        ' puerto_netio is stored in the field of the same name
                                        ' before the socket starts.
                                        puerto_netio = rs.Fields("puerto_netio").Value.ToString
                                        inicia_netio_socket(puerto_netio)
                                        eventlog_receiber.WriteEntry("Iniciar  Netio Socket")
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto NETIO ")
                        End Try

                        'Risco Socket
                        Try
                            If IsDBNull(rs.Fields("puerto_ip3_risco").Value) = False AndAlso rs.Fields("puerto_ip3_risco").Value.ToString <> "" Then

                                If Not IsDBNull(rs.Fields("risco").Value) Then
                                    If rs.Fields("risco").Value.ToString = "True" Then
                                        ' Risco is switched on by the risco column, and its port
                                        ' comes from puerto_ip3_risco.
                                        puerto_risco = rs.Fields("puerto_ip3_risco").Value.ToString
                                        inicia_risco_socket(puerto_risco)
                                        eventlog_receiber.WriteEntry("Iniciar Risco Socket")

                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto RISCO ")
                        End Try

                        'SIA DC7
                        Try
                            If IsDBNull(rs.Fields("puerto_ip3_sia").Value) = False AndAlso rs.Fields("puerto_ip3_sia").Value.ToString <> "" Then

                                If Not IsDBNull(rs.Fields("sia_ip3").Value) Then
                                    If rs.Fields("sia_ip3").Value.ToString = "True" Then
                                        ' SIA is switched on by sia_ip3, and its port comes from
                                        ' puerto_ip3_sia.
                                        puerto_sia = rs.Fields("puerto_ip3_sia").Value.ToString
                                        inicia_sia_socket(puerto_sia)
                                        eventlog_receiber.WriteEntry("Iniciar SIA Socket")

                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto SIA DC7 ")
                        End Try


                        'puerto Ademco listen
                        Try
                            ' And evaluates both sides here. DBNull's ToString returns an empty
                            ' string, so a null port simply fails the test without raising an
                            ' exception.
                            If IsDBNull(rs.Fields("puerto_ademco_listen").Value) = False And rs.Fields("puerto_ademco_listen").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("ademco_listen").Value) Then
                                    If rs.Fields("ademco_listen").Value.ToString = "True" Then

                                        puerto_ademco_listen = rs.Fields("puerto_ademco_listen").Value.ToString

                                        inicia_ademco_listen(puerto_ademco_listen)

                                        eventlog_receiber.WriteEntry("Inicia Puerto Ademco Listen ")

                                    End If
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto Ademco Listen ")
                        End Try


                    End If

                    ' The recordset is closed only while its State is above adStateClosed, because
                    ' calling Close on a recordset that is not open raises an error.
                    If Not rs Is Nothing Then
                        If rs.State > ADODB.ObjectStateEnum.adStateClosed Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If

                Else
                    ' Any value of idioma other than "English" selects the Spanish text.
                    Dim msj_returnx As String
                    If idioma = "English" Then
                        msj_returnx = "Not Connected Network Service, Verify Connections"
                    Else
                        msj_returnx = "No Esta Conectado el Servicio de Red, verifique las conexiones"
                    End If
                    eventlog_receiber.WriteEntry("Error " & msj_returnx)
                End If
            Catch Exception As Exception

                ' The same cleanup runs on failure, so an exception from Open or from reading a
                ' field does not leave the recordset open. The error is then sent to errors_log
                ' with this method's label.
                If Not rs Is Nothing Then
                    If rs.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
                errors_log(Exception.Message, "Receiber - frm_rec_ADEMCO /DSC IP1 - conecte")
                Err.Clear()
            End Try


            ' The channels from here on do not depend on the network state, the table or the
            ' results above. Each one starts in its own Try, so a failure is logged and the next
            ' one is still tried.
            Try
                eventlog_receiber.WriteEntry("Iniciar  Bosch SIA")
                Receiber_SIA_Bosch.start_bosch_sia()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar start_bosch_sia")
            End Try


            Try
                eventlog_receiber.WriteEntry("Iniciar  DSC Emulator")
                ' The DSC emulator starts after Bosch SIA and before the serial ports. Its failure
                ' is logged with a fixed message, without the exception text.
                DSC_Receiver.conecte_DSC()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar conecte_DSC")
            End Try


            Try
                ' The serial ports are configured in order from one to eight, each on its own. A
                ' failure is logged with the port number, and the next port is still tried.
                receiber_serial.conf_puerto1()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 1")
            End Try


            Try
                receiber_serial.conf_puerto2()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 2")
            End Try


            Try
                receiber_serial.conf_puerto3()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 3")
            End Try


            Try
                receiber_serial.conf_puerto4()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 4")
            End Try


            Try
                receiber_serial.conf_puerto5()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 5")
            End Try


            Try
                receiber_serial.conf_puerto6()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 6")
            End Try


            Try
                receiber_serial.conf_puerto7()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 7")
            End Try

            Try
                receiber_serial.conf_puerto8()
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error  - No se pudo Iniciar Serial 8")
            End Try

        Catch Exception As Exception
            ' Catches anything thrown outside the inner blocks and writes it to both the event log
            ' and errors_log.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(Exception.Message) & " - Iniciar Comunicaciones")
            errors_log(Exception.Message, "Servicio Receiber - Receiber_Tellatra - iniciar_comunicaciones")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Starts the Ademco IP client towards the panel at ip:puerto; tcp_Ademco keeps reading and reconnects by itself.
    ''' </summary>
    Private Sub carga_tcp_ademco(ByVal ip As String, ByVal puerto As Integer)
        ' A new client object is created on every call, and no reference to it is kept here, so
        ' this class cannot stop or reuse it later.
        Dim ademco_ip As New tcp_Ademco
        ademco_ip.ConectarYEscuchar(ip, puerto)
    End Sub

End Class
