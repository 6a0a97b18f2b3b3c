' Handles an opening event for an account partition by updating several tables through the shared
' ADODB connection dbs. varios_apertura marks the partition open in apertura, updating the
' existing row or inserting a new one. It then clears the closed flag in cierre and sets the open
' and closed flags in horario. Next it has elim_tmp move pending temporales rows for three fixed
' codes into history, and it resets the autotest timer for entries that are not synchronous.
' elim_tmp first calls reg_lv1_tmp_id, which copies the matching temporales rows through
' hist_dat_id_m0, and deletes those rows only when that copy reports success. Every step doubles
' single quotes in its key values before building SQL, and it sends failures to errors_log instead
' of raising them.
Imports ADODB
Partial Module Module2

    ''' <summary>
    ''' Each table step runs in its own Try block, so a failure in apertura does not stop the
    ''' cierre, horario, temporales and autotest steps from being attempted. Errors are logged with
    ''' the account, name, partition number and partition. The apertura timestamps are read from the
    ''' module-level fecha_mon and hora_mon as they stand at call time.
    ''' </summary>
    Private Function varios_apertura(ByVal cuenta_m0 As String, ByVal num_part_m0 As String, ByVal nom_cuenta_m0 As String, ByVal particion_m0 As String) As Boolean

        Dim result1 As Recordset
        Dim result2 As Recordset
        Dim result3 As Recordset
        Dim result4 As Recordset

        ' Doubling each single quote lets a value sit inside a quoted SQL literal, so an account
        ' like 12'B is sent as '12''B'. The raw values are kept for the log messages.
        Dim cuenta_sql As String = Replace(cuenta_m0, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m0, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m0, "'", "''")
        Dim particion_sql As String = Replace(particion_m0, "'", "''")

        Try

            Try
                result1 = New Recordset
                ' The select only tests whether a row exists for the account and partition. EOF
                ' then chooses between update and insert, so a second opening for the same pair
                ' updates the existing row instead of adding another.
                result1.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not result1.EOF Then
                    Try
                        ' Marks the partition open and overwrites the stored date and time with
                        ' those of the current event. nom_cuenta and particion are left as they
                        ' were first inserted.
                        dbs.Execute("update apertura set apertura = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                    Catch ex As Exception
                        ' Resets the Visual Basic Err object alongside the structured catch. The
                        ' same reset appears in every catch of this file.
                        Err.Clear()
                        'Unable to update
                        Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - apertura - Update" & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                    End Try
                Else
                    Try
                        ' First opening for this pair: the row is created with the name and
                        ' partition, which the update branch never changes afterwards.
                        dbs.Execute("insert into apertura (cuenta_mst,num_part,apertura,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')")
                    Catch ex As Exception
                        Err.Clear()
                        Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - apertura - Insert into" & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                    End Try
                End If
                ' State above zero means the recordset is open, so it is closed before the
                ' reference is dropped. The same cleanup repeats after each lookup and in each
                ' catch, so a failed step does not leave a cursor open.
                If Not result1 Is Nothing Then
                    If result1.State > 0 Then result1.Close()
                    result1 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not result1 Is Nothing Then
                    If result1.State > 0 Then result1.Close()
                    result1 = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            'Deshabilita la tabla cierre
            Try
                result2 = New Recordset
                ' Only an existing cierre row is reset to '0'. Unlike apertura, no row is inserted
                ' when the pair has none.
                result2.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not result2.EOF Then
                    dbs.Execute("update cierre set cierre = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not result2 Is Nothing Then
                    If result2.State > 0 Then result2.Close()
                    result2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not result2 Is Nothing Then
                    If result2.State > 0 Then result2.Close()
                    result2 = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - cierre - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            'Cambiar campo apertura a 1 y campo cierre a 0 de tabla horario
            Try
                result3 = New Recordset
                ' Both flags are set in one statement, so horario shows the pair as open and not
                ' closed. Again, nothing is inserted when the pair has no horario row.
                result3.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not result3.EOF Then
                    dbs.Execute("update horario set apertura = '1', cierre = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not result3 Is Nothing Then
                    If result3.State > 0 Then result3.Close()
                    result3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not result3 Is Nothing Then
                    If result3.State > 0 Then result3.Close()
                    result3 = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - horario - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            ' Copies the temporales rows for these three codes into history and then removes them.
            ' elim_tmp catches its own errors, so the autotest step still runs after it.
            Call elim_tmp(cuenta_m0, num_part_m0, nom_cuenta_m0, particion_m0, "APNR", "RPAP", "CINB")
            Try
                result4 = New Recordset
                result4.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not result4.EOF Then
                    ' Only a non-null sincronico whose text is "False" triggers the reset. Null,
                    ' True or any other text leaves autotest unchanged.
                    If Not IsDBNull(result4.Fields("sincronico").Value) Then
                        If result4.Fields("sincronico").Value.ToString = "False" Then
                            ' Resets temp1 and stores the current local time as HH:mm:ss, for
                            ' example 14:05:09, and the current date as dd/MM/yyyy.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                If Not result4 Is Nothing Then
                    If result4.State > 0 Then result4.Close()
                    result4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not result4 Is Nothing Then
                    If result4.State > 0 Then result4.Close()
                    result4 = Nothing
                End If
                ' Unlike the other steps, this log entry carries no account or partition details.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - autotest")
            End Try

        Catch ex As Exception
            ' Catches anything thrown outside the inner blocks and closes whichever of the four
            ' recordsets is still assigned.
            Err.Clear()
            If Not result1 Is Nothing Then
                If result1.State > 0 Then result1.Close()
                result1 = Nothing
            End If
            If Not result2 Is Nothing Then
                If result2.State > 0 Then result2.Close()
                result2 = Nothing
            End If
            If Not result3 Is Nothing Then
                If result3.State > 0 Then result3.Close()
                result3 = Nothing
            End If
            If Not result4 Is Nothing Then
                If result4.State > 0 Then result4.Close()
                result4 = Nothing
            End If
            Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - varios_apertura - " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
        End Try

    End Function

    ''' <summary>
    ''' Copies each temporales row matching the account, partition and one of up to three codes into
    ''' history through hist_dat_id_m0. It returns True once at least one row has been copied and
    ''' no lookup or copy failed.
    ''' </summary>
    Private Function reg_lv1_tmp_id(ByVal cuenta_mst_m0 As String, num_part_m0 As String, particion_m0 As String, nom_cuenta_m0 As String, codigo1_m0 As String, codigo2_m0 As String, codigo3_m0 As String) As Boolean
        ' Stays False when no row matched for any code, or when any lookup or copy failed.
        reg_lv1_tmp_id = False
        Dim result5 As Recordset
        ' fallo_tmp records a failure in any of the three lookups, so a later code that copies
        ' successfully cannot hide an earlier error.
        Dim fallo_tmp As Boolean = False

        Dim cuenta_sql As String = Replace(cuenta_mst_m0, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m0, "'", "''")
        Dim codigo1_sql As String = Replace(codigo1_m0, "'", "''")
        Dim codigo2_sql As String = Replace(codigo2_m0, "'", "''")
        Dim codigo3_sql As String = Replace(codigo3_m0, "'", "''")

        Try

            Try

                result5 = New Recordset
                ' codigo1 is always queried, even when it is empty, while codigo2 and codigo3 are
                ' skipped when empty.
                result5.Open("select * from temporales where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "' and codigo = '" & codigo1_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not result5.EOF
                    ' idioma only chooses the text of the fixed source label in the eleventh slot.
                    ' The other slots copy the row's fields in a fixed order, and Nothing fills
                    ' the fourteenth element passed to hist_dat_id_m0.
                    If idioma = "English" Then
                        Call hist_dat_id_m0(New String() {result5.Fields("cuenta_mst").Value.ToString, result5.Fields("num_part").Value.ToString, result5.Fields("codigo").Value.ToString, result5.Fields("tipo").Value.ToString, result5.Fields("prioridad").Value.ToString, result5.Fields("descripcion").Value.ToString, result5.Fields("nom_cuenta").Value.ToString, result5.Fields("particion").Value.ToString, result5.Fields("hora").Value.ToString, result5.Fields("fecha").Value.ToString, "Automatic Registration System", result5.Fields("receptor").Value.ToString, result5.Fields("linea").Value.ToString, Nothing})
                    Else
                        Call hist_dat_id_m0(New String() {result5.Fields("cuenta_mst").Value.ToString, result5.Fields("num_part").Value.ToString, result5.Fields("codigo").Value.ToString, result5.Fields("tipo").Value.ToString, result5.Fields("prioridad").Value.ToString, result5.Fields("descripcion").Value.ToString, result5.Fields("nom_cuenta").Value.ToString, result5.Fields("particion").Value.ToString, result5.Fields("hora").Value.ToString, result5.Fields("fecha").Value.ToString, "Registro Automático del Sistema", result5.Fields("receptor").Value.ToString, result5.Fields("linea").Value.ToString, Nothing})
                    End If
                    ' Set per row before moving on. A failure on any row or code turns the
                    ' result back to False at the end, so the caller does not delete.
                    reg_lv1_tmp_id = True
                    ' An exception from hist_dat_id_m0 on any row jumps to the catch, and the rows
                    ' copied before it stay in history.
                    result5.MoveNext()
                Loop
                If Not result5 Is Nothing Then
                    If result5.State > 0 Then result5.Close()
                    result5 = Nothing
                End If

            Catch ex As Exception
                Err.Clear()
                If Not result5 Is Nothing Then
                    If result5.State > 0 Then result5.Close()
                    result5 = Nothing
                End If
                ' Setting this flag forces a False result at the end, whatever rows were copied
                ' before or after the failure.
                fallo_tmp = True
                Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - reg_lv1_tmp_id - codigo 1 - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
            End Try

            'Register codigo 2
            If codigo2_m0 <> "" Then
                ' Same lookup and copy as for codigo1, now for the second code, with its own catch
                ' so codigo3 is still tried.
                Try
                    result5 = New Recordset
                    result5.Open("select * from temporales where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "' and codigo = '" & codigo2_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not result5.EOF
                        If idioma = "English" Then
                            Call hist_dat_id_m0(New String() {result5.Fields("cuenta_mst").Value.ToString, result5.Fields("num_part").Value.ToString, result5.Fields("codigo").Value.ToString, result5.Fields("tipo").Value.ToString, result5.Fields("prioridad").Value.ToString, result5.Fields("descripcion").Value.ToString, result5.Fields("nom_cuenta").Value.ToString, result5.Fields("particion").Value.ToString, result5.Fields("hora").Value.ToString, result5.Fields("fecha").Value.ToString, "Automatic Registration System", result5.Fields("receptor").Value.ToString, result5.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id_m0(New String() {result5.Fields("cuenta_mst").Value.ToString, result5.Fields("num_part").Value.ToString, result5.Fields("codigo").Value.ToString, result5.Fields("tipo").Value.ToString, result5.Fields("prioridad").Value.ToString, result5.Fields("descripcion").Value.ToString, result5.Fields("nom_cuenta").Value.ToString, result5.Fields("particion").Value.ToString, result5.Fields("hora").Value.ToString, result5.Fields("fecha").Value.ToString, "Registro Automático del Sistema", result5.Fields("receptor").Value.ToString, result5.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        result5.MoveNext()
                    Loop
                    If Not result5 Is Nothing Then
                        If result5.State > 0 Then result5.Close()
                        result5 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not result5 Is Nothing Then
                        If result5.State > 0 Then result5.Close()
                        result5 = Nothing
                    End If
                    fallo_tmp = True
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - - reg_lv1_tmp_id - codigo 2 - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                End Try
            End If

            'Register codigo 3
            If codigo3_m0 <> "" Then
                Try
                    result5 = New Recordset
                    ' Third code, handled the same way. A failure here still cancels the deletion
                    ' for all three codes.
                    result5.Open("select * from temporales where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "' and codigo = '" & codigo3_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not result5.EOF
                        If idioma = "English" Then
                            Call hist_dat_id_m0(New String() {result5.Fields("cuenta_mst").Value.ToString, result5.Fields("num_part").Value.ToString, result5.Fields("codigo").Value.ToString, result5.Fields("tipo").Value.ToString, result5.Fields("prioridad").Value.ToString, result5.Fields("descripcion").Value.ToString, result5.Fields("nom_cuenta").Value.ToString, result5.Fields("particion").Value.ToString, result5.Fields("hora").Value.ToString, result5.Fields("fecha").Value.ToString, "Automatic Registration System", result5.Fields("receptor").Value.ToString, result5.Fields("linea").Value.ToString, Nothing})
                        Else
                            Call hist_dat_id_m0(New String() {result5.Fields("cuenta_mst").Value.ToString, result5.Fields("num_part").Value.ToString, result5.Fields("codigo").Value.ToString, result5.Fields("tipo").Value.ToString, result5.Fields("prioridad").Value.ToString, result5.Fields("descripcion").Value.ToString, result5.Fields("nom_cuenta").Value.ToString, result5.Fields("particion").Value.ToString, result5.Fields("hora").Value.ToString, result5.Fields("fecha").Value.ToString, "Registro Automático del Sistema", result5.Fields("receptor").Value.ToString, result5.Fields("linea").Value.ToString, Nothing})
                        End If
                        reg_lv1_tmp_id = True
                        result5.MoveNext()
                    Loop
                    If Not result5 Is Nothing Then
                        If result5.State > 0 Then result5.Close()
                        result5 = Nothing
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not result5 Is Nothing Then
                        If result5.State > 0 Then result5.Close()
                        result5 = Nothing
                    End If
                    fallo_tmp = True
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - - reg_lv1_tmp_id - codigo 3 - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
                End Try
            End If


        Catch ex As Exception
            Err.Clear()
            If Not result5 Is Nothing Then
                If result5.State > 0 Then result5.Close()
                result5 = Nothing
            End If
            fallo_tmp = True
            Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - - reg_lv1_tmp_id - " & cuenta_mst_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " particion:" & particion_m0)
        End Try
        ' For example, if two codigo1 rows are copied (result True) and the codigo3 query throws,
        ' fallo_tmp is True. The function returns False and elim_tmp deletes nothing, even though
        ' those two rows are already in history.
        If fallo_tmp Then reg_lv1_tmp_id = False
    End Function

    ''' <summary>
    ''' Deletes the temporales rows for the account and up to three codes, but only after
    ''' reg_lv1_tmp_id has copied them without error. Its own parameters list nom_cuenta before
    ''' particion, while reg_lv1_tmp_id expects particion first, so the call passes them in swapped
    ''' order.
    ''' </summary>
    Private Function elim_tmp(ByVal cuenta_mst_elim_tmp_m0 As String, num_part_elim_tmp_m0 As String, nom_cuenta_elim_tmp_m0 As String, particion_elim_tmp_m0 As String, ByVal codigo1_elim_tmp_m0 As String, codigo2_elim_tmp_m0 As String, codigo3_elim_tmp_m0 As String) As Boolean

        Dim cuenta_sql As String = Replace(cuenta_mst_elim_tmp_m0, "'", "''")
        Dim num_part_sql As String = Replace(num_part_elim_tmp_m0, "'", "''")
        Dim codigo1_sql As String = Replace(codigo1_elim_tmp_m0, "'", "''")
        Dim codigo2_sql As String = Replace(codigo2_elim_tmp_m0, "'", "''")
        Dim codigo3_sql As String = Replace(codigo3_elim_tmp_m0, "'", "''")

        Try

            If reg_lv1_tmp_id(cuenta_mst_elim_tmp_m0, num_part_elim_tmp_m0, particion_elim_tmp_m0, nom_cuenta_elim_tmp_m0, codigo1_elim_tmp_m0, codigo2_elim_tmp_m0, codigo3_elim_tmp_m0) = True Then
                ' SQL AND binds tighter than OR, so the condition reads as three complete account,
                ' partition and code matches joined by OR. One statement removes the rows for all
                ' three codes.
                dbs.Execute("delete from temporales where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "' and codigo = '" & codigo1_sql & "' or cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "' and codigo = '" & codigo2_sql & "' or cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "' and codigo = '" & codigo3_sql & "'")
            End If

        Catch ex As Exception
            Err.Clear()
            ' Writes a short entry naming the first code to the event log through
            ' eventlog_control, in addition to the detailed errors_log record.
            eventlog_control.WriteEntry(" Module2.0 - elim_tmp " & codigo1_elim_tmp_m0)
            Call errors_log(ex.Message, "Servicio Eventos - Module2.0 - - elim_tmp - " & cuenta_mst_elim_tmp_m0 & " - " & nom_cuenta_elim_tmp_m0 & " num_part: " & num_part_elim_tmp_m0 & " codigo: " & codigo1_elim_tmp_m0 & " particion:" & particion_elim_tmp_m0)
        End Try
    End Function

End Module
