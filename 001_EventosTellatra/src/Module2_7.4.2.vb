' Routes one GPS-tag alarm event to the queue, to history or to nowhere, depending on two lookups.
' The event's tag is first looked up in tag_gprs, and its station number in deshabilita_est.
' Unknown or unnamed tags are queued through temp_dat_id_m7 without a name. Named tags on a
' station with no deshabilita_est row are queued with the name, and a background thread is started
' for the notification. Named tags on a listed station go straight to history through hist_dat_id.
' Both ADODB recordsets share the module connection dbs and are closed before the function
' returns.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports ADODB
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Threading
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.ServiceProcess
Imports System.Data.SqlClient

Imports System.Net.Mail

Partial Module Module2_7


    ''' <summary>
    ''' Handles one alarm-button event from a GPS tag. Returns True once the event is handled, and
    ''' False on failures.
    ''' </summary>
    Private Function baston_gprs(ByVal cuenta_bt_gprs_m7 As String, ByVal nom_cuenta_bt_gprs_m7 As String, ByVal num_part_bt_gprs_m7 As String, ByVal codigo_bt_gprs_m7 As String, ByVal us_zn_bt_gprs_m7 As String, ByVal tag_gprs_m7 As String, ByVal num_est_bt_gprs_m7 As String, ByVal tipo_bt_gprs_m7 As String, ByVal prioridad_bt_gprs_m7 As String, ByVal descripcion_bt_gprs_m7 As String, ByVal particion_bt_gprs_m7 As String, ByVal canal_bt_gprs_m7 As String, ByVal procedimiento_bt_gprs_m7 As String, ByVal receptor_bt_gprs_m7 As String, ByVal linea_bt_gprs_m7 As String, ByVal no_busca_zona_bt_gprs_m7 As String, ByVal fecha_g_bt_gprs_m7 As String, ByVal hora_g_bt_gprs_m7 As String, ByVal longitud_bt_gprs_m7 As String, ByVal latitud_bt_gprs_m7 As String) As Boolean
        ' Starts as Nothing so the cleanup steps can tell whether the station query was ever
        ' opened.
        Dim rs_buscaestado As ADODB.Recordset = Nothing
        Dim rs_tag_gprs_m7 As New ADODB.Recordset
        Try

            ' Single quotes in the tag are doubled so the value stays inside the SQL literal, e.g.
            ' O'1 is sent as 'O''1'.
            rs_tag_gprs_m7.Open("select * from tag_gprs where  tag_gprs = '" & Replace(tag_gprs_m7, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_tag_gprs_m7.EOF Then

                Try
                    ' The code gets the channel appended in parentheses, and the description gets
                    ' the user/zone, e.g. "Panic - (5)". A failure here is logged and swallowed,
                    ' so the function still returns True.
                    temp_dat_id_m7(New String() {cuenta_bt_gprs_m7, nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7 & " - (" & canal_bt_gprs_m7 & ")", descripcion_bt_gprs_m7 & " - (" & us_zn_bt_gprs_m7 & ")", num_part_bt_gprs_m7, num_est_bt_gprs_m7, "", procedimiento_bt_gprs_m7, receptor_bt_gprs_m7, linea_bt_gprs_m7, "", Nothing})


                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - BastronGprs TempId")
                End Try
            Else
                ' A known tag with a null or blank name is queued without a name, as an unknown
                ' tag is, and not written to history.
                If Not IsDBNull(rs_tag_gprs_m7.Fields("nombre").Value) And rs_tag_gprs_m7.Fields("nombre").Value.ToString <> "" Then

                    rs_buscaestado = New ADODB.Recordset
                    ' Only whether a row exists for this station number is used; no field of it is
                    ' read.
                    rs_buscaestado.Open("select * from deshabilita_est where numero = '" & Replace(num_est_bt_gprs_m7, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    ' No row means the event is treated as live: it is queued with the tag name
                    ' and the notification thread is started.
                    If rs_buscaestado.EOF Then
                        temp_dat_id_m7(New String() {cuenta_bt_gprs_m7, nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7 & " - (" & canal_bt_gprs_m7 & ")", descripcion_bt_gprs_m7 & " - " & rs_tag_gprs_m7.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m7 & ")", num_part_bt_gprs_m7, num_est_bt_gprs_m7, "", procedimiento_bt_gprs_m7, receptor_bt_gprs_m7, linea_bt_gprs_m7, "", Nothing})
                        ' thread_sms_whats is a module-level field reassigned on every call, so it
                        ' refers only to the latest thread; earlier threads keep running on their
                        ' own.
                        thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
                        ' The values go as one object array, so the thread method must read them
                        ' by these positions. The tag name is taken here, while the recordset is
                        ' still open.
                        thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m7, num_part_bt_gprs_m7, nom_cuenta_bt_gprs_m7, tag_gprs_m7, longitud_bt_gprs_m7, latitud_bt_gprs_m7, fecha_g_bt_gprs_m7, hora_g_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7, descripcion_bt_gprs_m7, particion_bt_gprs_m7, us_zn_bt_gprs_m7, rs_tag_gprs_m7.Fields("nombre").Value.ToString, Nothing})

                    Else
                        ' A listed station skips the queue and the event is written straight to
                        ' history as auto-dispatched. The English note is used only when idioma is
                        ' exactly "English", and the Spanish one otherwise.
                        If idioma = "English" Then
                            ' Time and date come from the server's current local clock, not from
                            ' the GPS fecha/hora values, and hora_mon is prefixed to the note.
                            hist_dat_id(New String() {cuenta_bt_gprs_m7, num_part_bt_gprs_m7, codigo_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, descripcion_bt_gprs_m7 & " - " & rs_tag_gprs_m7.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m7 & ")", nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m7, linea_bt_gprs_m7, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_bt_gprs_m7, num_part_bt_gprs_m7, codigo_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, descripcion_bt_gprs_m7 & " - " & rs_tag_gprs_m7.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m7 & ")", nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m7, linea_bt_gprs_m7, Nothing})
                        End If
                    End If
                    ' Closing and clearing the recordset here means the later check after this If
                    ' block finds Nothing and does nothing.
                    If Not rs_buscaestado Is Nothing Then
                        If rs_buscaestado.State > 0 Then rs_buscaestado.Close()
                        rs_buscaestado = Nothing
                    End If
                Else
                    Try
                        temp_dat_id_m7(New String() {cuenta_bt_gprs_m7, nom_cuenta_bt_gprs_m7, particion_bt_gprs_m7, tipo_bt_gprs_m7, prioridad_bt_gprs_m7, codigo_bt_gprs_m7 & " - (" & canal_bt_gprs_m7 & ")", descripcion_bt_gprs_m7 & " - (" & us_zn_bt_gprs_m7 & ")", num_part_bt_gprs_m7, num_est_bt_gprs_m7, "", procedimiento_bt_gprs_m7, receptor_bt_gprs_m7, linea_bt_gprs_m7, "", Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.7 - BastronGprs TempId")
                    End Try
                End If
                If Not rs_buscaestado Is Nothing Then
                    If rs_buscaestado.State > 0 Then rs_buscaestado.Close()
                    rs_buscaestado = Nothing
                End If
            End If

            If Not rs_tag_gprs_m7 Is Nothing Then
                If rs_tag_gprs_m7.State > 0 Then rs_tag_gprs_m7.Close()
                rs_tag_gprs_m7 = Nothing
            End If
            ' This is reached only when no exception escapes; the catch path leaves the return
            ' value at its default, False.
            baston_gprs = True

        Catch ex As Exception
            Err.Clear()
            ' Account, partition, code and description are added so the failing event can be
            ' traced from the log.
            errors_log(ex.Message, "Servidor - Module2.7 - GRPS Event" & cuenta_bt_gprs_m7 & " - " & nom_cuenta_bt_gprs_m7 & " num_part: " & num_part_bt_gprs_m7 & " codigo: " & codigo_bt_gprs_m7 & " particion:" & particion_bt_gprs_m7 & " descrip: " & descripcion_bt_gprs_m7)
            ' On failure the recordsets are only closed, not set to Nothing; both are locals and
            ' go out of scope with the function.
            If Not rs_buscaestado Is Nothing Then
                If rs_buscaestado.State > 0 Then rs_buscaestado.Close()
            End If
            If Not rs_tag_gprs_m7 Is Nothing Then
                If rs_tag_gprs_m7.State > 0 Then rs_tag_gprs_m7.Close()
            End If
        End Try
    End Function
End Module
