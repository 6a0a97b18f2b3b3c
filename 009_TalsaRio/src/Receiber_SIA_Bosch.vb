''' <summary>
''' Bosch SIA receivers, channels 1 and 2 (puerto_ip.puerto/puerto1 with puerto_sia_bosch_1/2 = 'True'). Called by
''' iniciar_comunicaciones ("Iniciar Bosch SIA") and carga_ip's SIA BOSCH checks; it uses what Module1 keeps for it
''' (rst_sia_bosch, procesa_SIA, contador_SIA_bosch_1/2). The Bosch channels are received
''' by Receiber.exe, which receiber_ip1/receiber_ip2 start for them; its frames reach receiber_serial with canal
''' 'SIA BOSCH 1' or 'SIA BOSCH 2'. The thread started here follows those rows and resets the channel's counter, so
''' carga_ip records a failure only for a channel that stays silent; conecte_SIA_Bosch then starts the program again.
''' </summary>
Module Receiber_SIA_Bosch

    Private thread_bosch As Threading.Thread

    Friend Sub start_bosch_sia()
        If thread_bosch IsNot Nothing AndAlso thread_bosch.IsAlive Then Exit Sub
        thread_bosch = New Threading.Thread(AddressOf sigue_bosch_sia) With {.IsBackground = True}
        thread_bosch.Start()
    End Sub

    Friend Sub conecte_SIA_Bosch()
        Try
            If Process.GetProcessesByName("Receiber").Length = 0 Then
                Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\Receiber.exe", 6)
            End If
        Catch ex As Exception
            eventlog_receiber.WriteEntry("Receiber SIA BOSCH Error Iniciar Proceso: " & ex.Message)
            errors_log(ex.Message, "Servicio Receiber - Receiber_SIA_Bosch - conecte_SIA_Bosch")
        End Try
        start_bosch_sia()
    End Sub

    Private Sub sigue_bosch_sia()
        Do
            Try
                ' The first pass only notes where the table ends; later passes read the rows added since.
                rst_sia_bosch = New ADODB.Recordset
                If procesa_SIA = 0 Then
                    rst_sia_bosch.Open("select coalesce(max(id), 0) as id, '' as canal from receiber_serial", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Else
                    Dim cmd As New ADODB.Command
                    cmd.ActiveConnection = dbs
                    cmd.CommandText = "select id, canal from receiber_serial where canal like 'SIA BOSCH%' and id > ? order by id"
                    cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, procesa_SIA))
                    rst_sia_bosch.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                End If
                Do While Not rst_sia_bosch.EOF
                    If rst_sia_bosch.Fields("canal").Value.ToString = "SIA BOSCH 1" Then contador_SIA_bosch_1 = 0
                    If rst_sia_bosch.Fields("canal").Value.ToString = "SIA BOSCH 2" Then contador_SIA_bosch_2 = 0
                    procesa_SIA = Math.Max(1, CInt(rst_sia_bosch.Fields("id").Value))
                    rst_sia_bosch.MoveNext()
                Loop
                rst_sia_bosch.Close()
            Catch ex As Exception
                errors_log(ex.Message, "Servicio Receiber - Receiber_SIA_Bosch - sigue_bosch_sia")
            End Try
            Threading.Thread.Sleep(5000)
        Loop
    End Sub

End Module
