' Stand-in for the NBS identity and Uniclass 2015 toolkit web service: an HTTP server on 127.0.0.1,
' port from the command line, that issues client-credentials tokens and answers the toolkit paths
' from the sample classification data in uniclass2015.json (one ClassificationNode tree per role).
'   NBSService.exe <port>
'   POST /core/connect/token                                 a bearer token
'   GET  /Definitions/uniclass2015/<role>/<level>            the role's tree, <level> deep
'   GET  /Definitions/uniclass2015/<notation>/1              the node, without its children
'   GET  /Definitions/uniclass2015/ancestors/<notation>      its ancestors, nearest first
' Toolkit requests need a token that this server issued; an unknown role or notation gets a 404.
Imports System.Net
Imports Newtonsoft.Json.Linq

Module NBSService
    Private ReadOnly Tokens As New HashSet(Of String)
    Private Roots As JArray

    Function Main(args As String()) As Integer
        Dim port = If(args.Length > 0, args(0), "5080")
        Roots = JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "uniclass2015.json")))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("NBS service stand-in listening on http://127.0.0.1:" & port & "/")
        While True
            Dim context = listener.GetContext()
            Try
                Dim answer = Handle(context.Request)
                Reply(context.Response, answer.Key, answer.Value)
            Catch ex As Exception
                Reply(context.Response, 500, New JObject(New JProperty("error", ex.Message)))
            End Try
        End While
        Return 0
    End Function

    Private Sub Reply(response As HttpListenerResponse, status As Integer, body As JToken)
        Dim bytes = Text.Encoding.UTF8.GetBytes(If(body Is Nothing, "", body.ToString(Newtonsoft.Json.Formatting.None)))
        response.StatusCode = status
        response.ContentType = "application/json"
        response.ContentLength64 = bytes.Length
        response.OutputStream.Write(bytes, 0, bytes.Length)
        response.Close()
    End Sub

    Private Function Answer(status As Integer, Optional body As JToken = Nothing) As KeyValuePair(Of Integer, JToken)
        Return New KeyValuePair(Of Integer, JToken)(status, body)
    End Function

    Private Function Handle(request As HttpListenerRequest) As KeyValuePair(Of Integer, JToken)
        Dim path = request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        If request.HttpMethod = "POST" AndAlso request.Url.AbsolutePath.EndsWith("/connect/token") Then
            Dim form = Web.HttpUtility.ParseQueryString(New IO.StreamReader(request.InputStream).ReadToEnd())
            If form("grant_type") <> "client_credentials" Then Return Answer(400, New JObject(New JProperty("error", "unsupported_grant_type")))
            Dim token = Guid.NewGuid().ToString("N")
            SyncLock Tokens
                Tokens.Add(token)
            End SyncLock
            Return Answer(200, New JObject(New JProperty("access_token", token), New JProperty("token_type", "Bearer"), New JProperty("expires_in", 3600)))
        End If
        Dim bearer = If(request.Headers("Authorization"), "").Replace("Bearer ", "")
        If Not Tokens.Contains(bearer) Then Return Answer(401, New JObject(New JProperty("error", "invalid_token")))
        If path.Length <> 4 OrElse path(0) <> "Definitions" OrElse path(1) <> "uniclass2015" Then Return Answer(404)
        If path(2) = "ancestors" Then
            Dim chain = Lineage(path(3))
            If chain Is Nothing Then Return Answer(404)
            Return Answer(200, New JArray(chain.Take(chain.Count - 1).Reverse().Select(Function(n) Trimmed(n, 0))))
        End If
        Dim found = Lineage(path(2))
        If found Is Nothing OrElse Not Integer.TryParse(path(3), Nothing) Then Return Answer(404)
        Return Answer(200, Trimmed(found.Last(), If(found.Count = 1, CInt(path(3)), 0)))
    End Function

    ''' <summary>The nodes from the role's root down to the notation, or Nothing when it is unknown.</summary>
    Private Function Lineage(notation As String) As List(Of JObject)
        Dim chain As New List(Of JObject)
        Dim level As IEnumerable(Of JToken) = Roots
        Do
            Dim node = level.Cast(Of JObject).FirstOrDefault(Function(n) notation = CStr(n("Notation")) OrElse notation.StartsWith(CStr(n("Notation")) & "_"))
            If node Is Nothing Then Return Nothing
            chain.Add(node)
            If CStr(node("Notation")) = notation Then Return chain
            level = If(node("Children"), New JArray())
        Loop
    End Function

    ''' <summary>A copy of the node with its children kept to the given depth.</summary>
    Private Function Trimmed(node As JObject, depth As Integer) As JObject
        Dim copy = New JObject(New JProperty("Notation", node("Notation")), New JProperty("Title", node("Title")))
        If depth > 0 Then copy.Add("Children", New JArray(node("Children").Cast(Of JObject).Select(Function(c) Trimmed(c, depth - 1))))
        Return copy
    End Function
End Module
