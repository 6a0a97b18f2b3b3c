Imports ADODB
Partial Module Module2_5
    Private Function varios_cierre(ByVal cuenta_m5 As String, ByVal num_part_m5 As String, ByVal nom_cuenta_m5 As String, ByVal particion_m5 As String) As Boolean
        Dim m3_rs, m4_rs, m5_rs, m6_rs As ADODB.Recordset
        ' Each parameter is escaped by doubling its single quotes, because every value below is
        ' concatenated into SQL string literals; an account name O'Neil becomes O''Neil. The log
        ' messages still use the raw, unescaped values.
        Dim cuenta_sql As String = Replace(cuenta_m5, "'", "''")
        Dim num_part_sql As String = Replace(num_part_m5, "'", "''")
        Dim nom_cuenta_sql As String = Replace(nom_cuenta_m5, "'", "''")
        Dim particion_sql As String = Replace(particion_m5, "'", "''")
        ' Each of the four table steps has its own Try that logs and swallows its error, so a
        ' failure in one step does not stop the later ones. The steps run in this order: cierre,
        ' apertura, horario, temporary-event removal, autotest.
        Try

            Try

                m4_rs = New ADODB.Recordset
                ' This existence check chooses between update and insert, so each account and
                ' partition pair keeps a single cierre row.
                m4_rs.Open("select cuenta_mst,num_part from cierre where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not m4_rs.EOF Then
                    ' The closing flag is written as the text '1' and stamped with fecha_mon and
                    ' hora_mon, which are module-level values rather than the current clock.
                    dbs.Execute("update cierre set cierre = '" & 1 & "', fecha = '" & fecha_mon & "', hora = '" & hora_mon & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                Else
                    ' The first closing for a pair creates the row and also stores the account
                    ' name and partition label. The update branch never changes those two columns.
                    dbs.Execute("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values ('" & cuenta_sql & "','" & num_part_sql & "','" & 1 & "','" & nom_cuenta_sql & "','" & particion_sql & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
                ' The recordset is closed only when State is nonzero, meaning it is still open. It
                ' is then released so the next step starts with nothing held.
                If m4_rs Is Nothing = False Then
                    If m4_rs.State > 0 Then m4_rs.Close()
                    m4_rs = Nothing
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object, so this handled exception does not stay
                ' visible to code that tests Err afterwards.
                Err.Clear()
                If m4_rs Is Nothing = False Then
                    If m4_rs.State > 0 Then m4_rs.Close()
                    m4_rs = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.5 -  varios_cierre - cierre - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            Try

                m3_rs = New ADODB.Recordset
                ' Only an existing apertura row is changed; if no row exists, nothing is inserted.
                m3_rs.Open("select cuenta_mst,num_part from apertura where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not m3_rs.EOF Then
                    dbs.Execute("update apertura set apertura = '" & 0 & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If m3_rs Is Nothing = False Then
                    If m3_rs.State > 0 Then m3_rs.Close()
                    m3_rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If m3_rs Is Nothing = False Then
                    If m3_rs.State > 0 Then m3_rs.Close()
                    m3_rs = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.5 -  varios_cierre - apertura - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            Try
                m5_rs = New ADODB.Recordset
                m5_rs.Open("select cuenta_mst,num_part from horario where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not m5_rs.EOF Then
                    ' Both horario flags change in one statement: apertura becomes 0 and cierre
                    ' becomes 1.
                    dbs.Execute("update horario set apertura = '" & 0 & "', cierre = '" & 1 & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                End If
                If m5_rs Is Nothing = False Then
                    If m5_rs.State > 0 Then m5_rs.Close()
                    m5_rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If m5_rs Is Nothing = False Then
                    If m5_rs.State > 0 Then m5_rs.Close()
                    m5_rs = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.5 -  varios_cierre - horario - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try

            ' This call is outside the inner Try blocks, so an exception escaping elim_tmp skips
            ' the autotest step and reaches the outer handler instead.
            Call elim_tmp(cuenta_m5, num_part_m5, nom_cuenta_m5, particion_m5, "CINR", "RPCI", "")

            Try
                m6_rs = New ADODB.Recordset
                m6_rs.Open("select * from autotest where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If m6_rs.EOF = False Then
                    ' A null sincronico leaves the row untouched. A Boolean value's ToString
                    ' yields "False", so only rows where sincronico is explicitly false are
                    ' restarted.
                    If Not IsDBNull(m6_rs.Fields("sincronico").Value) Then
                        If m6_rs.Fields("sincronico").Value.ToString = "False" Then
                            ' Now is already local time, and converting it to UTC and back gives
                            ' the same moment. temp1 is reset to 0, and the start time and date
                            ' are written as 24-hour HH:mm:ss and day-first dd/MM/yyyy text.
                            dbs.Execute("update autotest set temp1 = '" & 0 & "', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & cuenta_sql & "' and num_part = '" & num_part_sql & "'")
                        End If
                    End If
                End If
                If m6_rs Is Nothing = False Then
                    If m6_rs.State > 0 Then m6_rs.Close()
                    m6_rs = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
                If m6_rs Is Nothing = False Then
                    If m6_rs.State > 0 Then m6_rs.Close()
                    m6_rs = Nothing
                End If
                Call errors_log(ex.Message, "Servicio Eventos - Module2.5 -  varios_cierre - autotest - " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
            End Try
            Return True

        Catch ex As Exception
            Err.Clear()
            ' The outer handler closes every recordset still referenced. The inner handlers set
            ' theirs to Nothing, so usually only the recordset of the interrupted step remains.
            If m3_rs Is Nothing = False Then
                If m3_rs.State > 0 Then m3_rs.Close()
                m3_rs = Nothing
            End If
            If m4_rs Is Nothing = False Then
                If m4_rs.State > 0 Then m4_rs.Close()
                m4_rs = Nothing
            End If
            If m5_rs Is Nothing = False Then
                If m5_rs.State > 0 Then m5_rs.Close()
                m5_rs = Nothing
            End If
            If m6_rs Is Nothing = False Then
                If m6_rs.State > 0 Then m6_rs.Close()
                m6_rs = Nothing
            End If
            ' This log context names no table step, which tells outer failures apart from inner
            ' ones, since the inner messages name cierre, apertura, horario or autotest.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.5 -  varios_cierre -  " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " particion:" & particion_m5)
        End Try
    End Function

End Module
