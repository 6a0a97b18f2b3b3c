' Marks one account partition as closed across several tables. It upserts a row in cierre, clears
' the opening flags in apertura and horario, calls elim_tmp with the CINR and RPCI codes, and
' re-arms the autotest timer for non-synchronous entries. Each table step runs in its own Try, so
' a failing step is logged through errors_log and the later steps still run. It relies on the
' shared connection dbs and the module values fecha_mon and hora_mon.
Imports System
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports ADODB
Imports Microsoft.VisualBasic

Partial Module Module2_4

    ''' <summary>
    ''' Funcion que se encarga de generar varios cierres cuando puede tener varias particiones
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m4 As String, ByVal num_part_m4 As String, ByVal nom_cuenta_m4 As String, ByVal particion_m4 As String) As Boolean
        Dim rs_qen As Recordset
        Dim rs_qen2 As Recordset
        Dim rs_qen3 As Recordset
        Dim rs_qen4 As Recordset
        ' Each input is turned from Nothing into an empty string, and its single quotes are
        ' doubled so it can sit inside a SQL string literal; for example O'Neil becomes O''Neil.
        ' The raw parameters are still used for elim_tmp and the log messages.
        Dim cuenta_sql As String = If(cuenta_m4, "").Replace("'", "''")
        Dim num_part_sql As String = If(num_part_m4, "").Replace("'", "''")
        Dim nom_cuenta_sql As String = If(nom_cuenta_m4, "").Replace("'", "''")
        Dim particion_sql As String = If(particion_m4, "").Replace("'", "''")
        Try
            Try
                rs_qen = New Recordset
                ' The read-only lookup only decides between update and insert, so cierre ends up
                ' with one closed row keyed by cuenta_mst and num_part.
                rs_qen.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_qen.EOF = False Then
                    ' An existing row keeps its nom_cuenta and particion; only the closed flag,
                    ' date and time are refreshed. fecha_mon and hora_mon are concatenated as they
                    ' are, without quote escaping.
                    dbs.Execute("update cierre set cierre = '1', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    ' A new row is created only when the lookup found nothing, and it takes the
                    ' account name and partition from the caller.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','1','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
                ' Close is called only when State is above zero, meaning the recordset is open, so
                ' an already closed recordset is never closed again.
                If Not rs_qen Is Nothing Then
                    If rs_qen.State > 0 Then
                        rs_qen.Close()
                    End If
                    rs_qen = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object, and the failure is logged with the table
                ' name, so the apertura step still runs.
                Err.Clear()
                If Not rs_qen Is Nothing Then
                    If rs_qen.State > 0 Then
                        rs_qen.Close()
                    End If
                    rs_qen = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - cierre - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            Try
                rs_qen2 = New Recordset
                rs_qen2.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' No row is ever inserted into apertura; an account without a row there is simply
                ' left alone.
                If rs_qen2.EOF = False Then
                    dbs.Execute("update apertura set apertura = '0' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rs_qen2 Is Nothing Then
                    If rs_qen2.State > 0 Then
                        rs_qen2.Close()
                    End If
                    rs_qen2 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_qen2 Is Nothing Then
                    If rs_qen2.State > 0 Then
                        rs_qen2.Close()
                    End If
                    rs_qen2 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - apertura - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            Try
                rs_qen3 = New Recordset
                rs_qen3.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_qen3.EOF = False Then
                    ' horario gets both flags in one statement: opening is cleared and closing is
                    ' set.
                    dbs.Execute("update horario set apertura = '0', cierre = '1' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If Not rs_qen3 Is Nothing Then
                    If rs_qen3.State > 0 Then
                        rs_qen3.Close()
                    End If
                    rs_qen3 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_qen3 Is Nothing Then
                    If rs_qen3.State > 0 Then
                        rs_qen3.Close()
                    End If
                    rs_qen3 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - horario - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try

            ' elim_tmp is outside any inner Try. An exception from it goes to the outer Catch,
            ' which skips the autotest step, and the function then ends without Return, so it
            ' yields False.
            elim_tmp(cuenta_m4, num_part_m4, nom_cuenta_m4, particion_m4, "CINR", "RPCI", "")

            Try
                rs_qen4 = New Recordset
                rs_qen4.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_qen4.EOF = False Then
                    ' The reset happens only for a non-null sincronico whose text is "False",
                    ' which is what a Boolean false field prints. Null values and true values
                    ' leave autotest untouched.
                    If Not IsDBNull(rs_qen4.Fields("sincronico").Value) Then
                        If rs_qen4.Fields("sincronico").Value.ToString = "False" Then
                            ' temp1 goes back to 0, and hor_ini and fecha take the current local
                            ' time formatted as HH:mm:ss and dd/MM/yyyy. Converting to UTC and
                            ' back to local gives the local clock time again.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                If Not rs_qen4 Is Nothing Then
                    If rs_qen4.State > 0 Then
                        rs_qen4.Close()
                    End If
                    rs_qen4 = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If Not rs_qen4 Is Nothing Then
                    If rs_qen4.State > 0 Then
                        rs_qen4.Close()
                    End If
                    rs_qen4 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre - autotest - " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
            End Try
            ' True is returned even if one of the inner steps failed, because those failures were
            ' already logged and swallowed.
            Return True
        Catch ex As Exception
            Err.Clear()
            ' The outer handler releases every recordset that might still be held before it logs
            ' the error.
            If Not rs_qen2 Is Nothing Then
                If rs_qen2.State > 0 Then
                    rs_qen2.Close()
                End If
                rs_qen2 = Nothing
            End If
            If Not rs_qen Is Nothing Then
                If rs_qen.State > 0 Then
                    rs_qen.Close()
                End If
                rs_qen = Nothing
            End If
            If Not rs_qen3 Is Nothing Then
                If rs_qen3.State > 0 Then
                    rs_qen3.Close()
                End If
                rs_qen3 = Nothing
            End If
            If Not rs_qen4 Is Nothing Then
                If rs_qen4.State > 0 Then
                    rs_qen4.Close()
                End If
                rs_qen4 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 -  varios_cierre -  " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " particion:" & particion_m4)
        End Try
    End Function

End Module
