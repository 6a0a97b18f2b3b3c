Imports System.Net.Sockets
Partial Module Module2_1

    ''' <summary>
    ''' Builds a command on the shared connection `dbs` whose positional `?` placeholders are
    ''' filled, in order, by `valores`. Each value is sent as an input wide-string parameter, and a
    ''' `Nothing` value is sent as an empty string. The declared size is the text length but never
    ''' below 1, so "ABC" gets size 3 and an empty value gets size 1.
    ''' </summary>
    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            Dim texto As String = If(valor, "")
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Records a closing for one account partition in four independent steps: closing, opening,
    ''' schedule and self-test. Each step has its own Try, so a database error in one step is logged
    ''' with that step's name and the remaining steps still run.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m1 As String, ByVal num_part_m1 As String, ByVal nom_cuenta_m1 As String, ByVal particion_m1 As String) As Boolean
        Dim ADOLk, ADOLk1, ADOLk2, ADOLk3 As ADODB.Recordset
        Try
            Try
                ADOLk = New ADODB.Recordset
                ' The recordset is only used to test whether a row exists for this account and
                ' partition, so it decides between an update and an insert.
                ADOLk.Open(comando_sql("select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta_m1, num_part_m1), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not ADOLk.EOF Then
                    ' An existing row gets its closing flag set to '1' and its date and time
                    ' overwritten with the module-level `fecha_mon` and `hora_mon`. The insert
                    ' below creates the row with the same values plus name and partition text.
                    comando_sql("update cierre set cierre = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta_m1, num_part_m1).Execute()
                Else
                    comando_sql("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta_m1, num_part_m1, nom_cuenta_m1, particion_m1, fecha_mon, hora_mon).Execute()
                End If
                ' The recordset is closed here on success and again in the Catch on failure, so an
                ' open recordset never outlives its step. A `State` above 0 means it is still
                ' open.
                If Not ADOLk Is Nothing Then
                    If ADOLk.State > 0 Then
                        ADOLk.Close()
                    End If
                    ADOLk = Nothing
                End If
            Catch ex As Exception
                ' The step name "cierre" in the log text tells which of the four steps failed,
                ' together with the account and partition.
                Err.Clear()
                If Not ADOLk Is Nothing Then
                    If ADOLk.State > 0 Then
                        ADOLk.Close()
                    End If
                    ADOLk = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - cierre - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            Try
                ADOLk1 = New ADODB.Recordset
                ADOLk1.Open(comando_sql("select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta_m1, num_part_m1), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The opening flag is only cleared on an existing row; when no row exists, nothing
                ' is inserted into `apertura`.
                If Not ADOLk1.EOF Then
                    comando_sql("update apertura set apertura = '0' where cuenta_mst = ? and num_part = ?", cuenta_m1, num_part_m1).Execute()
                End If
                If Not ADOLk1 Is Nothing Then
                    If ADOLk1.State > 0 Then
                        ADOLk1.Close()
                    End If
                    ADOLk1 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not ADOLk1 Is Nothing Then
                    If ADOLk1.State > 0 Then
                        ADOLk1.Close()
                    End If
                    ADOLk1 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - apertura - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            Try
                ADOLk2 = New ADODB.Recordset
                ADOLk2.Open(comando_sql("select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_m1, num_part_m1), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not ADOLk2.EOF Then
                    ' The schedule row is switched to closed (`apertura` '0', `cierre` '1') only
                    ' if it already exists, matching the opening step above.
                    comando_sql("update horario set apertura = '0', cierre = '1' where cuenta_mst = ? and num_part = ?", cuenta_m1, num_part_m1).Execute()
                End If
                If Not ADOLk2 Is Nothing Then
                    If ADOLk2.State > 0 Then
                        ADOLk2.Close()
                    End If
                    ADOLk2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not ADOLk2 Is Nothing Then
                    If ADOLk2.State > 0 Then
                        ADOLk2.Close()
                    End If
                    ADOLk2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - horario - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            ' Pending temporary events for this partition are removed between the schedule and
            ' self-test steps. This call sits outside any inner Try, so an exception from it jumps
            ' to the outer Catch and the self-test step is skipped.
            elim_tmp(cuenta_m1, num_part_m1, nom_cuenta_m1, particion_m1, "CINR", "RPCI", "")
            Try
                ADOLk3 = New ADODB.Recordset
                ADOLk3.Open(comando_sql("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_m1, num_part_m1), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not ADOLk3.EOF Then
                    ' Only a non-null `sincronico` whose text form is "False" resets the timer. A
                    ' null or "True" value leaves the self-test row unchanged.
                    If Not IsDBNull(ADOLk3.Fields("sincronico").Value) Then
                        If ADOLk3.Fields("sincronico").Value.ToString = "False" Then
                            ' The timer is restarted by setting `temp1` to '0' and stamping the
                            ' start time and date from the local clock. The converted `Now` value
                            ' ends up as local time again, in "HH:mm:ss" and "dd/MM/yyyy" text.
                            comando_sql("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_m1, num_part_m1).Execute()
                        End If
                    End If
                End If
                If Not ADOLk3 Is Nothing Then
                    If ADOLk3.State > 0 Then
                        ADOLk3.Close()
                    End If
                    ADOLk3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not ADOLk3 Is Nothing Then
                    If ADOLk3.State > 0 Then
                        ADOLk3.Close()
                    End If
                    ADOLk3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre - autotest - " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
            End Try
            Return True
        Catch ex As Exception
            Err.Clear()
            ' This outer handler is reached only when something outside the inner Try blocks
            ' throws, such as `elim_tmp` or cleanup inside an inner Catch. It closes whichever
            ' recordsets are still open before logging.
            If Not ADOLk1 Is Nothing Then
                If ADOLk1.State > 0 Then
                    ADOLk1.Close()
                End If
                ADOLk1 = Nothing
            End If
            If Not ADOLk Is Nothing Then
                If ADOLk.State > 0 Then
                    ADOLk.Close()
                End If
                ADOLk = Nothing
            End If
            If Not ADOLk2 Is Nothing Then
                If ADOLk2.State > 0 Then
                    ADOLk2.Close()
                End If
                ADOLk2 = Nothing
            End If
            If Not ADOLk3 Is Nothing Then
                If ADOLk3.State > 0 Then
                    ADOLk3.Close()
                End If
                ADOLk3 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 -  varios_cierre -  " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " particion:" & particion_m1)
        End Try
    End Function

End Module
