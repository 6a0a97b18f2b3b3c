' Stand-in for the HTTP services the programs send to, on one local port:
' - Telegram Bot API: /bot<token>/getMe, sendChatAction, sendMessage (GET query or POST form), answered as
'   api.telegram.org does ({"ok":...}; 401 for a token that is not "<bot id>:<secret>", 400 for missing fields);
' - WhatsApp relay servers: form POST numero, mensaje, tipo, path_file, answered "Test Mensaje" (tipo
'   test-telegram), "Mensaje Enviado", or "Falla Envio" (no number or text, or a send-media file that is missing);
' - requests sent through it as an HTTP proxy (004's internet check) are answered "OK" like any other path;
' - WhatsApp Cloud API: JSON body with messaging_product, Bearer token required, answered as graph.facebook.com;
' - SMS web gateways and anything else: "OK".
' Usage: HttpGateway.exe <port> <record file>. Each request is appended to the record file as one JSON line
' {"method","path","query","body"}, query and body as received (still URL-encoded), before it is answered.
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Script.Serialization

Module HttpGateway
    Private ReadOnly json As New JavaScriptSerializer
    Private record_file As String
    Private sent As Integer

    Sub Main(args As String())
        record_file = args(1)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(context))
        End While
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim body As String
        Using reader As New IO.StreamReader(request.InputStream, Text.Encoding.UTF8)
            body = reader.ReadToEnd()
        End Using
        Dim path As String = request.RawUrl.Split("?"c)(0)
        Dim query As String = If(request.RawUrl.Contains("?"), request.RawUrl.Substring(request.RawUrl.IndexOf("?"c) + 1), "")
        SyncLock json
            IO.File.AppendAllText(record_file, json.Serialize(New Dictionary(Of String, String) From {
                {"method", request.HttpMethod}, {"path", path}, {"query", query}, {"body", body}}) & vbLf)
        End SyncLock
        Dim form As Specialized.NameValueCollection = HttpUtility.ParseQueryString(If(request.HttpMethod = "POST" AndAlso Not body.StartsWith("{"), body, query))
        Dim status As Integer = 200
        Dim reply As Object
        Dim bot As Match = Regex.Match(path, "^/bot([^/]*)/(\w+)$")
        If bot.Success Then
            reply = Telegram(HttpUtility.UrlDecode(bot.Groups(1).Value), bot.Groups(2).Value.ToLowerInvariant(), form, status)
        ElseIf body.StartsWith("{") AndAlso body.Contains("""messaging_product""") Then
            reply = CloudApi(body, request.Headers("Authorization"), status)
        ElseIf request.HttpMethod = "POST" AndAlso form("numero") IsNot Nothing Then
            reply = Relay(form)
        Else
            reply = "OK"
        End If
        Dim answer As String = If(TypeOf reply Is String, reply, json.Serialize(reply))
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(answer)
        context.Response.StatusCode = status
        context.Response.ContentType = If(TypeOf reply Is String, "text/plain", "application/json") & "; charset=utf-8"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    Private Function Telegram(token As String, method As String, form As Specialized.NameValueCollection, ByRef status As Integer) As Object
        Dim owner As Match = Regex.Match(token, "^(\d+):\S+$")
        If Not owner.Success Then Return Failure(401, "Unauthorized", status)
        Dim me_bot As New Dictionary(Of String, Object) From {{"id", CLng(owner.Groups(1).Value)}, {"is_bot", True}, {"first_name", "Bot " & owner.Groups(1).Value}}
        Select Case method
            Case "getme"
                Return Ok(me_bot)
            Case "sendchataction", "sendmessage"
                If String.IsNullOrEmpty(form("chat_id")) Then Return Failure(400, "Bad Request: chat_id is empty", status)
                If Not Regex.IsMatch(form("chat_id"), "^(-?\d+|@\w+)$") Then Return Failure(400, "Bad Request: chat not found", status)
                If method = "sendchataction" Then
                    If String.IsNullOrEmpty(form("action")) Then Return Failure(400, "Bad Request: action is empty", status)
                    Return Ok(True)
                End If
                If String.IsNullOrEmpty(form("text")) Then Return Failure(400, "Bad Request: message text is empty", status)
                If form("text").Length > 4096 Then Return Failure(400, "Bad Request: message is too long", status)
                Return Ok(New Dictionary(Of String, Object) From {{"message_id", Threading.Interlocked.Increment(sent)}, {"from", me_bot},
                    {"chat", New Dictionary(Of String, Object) From {{"id", If(IsNumeric(form("chat_id")), CObj(CLng(form("chat_id"))), form("chat_id"))}, {"type", "private"}}},
                    {"date", CLng((Date.UtcNow - New Date(1970, 1, 1)).TotalSeconds)}, {"text", form("text")}})
            Case Else
                Return Failure(404, "Not Found", status)
        End Select
    End Function

    Private Function Ok(result As Object) As Object
        Return New Dictionary(Of String, Object) From {{"ok", True}, {"result", result}}
    End Function

    Private Function Failure(code As Integer, description As String, ByRef status As Integer) As Object
        status = code
        Return New Dictionary(Of String, Object) From {{"ok", False}, {"error_code", code}, {"description", description}}
    End Function

    Private Function Relay(form As Specialized.NameValueCollection) As String
        If form("tipo") = "test-telegram" Then Return "Test Mensaje"
        If Not Regex.IsMatch(If(form("numero"), ""), "^\d+$") OrElse String.IsNullOrEmpty(form("mensaje")) Then Return "Falla Envio"
        If form("tipo") = "send-media" AndAlso Not IO.File.Exists(form("path_file")) Then Return "Falla Envio"
        Return "Mensaje Enviado"
    End Function

    Private Function CloudApi(body As String, authorization As String, ByRef status As Integer) As Object
        If Not Regex.IsMatch(If(authorization, ""), "^Bearer \S+$") Then
            status = 401
            Return New Dictionary(Of String, Object) From {{"error", New Dictionary(Of String, Object) From {{"message", "Invalid OAuth access token."}, {"type", "OAuthException"}, {"code", 190}}}}
        End If
        Dim message As Dictionary(Of String, Object) = json.DeserializeObject(body)
        If Not message.ContainsKey("to") OrElse Not message.ContainsKey("type") Then
            status = 400
            Return New Dictionary(Of String, Object) From {{"error", New Dictionary(Of String, Object) From {{"message", "(#100) The parameters to and type are required."}, {"type", "OAuthException"}, {"code", 100}}}}
        End If
        Return New Dictionary(Of String, Object) From {{"messaging_product", "whatsapp"},
            {"contacts", {New Dictionary(Of String, Object) From {{"input", message("to")}, {"wa_id", message("to")}}}},
            {"messages", {New Dictionary(Of String, Object) From {{"id", "wamid." & Threading.Interlocked.Increment(sent)}}}}}
    End Function
End Module
