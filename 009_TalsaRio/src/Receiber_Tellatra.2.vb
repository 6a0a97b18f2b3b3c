' Records receiver port failures as rows in the temporales table and, for serial ports, then
' reconfigures the failed port. Each routine first reads the partition row for master account
' '0000', partition '001', and copies its account name, partition and number into the new row.
' When that row is missing, fixed monitoring-system labels and partition '001' are written
' instead. The value of idioma selects English or Spanish text. All three share the dbs
' connection, and any exception is logged to the service event log and errors_log rather than
' rethrown.
Imports System.ServiceProcess

Partial Public Class Receiber_Tellatra
    Inherits ServiceBase


    ''' <summary>
    ''' Inserts one failure event for IP reception port 1. The account labels come from the
    ''' '0000'/'001' partition row when that row exists.
    ''' </summary>
    Private Sub registra_falla_ip1()

        ' The recordset is created outside the Try so that the Catch block can close it when a
        ' later step fails.
        Dim rset As New ADODB.Recordset
        Try
            ' Only the first row's fields are read. The dynamic cursor and optimistic lock are
            ' requested, but no row is ever edited here.
            rset.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' EOF right after Open means no partition row matched, so the Else branch writes fixed
            ' labels instead of database values.
            If Not rset.EOF Then
                If idioma = "English" Then
                    ' Now.ToUniversalTime.ToLocalTime returns local time, which is stored as text
                    ' in dd/MM/yyyy and HH:mm:ss form. Copied values have single quotes doubled so
                    ' they stay inside the SQL literal; for example, a name O'Neil becomes
                    ' O''Neil. The other columns are constants: prioridad '1', codigo 'FPRI',
                    ' color '0', empty estado and procedimiento, receptor '01', linea '000'.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rset.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rset.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION PORT IP 1','1','FPRI','FAILURE IP 1 RECEPTION PORT','" & Replace(rset.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')")
                Else
                    ' In the Spanish row, tipo and descripcion hold the same text, while the
                    ' English row words them differently.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rset.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rset.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION IP 1','1','FPRI','FALLA DE PUERTO DE RECEPCION IP 1','" & Replace(rset.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')")
                End If
            Else
                ' Without a partition row, nom_cuenta and particion take fixed monitoring-system
                ' and receiver labels, and num_part is hard-coded to '001'.
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION IP 1 PORT','1','FPRI','FAILURE IP 1 RECEPTION PORT','001','0','','','01','000')")
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION IP 1','1','FPRI','FALLA DE PUERTO DE RECEPCION IP 1','001','0','','','01','000')")
                End If
            End If

            ' The close here runs only on the success path. Any failure jumps to the Catch block,
            ' which performs its own cleanup.
            rset.Close()
            rset = Nothing

        Catch ex As Exception
            ' Open itself may have failed and left the recordset closed. The state check keeps
            ' Close from raising a second error inside the handler.
            If rset IsNot Nothing AndAlso rset.State = ADODB.ObjectStateEnum.adStateOpen Then rset.Close()
            rset = Nothing
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber IP 1")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - reggistra_falla_ip1")
            ' Resets the legacy VB Err object so that no stale error state outlives the handled
            ' exception.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the IP 1 routine, but the text names the internet reception port. The codigo is
    ''' still 'FPRI', so only tipo and descripcion tell the two events apart.
    ''' </summary>
    Private Sub registra_falla_internet()

        Dim rset As New ADODB.Recordset
        Try
            rset.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If Not rset.EOF Then
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rset.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rset.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION INTERNET PORT','1','FPRI','FAILURE INTERNET RECEPTION PORT','" & Replace(rset.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')")
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rset.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rset.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION INTERNET','1','FPRI','FALLA DE PUERTO DE RECEPCION INTERNET','" & Replace(rset.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')")
                End If
            Else
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION INTERNET PORT','1','FPRI','FAILURE INTERNET RECEPTION PORT','001','0','','','01','000')")
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION INTERNET','1','FPRI','FALLA DE PUERTO DE RECEPCION INTERNET','001','0','','','01','000')")
                End If
            End If

            rset.Close()
            rset = Nothing

        Catch ex As Exception
            If rset IsNot Nothing AndAlso rset.State = ADODB.ObjectStateEnum.adStateOpen Then rset.Close()
            rset = Nothing
            ' The event log text identifies which routine failed, because every routine catches
            ' its own exceptions.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber Internet")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_internet")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Logs a failure for serial port puerto and then reconfigures that port. puerto is expected to
    ''' be a digit string from "1" to "8".
    ''' </summary>
    Private Sub registra_falla_serial(ByVal puerto As String)

        ' Declared before the Try so that the Catch block can close it, as in the other routines.
        Dim rset As New ADODB.Recordset
        Try
            rset.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If Not rset.EOF Then
                If idioma = "English" Then
                    ' puerto is embedded in both text columns, with its quotes doubled. For
                    ' example, puerto "3" gives tipo "FAILURE RECEPTION PORT 3" and descripcion
                    ' "FAILURE SERIES 3 RECEPTION PORT".
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rset.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rset.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION PORT " & Replace(puerto, "'", "''") & "','1','FPRI','FAILURE SERIES " & Replace(puerto, "'", "''") & " RECEPTION PORT','" & Replace(rset.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')")
                Else
                    ' The Spanish descripcion adds the word SERIAL before the port number, while
                    ' tipo does not.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rset.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rset.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION " & Replace(puerto, "'", "''") & "','1','FPRI','FALLA DE PUERTO DE RECEPCION SERIAL " & Replace(puerto, "'", "''") & "','" & Replace(rset.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')")
                End If
            Else
                If idioma = "English" Then
                    ' This is the fallback row for when no partition row exists, still carrying
                    ' the port number in both text columns.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION PORT " & Replace(puerto, "'", "''") & "','1','FPRI','FAILURE SERIES " & Replace(puerto, "'", "''") & " RECEPTION PORT','001','0','','','01','000')")
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION " & Replace(puerto, "'", "''") & "','1','FPRI','FALLA DE PUERTO DE RECEPCION SERIAL " & Replace(puerto, "'", "''") & "','001','0','','','01','000')")
                End If
            End If

            rset.Close()
            rset = Nothing

            ' The port is reconfigured only after the row has been inserted and the recordset
            ' closed; if the insert throws, no reconfiguration happens. A value outside "1"
            ' through "8" matches no case, so only the event row is written.
            Select Case puerto
                Case "1"
                    receiber_serial.conf_puerto1()
                Case "2"
                    receiber_serial.conf_puerto2()
                Case "3"
                    receiber_serial.conf_puerto3()
                Case "4"
                    receiber_serial.conf_puerto4()
                Case "5"
                    receiber_serial.conf_puerto5()
                Case "6"
                    receiber_serial.conf_puerto6()
                Case "7"
                    receiber_serial.conf_puerto7()
                Case "8"
                    receiber_serial.conf_puerto8()
            End Select

        Catch ex As Exception
            If rset IsNot Nothing AndAlso rset.State = ADODB.ObjectStateEnum.adStateOpen Then rset.Close()
            rset = Nothing
            ' puerto is appended so the log shows which serial port's handling failed.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Serial " & puerto)
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_serial " & puerto)
            Err.Clear()
        End Try
    End Sub


End Class
