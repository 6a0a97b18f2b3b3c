Partial Module Module2_9


    ''' <summary>
    ''' Runs five steps in a fixed order for one account and partition pair: the cierre upsert, the
    ''' apertura reset, the horario update, elim_tmp, and the autotest resync. Each database step
    ''' has its own Try, so a failure is logged and the next step still runs.
    ''' </summary>
    Private Function varios_cierre(ByVal cuenta_m9 As String, ByVal num_part_m9 As String, ByVal nom_cuenta_m9 As String, ByVal particion_m9 As String) As Boolean

        ' Each step gets its own recordset variable, so the outer Catch can close whichever ones
        ' are still open.
        Dim rs, rs2, rs3, rs4 As ADODB.Recordset


        ' This outer Catch only sees errors that escape the inner blocks, mainly from elim_tmp,
        ' because each inner Try handles its own errors.
        Try


            Try
                rs = New ADODB.Recordset

                ' The select only tests whether a row exists for this cuenta_mst and num_part. The
                ' write goes through a separate command, not through the recordset.
                rs.Open(comando_m9("select cuenta_mst,num_part from cierre where cuenta_mst = ? and num_part = ?", cuenta_m9, num_part_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                ' If a row exists, cierre becomes '1' and fecha and hora are overwritten.
                ' Otherwise a new row is inserted, so nom_cuenta and particion are written only
                ' when the row is first created.
                If rs.EOF = False Then


                    comando_m9("update cierre set cierre = '1', fecha = ?, hora = ? where cuenta_mst = ? and num_part = ?", fecha_mon, hora_mon, cuenta_m9, num_part_m9).Execute()

                Else

                    'cierre en 1

                    comando_m9("insert into cierre (cuenta_mst,num_part,cierre,nom_cuenta,particion,fecha,hora) values (?,?,'1',?,?,?,?)", cuenta_m9, num_part_m9, nom_cuenta_m9, particion_m9, fecha_mon, hora_mon).Execute()

                End If

                ' Close is called only when State is above adStateClosed, so a recordset that
                ' never opened is not closed. Setting it to Nothing lets the outer Catch skip it.
                If Not (rs Is Nothing) Then
                    If rs.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If

            Catch ex As Exception
                ' This resets the VB Err object. The exception itself is still passed to
                ' errors_log below.
                Err.Clear()

                If Not (rs Is Nothing) Then
                    If rs.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If

                ' The log context carries the step name "cierre" plus account, name, partition
                ' number and partition, so failures in the four steps can be told apart.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - cierre - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)

            End Try

            Try
                rs2 = New ADODB.Recordset

                rs2.Open(comando_m9("select cuenta_mst,num_part from apertura where cuenta_mst = ? and num_part = ?", cuenta_m9, num_part_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


                ' When there is no apertura row there is nothing to clear. Unlike the cierre step,
                ' no row is inserted here.
                If rs2.EOF = False Then


                    comando_m9("update apertura set apertura = '0' where cuenta_mst = ? and num_part = ?", cuenta_m9, num_part_m9).Execute()

                End If


                If Not (rs2 Is Nothing) Then
                    If rs2.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs2.Close()
                    End If
                    rs2 = Nothing
                End If

            Catch ex As Exception
                Err.Clear()

                If Not (rs2 Is Nothing) Then
                    If rs2.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs2.Close()
                    End If
                    rs2 = Nothing
                End If

                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - apertura - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)

            End Try

            Try
                rs3 = New ADODB.Recordset

                rs3.Open(comando_m9("select cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_m9, num_part_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


                ' horario is touched only when a row exists. Both flags are set in one statement,
                ' so apertura '0' and cierre '1' change together.
                If rs3.EOF = False Then


                    comando_m9("update horario set apertura = '0', cierre = '1' where cuenta_mst = ? and num_part = ?", cuenta_m9, num_part_m9).Execute()

                End If


                If Not (rs3 Is Nothing) Then
                    If rs3.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If

            Catch ex As Exception
                Err.Clear()

                If Not (rs3 Is Nothing) Then
                    If rs3.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs3.Close()
                    End If
                    rs3 = Nothing
                End If

                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - horario - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)

            End Try

            ' Called with the codes "CINR" and "RPCI" and an empty last argument. It sits outside
            ' any inner Try, so an error here skips the autotest step and goes to the outer Catch.
            elim_tmp(cuenta_m9, num_part_m9, nom_cuenta_m9, particion_m9, "CINR", "RPCI", "")


            'aviso de cierre con autotest

            Try
                'sincronismo con Autotest.exe, antes de reportar un CINR hay que comprobar si esta sincronico para no afectar a los intervalos al reportar el CINR	
                rs4 = New ADODB.Recordset
                ' The select reads every column because the sincronico field is needed below.
                rs4.Open(comando_m9("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_m9, num_part_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs4.EOF = False Then

                    ' A NULL sincronico is handled like any value other than "False": the timer is
                    ' not reset.
                    If Not IsDBNull(rs4.Fields("sincronico").Value) Then

                        ' The comparison uses the text form, so a Boolean False passes as "False",
                        ' while a value such as "0" leaves the timer alone.
                        If rs4.Fields("sincronico").Value.ToString = "False" Then

                            ' Sets temp1 back to '0' and writes the current local time to hor_ini
                            ' as 24-hour HH:mm:ss and the date to fecha as day-first dd/MM/yyyy.
                            comando_m9("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_m9, num_part_m9).Execute()

                        End If

                    End If


                End If

                If Not (rs4 Is Nothing) Then
                    If rs4.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs4.Close()
                    End If
                    rs4 = Nothing
                End If

            Catch ex As Exception
                Err.Clear()

                If Not (rs4 Is Nothing) Then
                    If rs4.State > ADODB.ObjectStateEnum.adStateClosed Then
                        rs4.Close()
                    End If
                    rs4 = Nothing
                End If

                errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre - autotest - " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)

            End Try
            Return True

        Catch ex As Exception

            ' Closes every recordset that is still held. Ones already released by the inner blocks
            ' are Nothing and are skipped.
            Err.Clear()

            If Not (rs2 Is Nothing) Then
                If rs2.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If

            If Not (rs Is Nothing) Then
                If rs.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            If Not (rs3 Is Nothing) Then
                If rs3.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs3.Close()
                End If
                rs3 = Nothing
            End If


            If Not (rs4 Is Nothing) Then
                If rs4.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs4.Close()
                End If
                rs4 = Nothing
            End If

            ' Errors logged here carry no step name, which marks them as coming from outside the
            ' four inner blocks.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 -  varios_cierre -  " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " particion:" & particion_m9)

        End Try


    End Function


    ''' <summary>
    ''' Builds a command on the connection dbs. The values bind to the ? markers strictly by
    ''' position, so their order must match the SQL text.
    ''' </summary>
    Private Function comando_m9(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql

        For Each valor As String In valores
            ' A Nothing value becomes an empty string, so it is sent as empty text and not as
            ' NULL.
            Dim texto As String = If(valor, "")
            ' Every parameter is adVarWChar, sized to its text with a minimum of 1. For example,
            ' "" gets size 1 and "ABC" gets size 3.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next

        Return cmd

    End Function



End Module
