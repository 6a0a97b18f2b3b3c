' Writes receiver port failure alarms as rows in the temporales table for the SIA Bosch, GPRS and
' IP 2 reception ports, using the shared dbs connection. Each routine first reads partition 001 of
' account 0000 from particiones. If that row exists, its nom_cuenta, particion and num_part are
' copied into the alarm; otherwise fixed monitoring-system texts and partition 001 are used. The
' idioma value picks the wording: exactly "English" gives English texts, and any other value gives
' Spanish. Errors inside each Try are logged rather than passed to the caller.
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports System.IO.File

Partial Public Class Receiber_Tellatra
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Public entry for a SIA Bosch port failure; unlike the other two routines it takes the port
    ''' number and a format text. For example, puerto 2 and formato "X" give tipo "FAILURE RECEPTION
    ''' SIA BOSCH PORT2" in English and codigo "FPRI - X".
    ''' </summary>
    Sub registra_falla_sia_Bosch(ByVal puerto As Integer, ByVal formato As String)

        ' Declared before the Try so the Catch block can still reach it and close it if it was
        ' opened.
        Dim rs As New ADODB.Recordset
        Try

            ' Read-only query for the fixed account 0000, partition 001. If several rows match,
            ' only the first one is read, because the code never moves past the current record.
            rs.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' EOF is False only when at least one partition row was found, so the alarm can reuse
            ' that account's real names.
            If rs.EOF = False Then
                If idioma = "English" Then
                    ' Every text value taken from the record, and formato, has its single quotes
                    ' doubled so it stays inside its SQL literal. For example, O'Neil is written
                    ' as O''Neil. The port number is appended directly to the tipo text.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & rs.Fields("nom_cuenta").Value.ToString.Replace("'", "''") & "','" & rs.Fields("particion").Value.ToString.Replace("'", "''") & "','FAILURE RECEPTION SIA BOSCH PORT" & puerto & "','1','FPRI - " & Strings.Replace(formato, "'", "''") & "','FAILURE SIA BOSCH RECEPTION PORT','" & rs.Fields("num_part").Value.ToString.Replace("'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' Spanish wording. In both languages only tipo carries the port number;
                    ' descripcion stays fixed, so rows for different ports differ only in tipo and
                    ' codigo.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & rs.Fields("nom_cuenta").Value.ToString.Replace("'", "''") & "','" & rs.Fields("particion").Value.ToString.Replace("'", "''") & "','FALLA DE PUERTO DE RECEPCION SIA BOSCH" & puerto & "','1','FPRI - " & Strings.Replace(formato, "'", "''") & "','FALLA DE PUERTO DE RECEPCION SIA BOSCH','" & rs.Fields("num_part").Value.ToString.Replace("'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If

            Else
                ' No partition row exists, so fixed names and num_part '001' are written instead.
                ' Rows still land under account 0000 and can be read the same way.
                If idioma = "English" Then
                    ' formato is still escaped here because it comes from the caller, while every
                    ' other value in this statement is a literal.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION SIA BOSCH PORT" & puerto & "','1','FPRI - " & Strings.Replace(formato, "'", "''") & "','FAILURE SIA BOSCH RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' The Spanish fallback has the same column order and the same fixed values
                    ' (prioridad '1', color '0', receptor '01', linea '000') as the other three
                    ' statements.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION SIA BOSCH" & puerto & "','1','FPRI - " & Strings.Replace(formato, "'", "''") & "','FALLA DE PUERTO DE RECEPCION SIA BOSCH','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If

            End If
            ' Closing and then clearing rs means the cleanup check in the Catch block has nothing
            ' left to close if a later step fails.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' The state check is needed because the exception may come from rs.Open itself.
            ' Closing a recordset that never opened would raise a second error inside the handler.
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            rs = Nothing
            ' The event log gets the message after it passes through valida_textbox, while
            ' errors_log below receives the raw ex.Message.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber SIA")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_SIA")
            ' Resets the Visual Basic Err object so this handled failure does not stay visible to
            ' code that checks Err later.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup-then-insert flow as the SIA routine, but with no parameters. codigo is the fixed
    ''' 'FPRI', and no port number is added to tipo.
    ''' </summary>
    Private Sub registra_falla_gprs()

        ' RecordsetClass is created directly here, whereas the SIA routine uses the Recordset
        ' interface; Open, Fields, Close and State are used the same way.
        Dim rs As New ADODB.RecordsetClass
        Try

            rs.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                If idioma = "English" Then
                    ' Partition values are escaped because they come from the database. The GPRS
                    ' texts are literals and need no escaping.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & rs.Fields("nom_cuenta").Value.ToString.Replace("'", "''") & "','" & rs.Fields("particion").Value.ToString.Replace("'", "''") & "','FAILURE RECEPTION GPRS PORT','1','FPRI','FAILURE GPRS RECEPTION PORT','" & rs.Fields("num_part").Value.ToString.Replace("'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & rs.Fields("nom_cuenta").Value.ToString.Replace("'", "''") & "','" & rs.Fields("particion").Value.ToString.Replace("'", "''") & "','FALLA DE PUERTO DE RECEPCION GPRS','1','FPRI','FALLA DE PUERTO DE RECEPCION GPRS','" & rs.Fields("num_part").Value.ToString.Replace("'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If

            Else
                If idioma = "English" Then
                    ' Fallback row used when account 0000 has no partition 001, with English
                    ' monitoring-system names.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION GPRS PORT','1','FPRI','FAILURE GPRS RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION GPRS','1','FPRI','FALLA DE PUERTO DE RECEPCION GPRS','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If

            End If
            ' Releasing the recordset before leaving the Try keeps the Catch cleanup from acting
            ' on it.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' The recordset is closed only if it is still open, which covers failures both before
            ' and after Open.
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            rs = Nothing
            ' The event-log text names GPRS so entries can be told apart from the SIA and IP 2
            ' routines.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber GPRS")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_gprs")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' IP 2 port failure alarm; it matches the GPRS routine except for the tipo and descripcion
    ''' texts.
    ''' </summary>
    Private Sub registra_falla_ip2()

        Dim rs As New ADODB.RecordsetClass
        Try

            ' The same fixed partition lookup as the other two routines, so all three attach their
            ' alarms to one account row when it exists.
            rs.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & rs.Fields("nom_cuenta").Value.ToString.Replace("'", "''") & "','" & rs.Fields("particion").Value.ToString.Replace("'", "''") & "','FAILURE RECEPTION IP 2 PORT','1','FPRI','FAILURE IP 2 RECEPTION PORT','" & rs.Fields("num_part").Value.ToString.Replace("'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & rs.Fields("nom_cuenta").Value.ToString.Replace("'", "''") & "','" & rs.Fields("particion").Value.ToString.Replace("'", "''") & "','FALLA DE PUERTO DE RECEPCION IP 2','1','FPRI','FALLA DE PUERTO DE RECEPCION IP 2','" & rs.Fields("num_part").Value.ToString.Replace("'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If

            Else
                If idioma = "English" Then
                    ' No partition row was found, so the fixed English names and num_part '001'
                    ' are written.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION IP 2 PORT','1','FPRI','FAILURE IP 2 RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION IP 2','1','FPRI','FALLA DE PUERTO DE RECEPCION IP 2','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            End If
            ' Normal-path cleanup; setting rs to Nothing also makes the IsNot Nothing test in the
            ' Catch block skip the close.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            rs = Nothing
            ' As in the other routines, only the event-log copy of the message passes through
            ' valida_textbox.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber IP 2")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_ip2")
            Err.Clear()
        End Try
    End Sub
End Class
