' Stands in for the CDO.Message COM object (Microsoft CDO for Windows 2000, cdosys.dll), which Mono cannot
' create. CreateObject("CDO.Message") finds this class by its ProgId. It sends through System.Net.Mail with
' the fields set in Configuration.Fields (sendusing 2 = SMTP over the network) and fails with CDO's own
' error codes: 0x8004020C no recipient, 0x80040213 no connection to the server, 0x8004020E the server
' answered with an error.
Imports System.Net.Mail
Imports System.Runtime.InteropServices

<ProgId("CDO.Message")>
Public Class Message
    Private Const schema As String = "http://schemas.microsoft.com/cdo/configuration/"
    Public Property From As String = ""
    Public Property [To] As String = ""
    Public Property Subject As String = ""
    Public Property TextBody As String = ""
    Public ReadOnly Property Configuration As New Configuration

    Public Sub Send()
        Dim fields As Dictionary(Of String, Object) = Configuration.Fields.saved
        If Trim([To]) = "" Then Throw New COMException("At least one recipient is required, but none were found.", &H8004020C)
        Using mail As New MailMessage()
            mail.From = New MailAddress(From)
            mail.To.Add([To])
            mail.Subject = Subject
            mail.Body = TextBody
            Using client As New SmtpClient(Setting(fields, "smtpserver", ""), CInt(Setting(fields, "smtpserverport", 25)))
                If CStr(Setting(fields, "smtpauthenticate", "0")) = "1" Then
                    client.UseDefaultCredentials = False
                    client.Credentials = New Net.NetworkCredential(CStr(Setting(fields, "sendusername", "")), CStr(Setting(fields, "sendpassword", "")))
                End If
                client.EnableSsl = CBool(Setting(fields, "smtpusessl", False))
                client.Timeout = CInt(Setting(fields, "smtpconnectiontimeout", 30)) * 1000
                Try
                    client.Send(mail)
                Catch ex As SmtpException When ex.InnerException IsNot Nothing
                    ' No server reply: the connection or the TLS handshake failed.
                    Throw New COMException("The transport failed to connect to the server. " & ex.Message, &H80040213)
                Catch ex As SmtpException
                    Throw New COMException(ex.Message, &H8004020E)
                End Try
            End Using
        End Using
    End Sub

    Private Shared Function Setting(fields As Dictionary(Of String, Object), name As String, fallback As Object) As Object
        Dim value As Object = Nothing
        If fields.TryGetValue(schema & name, value) AndAlso value IsNot Nothing AndAlso CStr(value) <> "" Then Return value
        Return fallback
    End Function
End Class

Public Class Configuration
    Public ReadOnly Property Fields As New Fields
End Class

' Values set through Item take effect on Update, as in CDO.
Public Class Fields
    Private ReadOnly pending As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly saved As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Default Public Property Item(name As String) As Object
        Get
            Dim value As Object = Nothing
            If pending.TryGetValue(name, value) Then Return value
            saved.TryGetValue(name, value)
            Return value
        End Get
        Set(value As Object)
            pending(name) = value
        End Set
    End Property

    Public Sub Update()
        For Each pair As KeyValuePair(Of String, Object) In pending
            saved(pair.Key) = pair.Value
        Next
        pending.Clear()
    End Sub
End Class
