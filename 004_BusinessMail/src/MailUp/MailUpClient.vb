Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Namespace MailUp

''' <summary>
''' Client of the MailUp REST API: logs on with the OAuth2 password grant at TokenEndpoint, keeps
''' the access token in the object and sends each call with it as a bearer token. An error answer,
''' or no answer, raises MailUpException with the HTTP status (0 when there is none) and the text.
''' </summary>
Public Class MailUpClient
    ''' <summary>
    ''' Sent with the user name and password in the body of the token request; the shown code reads
    ''' them nowhere else.
    ''' </summary>
    Private ReadOnly m_ClientId As String
    Private ReadOnly m_ClientSecret As String

    Public Property ConsoleEndpoint As String
    Public Property MailstatisticsEndpoint As String
    Public Property LogonEndpoint As String
    Public Property AuthorizationEndpoint As String
    Public Property TokenEndpoint As String
    ''' <summary>
    ''' Set by a logon that succeeds and cleared when each logon starts; while it is Nothing, Send
    ''' adds no Authorization header, so calls go out without credentials.
    ''' </summary>
    Public Property AccessToken As String

    Public Sub New(ByVal clientId As String, ByVal clientSecret As String, ByVal callbackUri As String)
        m_ClientId = clientId
        m_ClientSecret = clientSecret
    End Sub

    ''' <summary>
    ''' Address that, POSTed with the token, answers {"Link":{"href":...}}: the console opened
    ''' without a second logon.
    ''' </summary>
    Public ReadOnly Property SingleSignOn As String
        Get
            Return ConsoleEndpoint & "/Console/Authentication/SingleSignOn"
        End Get
    End Property

    Public Sub LogOnWithUsernamePassword(ByVal username As String, ByVal password As String)
        ' Cleared before the request, so a logon that throws below leaves Nothing rather than a
        ' token from an earlier account.
        AccessToken = Nothing
        ' Each value is percent-escaped so that an "&", "=" or space cannot split the form: a
        ' password "a&b" goes as "a%26b". Nothing is sent as an empty value.
        Dim body As String = "grant_type=password&username=" & Uri.EscapeDataString(If(username, "")) &
            "&password=" & Uri.EscapeDataString(If(password, "")) &
            "&client_id=" & Uri.EscapeDataString(If(m_ClientId, "")) &
            "&client_secret=" & Uri.EscapeDataString(If(m_ClientSecret, ""))
        ' withToken is False here: the token request carries its credentials in the form fields,
        ' never in a bearer header.
        Dim answer As String = Send(TokenEndpoint, "POST", body, "application/x-www-form-urlencoded", "application/json", False)
        ' A JSON object deserializes to Dictionary(Of String, Object); an answer without
        ' "access_token" throws KeyNotFoundException, and AccessToken stays Nothing.
        Dim tokens As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(answer)
        AccessToken = tokens("access_token").ToString()
    End Sub

    Public Function RetreiveAccessToken(ByVal username As String, ByVal password As String) As String
        LogOnWithUsernamePassword(username, password)
        Return AccessToken
    End Function

    Public Function CallMethod(ByVal url As String, ByVal verb As String, ByVal body As String, ByVal type As ContentType) As String
        ' Any type other than Xml means JSON, and the same type goes in both Content-Type and
        ' Accept.
        Dim mime As String = If(type = ContentType.Xml, "application/xml", "application/json")
        Return Send(url, verb, body, mime, mime, True)
    End Function

    Private Function Send(ByVal url As String, ByVal verb As String, ByVal body As String, ByVal contentType As String, ByVal accept As String, ByVal withToken As Boolean) As String
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = verb
            request.ContentType = contentType
            request.Accept = accept
            If withToken AndAlso AccessToken IsNot Nothing Then request.Headers(HttpRequestHeader.Authorization) = "Bearer " & AccessToken
            ' A body is written when one is given, and always for POST and PUT, so a POST with
            ' Nothing still sends an empty body with ContentLength 0; a GET with Nothing sends
            ' none.
            If body IsNot Nothing OrElse verb = "POST" OrElse verb = "PUT" Then
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(body, ""))
                ' The length counts bytes, not characters: "è" counts as 2 in UTF-8.
                request.ContentLength = bytes.Length
                Using stream As Stream = request.GetRequestStream()
                    stream.Write(bytes, 0, bytes.Length)
                End Using
            End If
            ' An answer with status 400 or above comes out of GetResponse as a WebException and is
            ' handled below.
            Using response As WebResponse = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As WebException
            ' There is no response object for a timeout, a refused connection or a name that does
            ' not resolve; these raise status 0 with the exception's message.
            Dim errorResponse As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
            If errorResponse Is Nothing Then Throw New MailUpException(0, ex.Message)
            Using reader As New StreamReader(errorResponse.GetResponseStream(), Encoding.UTF8)
                Dim text As String = reader.ReadToEnd()
                ' The body text is preferred, and an empty body falls back to the status line: a
                ' 401 with no body gives "Unauthorized".
                Throw New MailUpException(CInt(errorResponse.StatusCode), If(text.Length > 0, text, errorResponse.StatusDescription))
            End Using
        Catch ex As UriFormatException
            ' A malformed address fails in WebRequest.Create before any traffic and is also
            ' reported as status 0.
            Throw New MailUpException(0, ex.Message)
        End Try
    End Function
End Class

End Namespace
