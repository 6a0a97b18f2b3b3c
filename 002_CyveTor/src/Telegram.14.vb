' Looks up a customer account's company contact details for WhatsApp and Telegram notifications
' inside this Windows service class. Both functions follow the same chain of queries on the shared
' dbs connection: from cliente by account to its station, then from est_empresas by station to the
' company id, then from empresas by id to the contact field and nm_emp_mail_emp. Each returns a
' string array whose element 0 is the contact value and element 1 the nm_emp_mail_emp value, or
' "$@*" and "" when any step finds nothing or fails. Errors are written to eventlog_siss and are
' not rethrown.
Imports System.ServiceProcess
Imports System.Threading
Imports Newtonsoft

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Telegram
    Inherits ServiceBase

#Region "Functions Whatsapp Empresa"
    ''' <summary>
    ''' Returns the company's whats_emp value and nm_emp_mail_emp for the given account. Each query
    ''' reads only the first row it gets, so duplicate matches in any table resolve to whichever row
    ''' the database returns first.
    ''' </summary>
    Private Function whatts_empresa(ByVal cuenta_m_emp As String) As String()
        Dim rs_emp As ADODB.Recordset
        Dim rst_tmp As ADODB.Recordset
        Dim rst_tmp_est_emp As ADODB.Recordset
        ' New String(2) gives three elements (0 to 2). Only indices 0 and 1 are ever set, so index
        ' 2 stays Nothing for callers.
        Dim emp_whats_emp As String() = New String(2) {}
        Try
            Dim rst_empresas As ADODB.Recordset
            rst_empresas = New ADODB.Recordset
            ' This only checks whether any company rows exist. An empty empresas table skips every
            ' lookup and returns "$@*".
            rst_empresas.Open("select * from empresas", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_empresas.EOF = True Then
                rst_empresas.Close()
                rst_empresas = Nothing
            Else
                rst_empresas.Close()
                rst_empresas = Nothing
                rst_tmp = New ADODB.Recordset
                ' Doubling single quotes keeps an account such as O'Neil inside the string
                ' literal. An unknown account leaves EOF true and falls through to the sentinel.
                rst_tmp.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_m_emp, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rst_tmp.EOF = False Then
                    rst_tmp_est_emp = New ADODB.Recordset
                    ' estacion is appended as a bare number. A NULL estacion turns into an empty
                    ' string, the WHERE clause becomes incomplete, and Open throws into the Catch
                    ' below.
                    rst_tmp_est_emp.Open("select id_empresa,num_est from est_empresas where num_est = " & rst_tmp.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rst_tmp_est_emp.EOF = False Then
                        rs_emp = New ADODB.Recordset
                        rs_emp.Open("select id,whats_emp,nm_emp_mail_emp from empresas where id = " & rst_tmp_est_emp.Fields("id_empresa").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_emp.EOF = False Then
                            ' A NULL or empty whats_emp is treated like a missing company, so the
                            ' result is the sentinel rather than a blank number.
                            If Not IsDBNull(rs_emp.Fields("whats_emp").Value) Then
                                If Not rs_emp.Fields("whats_emp").Value.ToString = "" Then
                                    emp_whats_emp(0) = rs_emp.Fields("whats_emp").Value.ToString
                                    emp_whats_emp(1) = rs_emp.Fields("nm_emp_mail_emp").Value.ToString
                                    ' Jumping past the fallback assignment keeps the found values.
                                    ' Every route that does not jump ends at the "$@*" lines.
                                    GoTo termina
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' "$@*" is the single "no WhatsApp contact" marker shared with telegram_empresa, so
            ' callers test element 0 against it.
            emp_whats_emp(0) = "$@*"
            emp_whats_emp(1) = ""
termina:
            ' Each recordset is released in its own Try, so a failing Close on one still lets the
            ' others close and does not push the found result into the outer Catch.
            Try
                If rs_emp IsNot Nothing Then
                    ' State is 0 only when a recordset is closed. The check avoids closing a
                    ' recordset whose Open threw, because it was never opened.
                    If rs_emp.State > 0 Then
                        rs_emp.Close()
                    End If
                    rs_emp = Nothing
                End If
            Catch excero_r As Exception
                Err.Clear()
            End Try
            Try
                If rst_tmp IsNot Nothing Then
                    If rst_tmp.State > 0 Then
                        rst_tmp.Close()
                    End If
                    rst_tmp = Nothing
                End If
            Catch excero_r As Exception
                Err.Clear()
            End Try
            Try
                If rst_tmp_est_emp IsNot Nothing Then
                    If rst_tmp_est_emp.State > 0 Then
                        rst_tmp_est_emp.Close()
                    End If
                    rst_tmp_est_emp = Nothing
                End If
            Catch excero_r As Exception
                Err.Clear()
            End Try
            whatts_empresa = emp_whats_emp
        Catch ex As Exception
            ' This path is reached when a query or field access throws. It releases whichever
            ' recordsets were created, logs the message and returns the sentinel pair.
            Err.Clear()
            If rs_emp IsNot Nothing Then
                If rs_emp.State > 0 Then
                    rs_emp.Close()
                End If
                rs_emp = Nothing
            End If
            If rst_tmp IsNot Nothing Then
                If rst_tmp.State > 0 Then
                    rst_tmp.Close()
                End If
                rst_tmp = Nothing
            End If
            If rst_tmp_est_emp IsNot Nothing Then
                If rst_tmp_est_emp.State > 0 Then
                    rst_tmp_est_emp.Close()
                End If
                rst_tmp_est_emp = Nothing
            End If
            ' Only the exception message is logged, not the account, so one entry cannot be traced
            ' back to a customer.
            eventlog_siss.WriteEntry("Error Whatsapp Empresa: " & ex.Message)
            emp_whats_emp(0) = "$@*"
            emp_whats_emp(1) = ""
            whatts_empresa = emp_whats_emp
        End Try
    End Function
    ''' <summary>
    ''' Same lookup chain as whatts_empresa, but returns tk_telegram_emp in element 0 instead of the
    ''' WhatsApp field.
    ''' </summary>
    Private Function telegram_empresa(ByVal cuenta_m_emp As String) As String()
        Dim rst_tmp As ADODB.Recordset
        Dim rst_tmp_est_emp As ADODB.Recordset
        Dim rs_emp As ADODB.Recordset
        Dim emp_whats_emp As String() = New String(2) {}
        Try
            Dim rst_empresas As ADODB.Recordset
            rst_empresas = New ADODB.Recordset
            rst_empresas.Open("select * from empresas", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_empresas.EOF = True Then
                rst_empresas.Close()
                rst_empresas = Nothing
            Else
                rst_empresas.Close()
                rst_empresas = Nothing
                rst_tmp = New ADODB.Recordset
                rst_tmp.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_m_emp, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rst_tmp.EOF = False Then
                    rst_tmp_est_emp = New ADODB.Recordset
                    rst_tmp_est_emp.Open("select id_empresa,num_est from est_empresas where num_est = " & rst_tmp.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rst_tmp_est_emp.EOF = False Then
                        rs_emp = New ADODB.Recordset
                        ' A NULL id_empresa becomes an empty string here too, which makes the SQL
                        ' fail and routes control to the Catch.
                        rs_emp.Open("select id,tk_telegram_emp,nm_emp_mail_emp from empresas where id = " & rst_tmp_est_emp.Fields("id_empresa").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_emp.EOF = False Then
                            If Not IsDBNull(rs_emp.Fields("tk_telegram_emp").Value) Then
                                If Not rs_emp.Fields("tk_telegram_emp").Value.ToString = "" Then
                                    emp_whats_emp(0) = rs_emp.Fields("tk_telegram_emp").Value.ToString
                                    emp_whats_emp(1) = rs_emp.Fields("nm_emp_mail_emp").Value.ToString
                                    GoTo termina
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            emp_whats_emp(0) = "$@*"
            emp_whats_emp(1) = ""
termina:
            ' Unlike whatts_empresa, these releases are not wrapped individually. A Close that
            ' throws here jumps to the Catch, which overwrites an already found token with "$@*".
            If rs_emp IsNot Nothing Then
                If rs_emp.State > 0 Then
                    rs_emp.Close()
                End If
                rs_emp = Nothing
            End If
            If rst_tmp IsNot Nothing Then
                If rst_tmp.State > 0 Then
                    rst_tmp.Close()
                End If
                rst_tmp = Nothing
            End If
            If rst_tmp_est_emp IsNot Nothing Then
                If rst_tmp_est_emp.State > 0 Then
                    rst_tmp_est_emp.Close()
                End If
                rst_tmp_est_emp = Nothing
            End If
            telegram_empresa = emp_whats_emp
        Catch ex As Exception
            ' Closing is attempted again for recordsets that are still open. A second failure at
            ' this point is not caught inside this function.
            Err.Clear()
            If rs_emp IsNot Nothing Then
                If rs_emp.State > 0 Then
                    rs_emp.Close()
                End If
                rs_emp = Nothing
            End If
            If rst_tmp IsNot Nothing Then
                If rst_tmp.State > 0 Then
                    rst_tmp.Close()
                End If
                rst_tmp = Nothing
            End If
            If rst_tmp_est_emp IsNot Nothing Then
                If rst_tmp_est_emp.State > 0 Then
                    rst_tmp_est_emp.Close()
                End If
                rst_tmp_est_emp = Nothing
            End If
            eventlog_siss.WriteEntry("Error Telegram Empresa: " & ex.Message)
            ' This is the same sentinel and empty name as the not-found path, so callers cannot
            ' tell a database error from a company that has no token.
            emp_whats_emp(0) = "$@*"
            emp_whats_emp(1) = ""
            telegram_empresa = emp_whats_emp
        End Try
    End Function

#End Region
End Class
