' Records receiver port failures as rows in the temporales table, with one method for each kind of
' failure: IP 3, a caller-named IP port, the ADEMCO IP port and the ADEMCO listen port. Each
' method first reads the particiones row with cuenta_mst '0000' and num_part '001' to take its
' account and partition names. When that row is missing, it writes fixed monitoring-system names
' instead. The shared idioma setting picks the wording: "English" selects English text and any
' other value selects Spanish. Errors raised inside the Try are logged to eventlog_receiber and
' errors_log and are not rethrown to the caller.
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.IO.Ports
Imports ADODB

Partial Public Class Receiber_Tellatra
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Writes one IP 3 port failure row, using the same lookup-then-insert pattern that every
    ''' method in this file uses.
    ''' </summary>
    Public Sub registra_falla_ip3()
        ' The recordset is created before the Try so that the Catch block can still reach it and
        ' close it if Open or an insert fails.
        Dim rs_parti As Recordset = New Recordset

        Try
            ' Only EOF and the fields of the first row are read, so the cursor type matters little
            ' here; the read-only lock keeps this lookup from holding locks on particiones.
            rs_parti.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' When the lookup finds the row, the inserted nom_cuenta, particion and num_part come
            ' from it. Each value has its single quotes doubled so it stays inside its SQL string
            ' literal; for example, a name of O'Brien is sent as 'O''Brien'.
            If Not rs_parti.EOF Then
                If idioma = "English" Then
                    ' The date is formatted as dd/MM/yyyy and the time as HH:mm:ss, both from the
                    ' local clock, because the ToUniversalTime.ToLocalTime round trip returns
                    ' local time. The other columns are fixed: prioridad '1', codigo 'FPRI', color
                    ' '0', empty estado and procedimiento, receptor '01' and linea '000'. The
                    ' failure text goes into both tipo and descripcion.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION IP 3 PORT','1','FPRI','FAILURE IP 3 RECEPTION PORT','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    ' Same row as the English branch; only the wording of tipo and descripcion
                    ' differs, and here both columns hold the same Spanish text.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION IP 3','1','FPRI','FALLA DE PUERTO DE RECEPCION IP 3','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            Else
                ' With no partition row, literal names stand in for the account and partition, and
                ' num_part is written as '001' to match the key the lookup used.
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION IP 3 PORT','1','FPRI','FAILURE IP 3 RECEPTION PORT','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    ' Spanish counterpart of the fallback insert, using SISTEMA DE MONITOREO and
                    ' RECEPTOR as the names.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION IP 3','1','FPRI','FALLA DE PUERTO DE RECEPCION IP 3','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            End If
            ' Close runs on the success path here, and in the Catch block when still open.
            rs_parti.Close()
            rs_parti = Nothing
        Catch ex As Exception
            ' ADO raises an error when Close is called on a recordset that is not open. The State
            ' check therefore skips Close when Open itself was what failed.
            If rs_parti IsNot Nothing AndAlso rs_parti.State = ObjectStateEnum.adStateOpen Then rs_parti.Close()
            rs_parti = Nothing
            ' The message passes through valida_textbox before it reaches the event log, while
            ' errors_log receives the raw message together with a label that names the service,
            ' the class and the method.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber IP 3")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_ip3")
            ' Clears the VB Err object so that no error state from this failure is left for code
            ' that runs after this method.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the failure text around puerto, and puerto is quote-escaped in every place it is
    ''' used. For example, with puerto "2" the English tipo is 'FAILURE RECEPTION 2 IP PORT' and the
    ''' descripcion is 'FAILURE 2 IP RECEPTION PORT'. The Spanish text puts 'FALLA DE PUERTO DE
    ''' RECEPCION 2 IP' in both columns.
    ''' </summary>
    Public Sub registra_falla_puerto(ByVal puerto As String)
        Dim rs_parti As Recordset = New Recordset

        Try
            ' This is the same partition lookup as in registra_falla_ip3, so the account row used
            ' does not depend on puerto.
            rs_parti.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs_parti.EOF Then
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION " & Replace(puerto, "'", "''") & " IP PORT','1','FPRI','FAILURE " & Replace(puerto, "'", "''") & " IP RECEPTION PORT','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION " & Replace(puerto, "'", "''") & " IP','1','FPRI','FALLA DE PUERTO DE RECEPCION " & Replace(puerto, "'", "''") & " IP','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            Else
                If idioma = "English" Then
                    ' The fallback row also carries puerto in its text, so the port can be
                    ' identified even when no partition row exists.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION " & Replace(puerto, "'", "''") & " IP PORT','1','FPRI','FAILURE " & Replace(puerto, "'", "''") & " IP RECEPTION PORT','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION " & Replace(puerto, "'", "''") & " IP','1','FPRI','FALLA DE PUERTO DE RECEPCION " & Replace(puerto, "'", "''") & " IP','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            End If
            rs_parti.Close()
            rs_parti = Nothing
        Catch ex As Exception
            If rs_parti IsNot Nothing AndAlso rs_parti.State = ObjectStateEnum.adStateOpen Then rs_parti.Close()
            rs_parti = Nothing
            ' These log labels match those of registra_falla_ademco, and puerto is not included in
            ' them, so log entries from the two methods read the same.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber ADEMCO IP ")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_Ademco_IP")
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Writes an ADEMCO IP port failure row. The text is fixed, and the row structure and the
    ''' fallback are the same as in registra_falla_ip3.
    ''' </summary>
    Public Sub registra_falla_ademco()
        Dim rs_parti As Recordset = New Recordset

        Try
            ' The lookup is identical to the one in the other methods; only the failure wording
            ' differs.
            rs_parti.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs_parti.EOF Then
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION ADEMCO IP PORT','1','FPRI','FAILURE ADEMCO IP RECEPTION PORT','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION ADEMCO IP','1','FPRI','FALLA DE PUERTO DE RECEPCION ADEMCO IP','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            Else
                If idioma = "English" Then
                    ' Without a partition row, the English fallback uses MONITORING SYSTEM and
                    ' RECEIVER together with the fixed ADEMCO text.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION ADEMCO IP PORT','1','FPRI','FAILURE ADEMCO IP RECEPTION PORT','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION ADEMCO IP','1','FPRI','FALLA DE PUERTO DE RECEPCION ADEMCO IP','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            End If
            rs_parti.Close()
            rs_parti = Nothing
        Catch ex As Exception
            ' Close runs only when the recordset is still open, so a failure inside Open does not
            ' trigger a second ADO error from Close.
            If rs_parti IsNot Nothing AndAlso rs_parti.State = ObjectStateEnum.adStateOpen Then rs_parti.Close()
            rs_parti = Nothing
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber ADEMCO IP ")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_Ademco_IP")
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Writes an ADEMCO listen port failure row. The word LISTEN, or ESCUCHA in Spanish, appears in
    ''' a different column depending on which branch runs.
    ''' </summary>
    Public Sub registra_falla_ademco_listen()
        Dim rs_parti As Recordset = New Recordset

        Try
            rs_parti.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs_parti.EOF Then
                If idioma = "English" Then
                    ' When the partition row is found, tipo holds the plain ADEMCO IP text and
                    ' descripcion adds LISTEN. In Spanish, descripcion adds ESCUCHA instead.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION ADEMCO IP PORT','1','FPRI','FAILURE ADEMCO LISTEN IP RECEPTION PORT','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & Replace(rs_parti.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & Replace(rs_parti.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION ADEMCO IP','1','FPRI','FALLA DE PUERTO DE RECEPCION ADEMCO ESCUCHA IP','" & Replace(rs_parti.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            Else
                If idioma = "English" Then
                    ' When no partition row is found, the columns are reversed: tipo carries
                    ' LISTEN and descripcion is the plain ADEMCO IP text. Anything that filters on
                    ' tipo or descripcion therefore sees different values depending on whether the
                    ' partition row exists.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION ADEMCO LISTEN IP PORT','1','FPRI','FAILURE ADEMCO IP RECEPTION PORT','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                Else
                    ' The Spanish fallback follows the same reversal as the English one: tipo
                    ' holds the ESCUCHA text and descripcion the plain ADEMCO IP text.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION ADEMCO ESCUCHA IP','1','FPRI','FALLA DE PUERTO DE RECEPCION ADEMCO IP','001','0','','','01','000')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
                End If
            End If
            rs_parti.Close()
            rs_parti = Nothing
        Catch ex As Exception
            If rs_parti IsNot Nothing AndAlso rs_parti.State = ObjectStateEnum.adStateOpen Then rs_parti.Close()
            rs_parti = Nothing
            ' The event log label names ADEMCO LISTEN IP, so these entries can be told apart from
            ' those written by registra_falla_ademco.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber ADEMCO LISTEN IP ")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_Ademco_Listen_IP")
            ' Err.Clear runs after both log writes. Any exception thrown by valida_textbox or
            ' errors_log escapes before this line is reached.
            Err.Clear()
        End Try

    End Sub

End Class
