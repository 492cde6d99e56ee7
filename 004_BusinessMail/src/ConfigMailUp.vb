''' <summary>
''' Holds an access token, a refresh token and an expiry date as plain read/write properties, each
''' backed by a private field. Nothing here validates the values, compares the expiry with the
''' current time or renews a token, so callers must set the values and check them themselves.
''' </summary>
Public Class ConfigMailUp
    Private Shared objMailUpClient As Object

    Private accessToken_MailUp As String
    Private refreshToken_MailUp As String
    Private expireToken_MailUp As Date

#Region "--------- COSTRUTTORE ---------"
    ''' <summary>
    ''' Costruttore
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub
#End Region

    Public Property AccessTokenMailUp() As String
        Get
            Return accessToken_MailUp
        End Get
        Set(ByVal value As String)
            accessToken_MailUp = value
        End Set
    End Property

    Public Property RefreshTokenMailUp() As String
        Get
            Return refreshToken_MailUp
        End Get
        Set(ByVal value As String)
            refreshToken_MailUp = value
        End Set
    End Property


    Public Property ExpireTokenMailUp() As Date
        Get
            Return expireToken_MailUp
        End Get
        Set(ByVal value As Date)
            expireToken_MailUp = value
        End Set
    End Property

End Class
