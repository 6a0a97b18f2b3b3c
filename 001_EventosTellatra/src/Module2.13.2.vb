' Handles a received CID auto-test signal for one account and partition. It resets that pair's
' autotest timer row, or creates the row if none exists, and writes a history entry labelled as an
' automatic system dispatch. It then clears pending temp entries of type "ATNR" and hands a
' notification array to a background thread. It relies on the shared dbs connection, the idioma
' setting, eventlog_control and the module-level thread_sms_whats field.
Imports ADODB
Imports System.Threading


Partial Module Module2

#Region "AutoTest CID"

    ''' <summary>
    ''' The arguments are positional, indexes 0 to 11 in the order read below. If fewer than twelve
    ''' are passed, the IndexOutOfRangeException falls to the outer Catch and nothing is written.
    ''' </summary>
    Private Sub autotest_CID(ParamArray array_test_m0() As Object)

        Dim cuenta_mst As Object = array_test_m0(0)
        Dim num_part As Object = array_test_m0(1)
        Dim codigo As Object = array_test_m0(2)
        Dim zona As Object = array_test_m0(3)
        Dim mensaje As Object = array_test_m0(4)
        Dim descrip As Object = array_test_m0(5)
        Dim tipo_alarma As Object = array_test_m0(6)
        Dim cid As Object = array_test_m0(7)
        Dim partition As Object = array_test_m0(8)
        Dim dia As Object = array_test_m0(9)
        Dim addr As Object = array_test_m0(10)
        Dim andr As Object = array_test_m0(11)

        Dim rs_at As Recordset = New Recordset
        ' The declaration gives four slots, 0 to 3. Only 0 to 2 are set, and they stay empty, so
        ' the notification array always gets blank strings at indexes 11 to 13.
        Dim rs_cliente(3) As String

        rs_cliente(0) = ""
        rs_cliente(1) = ""
        rs_cliente(2) = ""

        Try

            'identifica si el tiempo de envío de un autotest CID ya esta vencido
            rs_at.Open("select * from autotest where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' EOF is False when at least one autotest row matches. Each value is concatenated with
            ' "" so Nothing becomes an empty string, and its single quotes are doubled before
            ' being quoted into the SQL.
            If rs_at.EOF = False Then

                'el autotest existe y se actualiza con la nueva recepción
                '*******************************************************
                Try
                    ' Setting temp1 to '0' and storing the current local time and date as separate
                    ' text fields restarts the pair's timer. Because this Try is nested, a failed
                    ' update is only logged, and the history and notification steps still run.
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.0 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - autotest_CID update - " & cuenta_mst & " - " & cid & " num_part: " & num_part & " codigo: " & codigo & " particion:" & partition & " descrip: " & tipo_alarma)
                End Try

            Else

                'el autotest  no existe, se crea su registro
                '*******************************************
                Try
                    ' Writes the same temp1, hor_ini and fecha values as the update, so both
                    ' branches leave the row in the same state.
                    dbs.Execute("insert into autotest (temp1,hor_ini,fecha,cuenta_mst,num_part)values('0','" & Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Replace(cuenta_mst & "", "'", "''") & "','" & Replace(num_part & "", "'", "''") & "')")
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("error :Module2.0 - autotest_CID update" & ex.Message)
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - autotest_CID insert - " & cuenta_mst & " - " & cid & " num_part: " & num_part & " codigo: " & codigo & " particion:" & partition & " descrip: " & tipo_alarma)
                End Try

            End If
            ' The recordset is closed here. After this point, the outer Catch finds State at 0 and
            ' does not close it again.
            rs_at.Close()

            '###########################################################################
            'Registra el Cierre_CID para Next Reporte
            '###########################################################################
            Try
                ' Only the exact string "English" selects the English label. Any other idioma
                ' value, including empty, records the Spanish one.
                If idioma = "English" Then
                    hist_dat_id_m0(cuenta_mst, num_part, codigo, mensaje, descrip, tipo_alarma, cid, partition, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", addr, andr, Nothing)
                Else
                    hist_dat_id_m0(cuenta_mst, num_part, codigo, mensaje, descrip, tipo_alarma, cid, partition, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", addr, andr, Nothing)
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - AutoTest CID - Histdat - Cierre_CID")
            End Try
            '###########################################################################

            'elimina tmp
            elim_tmp(cuenta_mst, num_part, cid, partition, "ATNR", "", "")

            ' Bounds of 14 give fifteen slots. Index 14 is never assigned and stays Nothing, and 9
            ' and 10 are explicit empty strings.
            Dim array_insert(14) As String

            array_insert(0) = cuenta_mst
            array_insert(1) = cid
            array_insert(2) = partition
            array_insert(3) = mensaje
            array_insert(4) = descrip
            array_insert(5) = codigo
            array_insert(6) = tipo_alarma
            array_insert(7) = num_part
            array_insert(8) = zona
            array_insert(9) = ""
            array_insert(10) = ""
            array_insert(11) = rs_cliente(0)
            array_insert(12) = rs_cliente(1)
            array_insert(13) = rs_cliente(2)

            ' The field is shared and is replaced on every call. The sub does not wait for the
            ' thread, so later failures in the notification run are not seen here.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_insert)

        Catch ex As Exception
            Err.Clear()

            ' Cleans up only a recordset that is still open, meaning State is non-zero, so a
            ' failure at the Open call or during the update or insert does not leave it dangling.
            If Not rs_at Is Nothing Then
                If rs_at.State > 0 Then
                    rs_at.Close()
                End If
                rs_at = Nothing
            End If

            eventlog_control.WriteEntry("error :Module2.0 - autotest_CID " & ex.Message)
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - autotest_CID - " & cuenta_mst & " - " & cid & " num_part: " & num_part & " codigo: " & codigo & " particion:" & partition & " descrip: " & tipo_alarma)
        End Try

    End Sub

#End Region

End Module
