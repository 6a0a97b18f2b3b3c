' Records a receiver-port failure as one alarm row in the temporales table, with one method for
' each port text: RISCO, NETIO, SIA and SIA AJAX. Each method looks up partition 001 of account
' 0000 through the shared connection dbs. If that row exists, its account name, partition label
' and partition number go into the alarm; otherwise fixed system names are written. The shared
' idioma value picks English or Spanish wording, and every insert uses the same 15-column layout
' with priority '1' and code 'FPRI'. Any error goes to eventlog_receiber and errors_log and is
' then swallowed, so dbs must already be open for a row to be written.
Imports System.Net.Sockets
Imports System.ServiceProcess

Partial Public Class Receiber_Tellatra
    Inherits System.ServiceProcess.ServiceBase

#Region "Registra Eventos de Falla en Receiber"

    ''' <summary>
    ''' Writes one receiver-failure alarm for the monitoring account '0000' into temporales. Any
    ''' error is logged and swallowed, so the caller carries on whether or not the row was written.
    ''' </summary>
    Sub registra_falla_risco()
        ' The recordset is created before the Try so the Catch block can still read its State and
        ' close it.
        Dim rs_eventos As New ADODB.Recordset
        Try
            ' Only the first matching row is read. Partition 001 of account 0000 supplies the
            ' account name and partition label when it exists.
            rs_eventos.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' With no matching partition row, the fallback branch below writes fixed names and
            ' num_part '001' instead.
            If Not rs_eventos.EOF Then
                ' Only the exact text "English" selects English wording; any other value of idioma
                ' gives the Spanish text.
                If idioma = "English" Then
                    ' The VALUES list must keep the same 15 positions as the column list. Adding
                    ' or moving a column means editing every INSERT in this region.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION RISCO PORT','1','FPRI','FAILURE RISCO RECEPTION PORT','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' This is the Spanish branch. It writes the same fields in the same order, and
                    ' only tipo and descripcion differ. Here both columns hold one identical text,
                    ' while the English branch swaps word order between them ('FAILURE RECEPTION
                    ' RISCO PORT' versus 'FAILURE RISCO RECEPTION PORT').
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION RISCO','1','FPRI','FALLA DE PUERTO DE RECEPCION RISCO','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            Else
                ' The fallback names are literals with no quotes inside, so no escaping is needed
                ' here.
                If idioma = "English" Then
                    ' The trailing values map in order to color '0', estado and procedimiento
                    ' empty, receptor '01' and linea '000'. They are the same in every branch of
                    ' all four methods. The '0000' literal closes its quote at the start of the
                    ' next string fragment.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                                "','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION RISCO PORT','1','FPRI','FAILURE RISCO RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' Fecha and hora come from Now.ToUniversalTime.ToLocalTime, which comes back
                    ' to local time. A failure at 14:05:09 therefore stores hora '14:05:09', with
                    ' fecha written day first, then month, then four-digit year.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                            "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                            "','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION RISCO','1','FPRI','FALLA DE PUERTO DE RECEPCION RISCO','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            End If


            ' Close is reached only when the open and the insert both succeed.
            rs_eventos.Close()
            ' The reference is released once the recordset is closed. The recordset is used only
            ' inside this method.
            rs_eventos = Nothing
        Catch myerror As Exception
            ' The State check skips Close when Open itself threw, because closing an unopened
            ' recordset would raise a second error inside the Catch.
            If rs_eventos.State = ADODB.ObjectStateEnum.adStateOpen Then rs_eventos.Close()
            rs_eventos = Nothing
            ' The port name in these log texts is the only way to tell which registration method
            ' failed.
            eventlog_receiber.WriteEntry("Error " & valida_textbox(myerror.Message) & " - Registra Evento Falla Receiber RISCO")
            ' errors_log gets the raw exception message, while the event log text passes through
            ' valida_textbox first. The second argument names service, class and method in one
            ' dash-separated string.
            errors_log(myerror.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_RISCO")
            ' Resets the VB Err object, so no state from this failure is left for later code that
            ' checks Err.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as registra_falla_risco, with NETIO in the texts. Keep the four methods
    ''' in step when changing columns or values.
    ''' </summary>
    Sub registra_falla_netio()
        ' The recordset is declared outside the Try for the same reason as in
        ' registra_falla_risco: the Catch needs it.
        Dim rs_eventos As New ADODB.Recordset
        Try
            ' This lookup is the same as in the other three methods. A change to which account or
            ' partition supplies the names should be made in all four.
            rs_eventos.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' At EOF no partition row was found, so the fixed-name branch runs and the alarm is
            ' still written.
            If Not rs_eventos.EOF Then
                If idioma = "English" Then
                    ' Values copied from the partition row have each single quote doubled before
                    ' they go between quotes. For example, a name Bodega 'Norte' becomes Bodega
                    ' ''Norte'', so the SQL literal stays intact.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION NETIO PORT','1','FPRI','FAILURE NETIO RECEPTION PORT','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' This is the Spanish form of the insert above, with the NETIO text in both
                    ' tipo and descripcion.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION NETIO','1','FPRI','FALLA DE PUERTO DE RECEPCION NETIO','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            Else
                If idioma = "English" Then
                    ' The fallback fills nom_cuenta and particion with fixed English names and
                    ' fixes num_part at '001', matching the partition that was looked up.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                                "','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION NETIO PORT','1','FPRI','FAILURE NETIO RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' These are the Spanish fixed names for the same fallback. The indentation
                    ' differs, but the column order is unchanged.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                            "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                            "','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION NETIO','1','FPRI','FALLA DE PUERTO DE RECEPCION NETIO','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            End If


            ' This is reached only after both the lookup and the insert succeed. An error in
            ' either one jumps to the Catch with the recordset possibly still open.
            rs_eventos.Close()
            rs_eventos = Nothing
        Catch myerror As Exception
            ' An open recordset is closed before logging, so a failed insert does not leave the
            ' lookup cursor on dbs.
            If rs_eventos.State = ADODB.ObjectStateEnum.adStateOpen Then rs_eventos.Close()
            rs_eventos = Nothing
            eventlog_receiber.WriteEntry("Error " & valida_textbox(myerror.Message) & " - Registra Evento Falla Receiber RISCO")
            ' The error is logged and not rethrown, so the caller cannot tell from this method
            ' whether the alarm row was stored.
            errors_log(myerror.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_RISCO")
            ' Clearing Err leaves no error number behind for later code in the service that checks
            ' Err.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as registra_falla_risco, with SIA in the texts. Keep the four methods in
    ''' step when changing columns or values.
    ''' </summary>
    Sub registra_falla_sia()
        ' The recordset is declared before the Try so the Catch can check and close it.
        Dim rs_eventos As New ADODB.Recordset
        Try
            ' The dynamic cursor with optimistic locking is requested even though the row is only
            ' read. Only the first row's fields are used.
            rs_eventos.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' When partition 001 of account 0000 is missing, this skips to the fixed-name inserts
            ' instead of failing.
            If Not rs_eventos.EOF Then
                If idioma = "English" Then
                    ' The English tipo is 'FAILURE RECEPTION SIA PORT' and the English descripcion
                    ' is 'FAILURE SIA RECEPTION PORT'. Any code matching on either text must use
                    ' the exact wording.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION SIA PORT','1','FPRI','FAILURE SIA RECEPTION PORT','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' The Spanish branch repeats the same text in tipo and descripcion.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION SIA','1','FPRI','FALLA DE PUERTO DE RECEPCION SIA','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            Else
                If idioma = "English" Then
                    ' The fallback English names are 'MONITORING SYSTEM' for nom_cuenta and
                    ' 'RECEIVER' for particion.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                                "','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION SIA PORT','1','FPRI','FAILURE SIA RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' The fallback Spanish names are 'SISTEMA DE MONITOREO' and 'RECEPTOR'. The
                    ' idioma test is an exact match, so any value other than "English" lands here.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                            "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                            "','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION SIA','1','FPRI','FALLA DE PUERTO DE RECEPCION SIA','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            End If


            ' The recordset is closed after the insert, so the lookup cursor stays open while the
            ' row is written on the same connection.
            rs_eventos.Close()
            rs_eventos = Nothing
        Catch myerror As Exception
            ' The guard avoids calling Close on a recordset that never opened.
            If rs_eventos.State = ADODB.ObjectStateEnum.adStateOpen Then rs_eventos.Close()
            rs_eventos = Nothing
            eventlog_receiber.WriteEntry("Error " & valida_textbox(myerror.Message) & " - Registra Evento Falla Receiber SIA")
            ' The method name passed here lets SIA failures be told apart from the other ports in
            ' errors_log.
            errors_log(myerror.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_SIA")
            ' Err is reset after both log writes, so the next code starts with no error pending.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as registra_falla_risco, with SIA AJAX in the texts. Keep the four
    ''' methods in step when changing columns or values.
    ''' </summary>
    Sub registra_falla_sia_ajax()
        ' The recordset is declared outside the Try, matching the other three methods.
        Dim rs_eventos As New ADODB.Recordset
        Try
            ' This lookup is shared with the other ports. Only the first row returned is read,
            ' even if duplicates exist.
            rs_eventos.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rs_eventos.EOF Then
                If idioma = "English" Then
                    ' The port text here has two words, SIA AJAX, so these tipo and descripcion
                    ' values are the longest in the region. Any length limit on those columns
                    ' applies to this insert first.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                                Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                                Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FAILURE RECEPTION SIA AJAX PORT','1','FPRI','FAILURE SIA AJAX RECEPTION PORT','" & _
                                Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' This is the Spanish form, with 'FALLA DE PUERTO DE RECEPCION SIA AJAX' in
                    ' both tipo and descripcion.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                               "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000','" & _
                               Replace(rs_eventos.Fields("nom_cuenta").Value.ToString, "'", "''") & "','" & _
                               Replace(rs_eventos.Fields("particion").Value.ToString, "'", "''") & "','FALLA DE PUERTO DE RECEPCION SIA AJAX','1','FPRI','FALLA DE PUERTO DE RECEPCION SIA AJAX','" & _
                               Replace(rs_eventos.Fields("num_part").Value.ToString, "'", "''") & "','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            Else
                If idioma = "English" Then
                    ' In the fallback, num_part is written as '001' even though no partition row
                    ' was found.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                                "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                                "','MONITORING SYSTEM','RECEIVER','FAILURE RECEPTION SIA AJAX PORT','1','FPRI','FAILURE SIA AJAX RECEPTION PORT','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                Else
                    ' This is the Spanish fallback with the fixed names, and it ends with the same
                    ' trailing values as every other insert.
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) " & _
                            "VALUES('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','0000" & _
                            "','SISTEMA DE MONITOREO','RECEPTOR','FALLA DE PUERTO DE RECEPCION SIA AJAX','1','FPRI','FALLA DE PUERTO DE RECEPCION SIA AJAX','001','0','','','01','000')", , ADODB.CommandTypeEnum.adCmdText)
                End If
            End If


            ' This close runs only on the success path. The Catch below handles the failure path.
            rs_eventos.Close()
            rs_eventos = Nothing
        Catch myerror As Exception
            ' The recordset is closed only if Open succeeded and left it in the open state.
            If rs_eventos.State = ADODB.ObjectStateEnum.adStateOpen Then rs_eventos.Close()
            rs_eventos = Nothing
            eventlog_receiber.WriteEntry("Error " & valida_textbox(myerror.Message) & " - Registra Evento Falla Receiber SIA")
            ' The method name given here identifies the SIA AJAX method in errors_log.
            errors_log(myerror.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_SIA AJAX")
            ' Err is cleared so the failure leaves no error number behind for code that runs after
            ' this method returns.
            Err.Clear()
        End Try
    End Sub

#End Region

End Class
