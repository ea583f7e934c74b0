' Stand-in for the Thinktecture OAuth2 client (Thinktecture.IdentityModel.Client): a plain OAuth 2.0
' client-credentials token request, and the bearer-token helper for HttpClient. Every await uses
' ConfigureAwait(False), since callers block on the result from the UI thread.
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

Namespace Thinktecture.IdentityModel.Client

    Public Class TokenResponse
        Public ReadOnly Property Raw As String
        Public ReadOnly Property HttpErrorStatusCode As Net.HttpStatusCode
        Public ReadOnly Property IsHttpError As Boolean
        Friend Sub New(raw As String, status As Net.HttpStatusCode, isHttpError As Boolean)
            Me.Raw = raw : HttpErrorStatusCode = status : Me.IsHttpError = isHttpError
        End Sub
        Private Function Field(name As String) As String
            If IsHttpError OrElse String.IsNullOrEmpty(Raw) Then Return Nothing
            Return CStr(JObject.Parse(Raw)(name))
        End Function
        Public ReadOnly Property AccessToken As String
            Get
                Return Field("access_token")
            End Get
        End Property
        Public ReadOnly Property TokenType As String
            Get
                Return Field("token_type")
            End Get
        End Property
        Public ReadOnly Property IsError As Boolean
            Get
                Return IsHttpError OrElse Field("error") IsNot Nothing
            End Get
        End Property
    End Class

    Public Class OAuth2Client
        Private ReadOnly _address As Uri, _clientId As String, _clientSecret As String
        Public Sub New(address As Uri, clientId As String, clientSecret As String)
            _address = address : _clientId = clientId : _clientSecret = clientSecret
        End Sub

        ''' <summary>POSTs grant_type=client_credentials with the scope and the client's credentials.</summary>
        Public Async Function RequestClientCredentialsAsync(Optional scope As String = Nothing) As Task(Of TokenResponse)
            ' The client id and secret go in the form body, whereas Thinktecture's client by
            ' default sends them as a Basic authorization header.
            Dim form As New Dictionary(Of String, String) From {{"grant_type", "client_credentials"}, {"client_id", _clientId}, {"client_secret", _clientSecret}}
            If scope IsNot Nothing Then form("scope") = scope
            Using client As New HttpClient
                Dim response = Await client.PostAsync(_address, New FormUrlEncodedContent(form)).ConfigureAwait(False)
                Dim body = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                Return New TokenResponse(body, response.StatusCode, Not response.IsSuccessStatusCode)
            End Using
        End Function
    End Class

    Public Module HttpClientExtensions
        <Extension>
        Public Sub SetBearerToken(client As HttpClient, token As String)
            client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", token)
        End Sub
    End Module
End Namespace
