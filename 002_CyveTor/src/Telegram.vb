' Part of a Windows service class that finds, for a monitored account, the WhatsApp or Telegram
' contact of the company serving it. Both lookup functions follow the same chain: the account's
' cliente row gives a station, est_empresas maps that station to a company id, and the empresas
' row supplies the contact value and nm_emp_mail_emp. Each reads through the shared dbs connection
' and logs failures to eventlog_siss. When any step finds nothing or throws, each returns the
' sentinel "$@*" in slot 0, so callers must test for that value rather than for Nothing.
Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

#Region "Constatantes de identificacao do servico no log"
    ''' <summary>
    ''' An event source is registered against a single log, so these two names are meant to be used
    ''' together as one pair.
    ''' </summary>
    Public Const EventLogSource As String = "TELEGRAM_Tellatra_Source"
    Public Const EventLogName As String = "TELEGRAM_Tellatra_Log"
#End Region

    Dim _TOKEN As String
    Dim server_url As String
    Dim whats_api_TOKEN As String


    Dim token_whats As String
    Dim id_whats_tkn As String

    Dim thread_whats As System.Threading.Thread
    Dim thread_whats_svr As System.Threading.Thread
    Dim thread_test_whats As System.Threading.Thread
    Dim thread_regis_fault_whats As System.Threading.Thread
    Dim thread_whats_emp As System.Threading.Thread


    Dim thread_ini_whats As System.Threading.Thread
    Dim thread_ini_telegr As System.Threading.Thread
    Dim thread_telgr_sends As System.Threading.Thread
    Dim thread_whats_sends As System.Threading.Thread
    Dim thread_whats_dist As System.Threading.Thread
    Dim thread_whats_api As System.Threading.Thread

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Resolves cuenta_m_emp to its company's WhatsApp contact. It returns {whats_emp,
    ''' nm_emp_mail_emp} on success and {"$@*", ""} otherwise; it never throws to the caller.
    ''' </summary>
    Private Function whatts_empresa(ByVal cuenta_m_emp As String) As String()

        ' Declaring (2) gives three slots, 0 to 2, but only slots 0 and 1 are filled and slot 2
        ' stays Nothing.
        Dim result_emp_whats(2) As String
        Dim rs_tk_emp As ADODB.Recordset = Nothing
        Dim rs_est As ADODB.Recordset = Nothing
        Dim rs_est_emp As ADODB.Recordset = Nothing
        Dim rst_empresas As ADODB.Recordset
        Try
            rst_empresas = New ADODB.Recordset

            ' Checks only whether empresas has any rows. If the table is empty, the whole chain is
            ' skipped and the sentinel is returned.
            rst_empresas.Open("select * from empresas", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rst_empresas.EOF = True Then
                rst_empresas.Close()
                rst_empresas = Nothing
            Else
                rst_empresas.Close()
                rst_empresas = Nothing

                rs_est = New ADODB.Recordset
                ' Single quotes are doubled so that an account such as O'Brien becomes 'O''Brien'
                ' inside the SQL literal.
                rs_est.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_m_emp, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_est.EOF = False Then
                    rs_est_emp = New ADODB.Recordset
                    ' The station is placed in the SQL unquoted. A DBNull station becomes ""
                    ' through ToString, which leaves "num_est = " with no value, so the query
                    ' fails and the Catch returns the sentinel.
                    rs_est_emp.Open("select id_empresa,num_est from est_empresas where num_est = " & rs_est.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_est_emp.EOF = False Then
                        rs_tk_emp = New ADODB.Recordset
                        rs_tk_emp.Open("select id,whats_emp,nm_emp_mail_emp from empresas where id = " & rs_est_emp.Fields("id_empresa").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs_tk_emp.EOF = False Then
                            ' Both checks must pass: a NULL whats_emp and an empty one are each
                            ' treated as having no contact.
                            If Not IsDBNull(rs_tk_emp.Fields("whats_emp").Value) Then
                                If rs_tk_emp.Fields("whats_emp").Value.ToString <> "" Then
                                    result_emp_whats(0) = rs_tk_emp.Fields("whats_emp").Value.ToString
                                    ' A NULL nm_emp_mail_emp becomes "" through DBNull.ToString,
                                    ' so slot 1 is never Nothing on success.
                                    result_emp_whats(1) = rs_tk_emp.Fields("nm_emp_mail_emp").Value.ToString
                                    ' Jumping over the sentinel assignment is the only way a found
                                    ' contact survives. Every other path falls through to the
                                    ' "$@*" lines.
                                    GoTo salta
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Reached when any lookup in the chain returns no row or the contact is NULL or empty.
            result_emp_whats(0) = "$@*"
            result_emp_whats(1) = ""
salta:
            ' Each close has its own Try, so a failure while closing one recordset neither skips
            ' the others nor replaces a result that was already found.
            Try
                If rs_tk_emp IsNot Nothing Then
                    ' ADODB State 0 means closed, so Close is called only on a recordset that
                    ' actually opened.
                    If rs_tk_emp.State > 0 Then
                        rs_tk_emp.Close()
                    End If
                    rs_tk_emp = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                If rs_est IsNot Nothing Then
                    If rs_est.State > 0 Then
                        rs_est.Close()
                    End If
                    rs_est = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                If rs_est_emp IsNot Nothing Then
                    If rs_est_emp.State > 0 Then
                        rs_est_emp.Close()
                    End If
                    rs_est_emp = Nothing
                End If
            Catch ex As Exception
                Err.Clear()
            End Try

            whatts_empresa = result_emp_whats
        Catch ex As Exception
            Err.Clear()
            If rs_tk_emp IsNot Nothing Then
                If rs_tk_emp.State > 0 Then
                    rs_tk_emp.Close()
                End If
                rs_tk_emp = Nothing
            End If
            If rs_est IsNot Nothing Then
                If rs_est.State > 0 Then
                    rs_est.Close()
                End If
                rs_est = Nothing
            End If
            If rs_est_emp IsNot Nothing Then
                If rs_est_emp.State > 0 Then
                    rs_est_emp.Close()
                End If
                rs_est_emp = Nothing
            End If

            eventlog_siss.WriteEntry("Error Whatsapp Empresa: " & ex.Message)
            result_emp_whats(0) = "$@*"
            result_emp_whats(1) = ""

            whatts_empresa = result_emp_whats
        End Try
    End Function

    ''' <summary>
    ''' Same account, station and company chain as whatts_empresa, but it reads tk_telegram_emp
    ''' instead of whats_emp. It returns {token, nm_emp_mail_emp} or {"$@*", ""}.
    ''' </summary>
    Private Function telegram_empresa(ByVal cuenta_m_emp As String) As String()

        ' Three slots, 0 to 2; only 0 and 1 are assigned.
        Dim result_emp_tlgr(2) As String
        Dim rs_tk_emp As ADODB.Recordset = Nothing
        Dim rs_est As ADODB.Recordset = Nothing
        Dim rs_est_emp As ADODB.Recordset = Nothing

        Try
            Dim rst_empresas As New ADODB.Recordset

            rst_empresas.Open("select * from empresas", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rst_empresas.EOF = True Then
                rst_empresas.Close()
                rst_empresas = Nothing
            Else

                rst_empresas.Close()
                rst_empresas = Nothing

                rs_est = New ADODB.Recordset
                ' Doubling single quotes keeps the account value inside its SQL string literal.
                rs_est.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_m_emp, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_est.EOF = False Then

                    rs_est_emp = New ADODB.Recordset
                    ' A DBNull or empty estacion produces an incomplete WHERE clause, and the
                    ' resulting error is handled by the Catch below.
                    rs_est_emp.Open("select id_empresa,num_est from est_empresas where num_est = " & rs_est.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_est_emp.EOF = False Then
                        rs_tk_emp = New ADODB.Recordset
                        ' The rows are only read.
                        rs_tk_emp.Open("select id,tk_telegram_emp,nm_emp_mail_emp from empresas where id = " & rs_est_emp.Fields("id_empresa").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs_tk_emp.EOF = False Then

                            ' A NULL or empty tk_telegram_emp both lead to the sentinel, never to
                            ' an empty token.
                            If Not IsDBNull(rs_tk_emp.Fields("tk_telegram_emp").Value) Then
                                If rs_tk_emp.Fields("tk_telegram_emp").Value.ToString <> "" Then
                                    result_emp_tlgr(0) = rs_tk_emp.Fields("tk_telegram_emp").Value.ToString
                                    result_emp_tlgr(1) = rs_tk_emp.Fields("nm_emp_mail_emp").Value.ToString
                                    ' Skips the sentinel lines so that the token found is the
                                    ' value returned.
                                    GoTo salta
                                End If
                            End If

                        End If


                    End If

                End If

            End If

            result_emp_tlgr(0) = "$@*"
            result_emp_tlgr(1) = ""
salta:
            ' Unlike whatts_empresa, these closes are not individually guarded. If a Close throws
            ' here, control goes to the Catch, which returns "$@*" even when a token was found.
            If rs_tk_emp IsNot Nothing Then
                If rs_tk_emp.State > 0 Then
                    rs_tk_emp.Close()
                End If
                rs_tk_emp = Nothing
            End If
            If rs_est IsNot Nothing Then
                If rs_est.State > 0 Then
                    rs_est.Close()
                End If
                rs_est = Nothing
            End If
            If rs_est_emp IsNot Nothing Then
                If rs_est_emp.State > 0 Then
                    rs_est_emp.Close()
                End If
                rs_est_emp = Nothing
            End If
            telegram_empresa = result_emp_tlgr

        Catch ex As Exception
            Err.Clear()

            ' Closing is repeated here because the exception may come from any point in the chain,
            ' leaving any subset of the recordsets open.
            If rs_tk_emp IsNot Nothing Then
                If rs_tk_emp.State > 0 Then
                    rs_tk_emp.Close()
                End If
                rs_tk_emp = Nothing
            End If
            If rs_est IsNot Nothing Then
                If rs_est.State > 0 Then
                    rs_est.Close()
                End If
                rs_est = Nothing
            End If
            If rs_est_emp IsNot Nothing Then
                If rs_est_emp.State > 0 Then
                    rs_est_emp.Close()
                End If
                rs_est_emp = Nothing
            End If


            ' Only the message is logged. Callers receive the same sentinel whether the contact
            ' was missing or the query failed.
            eventlog_siss.WriteEntry("Error Telegram Empresa: " & ex.Message)
            result_emp_tlgr(0) = "$@*"
            result_emp_tlgr(1) = ""
            telegram_empresa = result_emp_tlgr
        End Try
    End Function

End Class
