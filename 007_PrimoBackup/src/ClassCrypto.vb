Option Strict On

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net

Public Class ClassCrypto
    Const key As String = "CHANGEME"

    ''' <summary>
    ''' Encrypts the original string
    ''' </summary>
    ''' <param name="strText">String value to be encrypted</param>
    ''' <returns>String</returns>
    ''' <remarks>It uses a secret password to encrypt original string, the same password must be used for decryption of the string</remarks>
    Public Shared Function Encrypt(ByVal strText As String) As String


        Dim key() As Byte = New Byte(-1) {}
        'Declare secret key byre() and store the value of your secret password into it
        Dim IV() As Byte = New Byte() {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        'Declare a local (within the scope of this function) initialization vector, IV of type byte()

        Try
            key = Encoding.UTF8.GetBytes(ClassCrypto.key)
            'Assign the key
            Dim des As DESCryptoServiceProvider = New DESCryptoServiceProvider()
            'Declare an instance of DES Cryprography Service provider
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)
            'Assign the string value passed into the function as parameter, to a byte()
            Dim mStream As MemoryStream = New MemoryStream()
            'Instantiate an object of MemoryStream
            Dim cs As CryptoStream = New CryptoStream(mStream, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            'Instantiate an object of Cryptostream, assign it MemoryStream and combine with DES Cryprography Service Provider object's 
            'CreateEncryptor function's outcome
            'CreateEncryptor is a method of DES Crypto Service provider object, takes Secret and IV keys and encrypts the string value
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            'Write an array of bytes to CryptoStream object
            cs.FlushFinalBlock()
            'This transfers any final bytes
            Return Convert.ToBase64String(mStream.ToArray())
            'Return the encrypted string
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the encrypted string
    ''' </summary>
    ''' <param name="strText">String to be decrypted</param>
    ''' <returns>String</returns>
    ''' <remarks>It uses a secret password for decryption, the same password that is used for encrypting a string</remarks>
    Public Shared Function Decrypt(ByVal strText As String) As String

        Dim key() As Byte = New Byte(-1) {}
        'Declare secret key byre() and store the value of your secret password into it
        Dim IV() As Byte = New Byte() {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        'Declare a local (within the scope of this function) initialization vector, IV of type byte()
        Dim inputByteArray() As Byte = New Byte(strText.Length * 10) {}
        'Initialize an array of bytes with length of the encrypted string, passed into the function

        Try
            key = Encoding.UTF8.GetBytes(ClassCrypto.key)
            'Assign the key, available to you,  to the secret key byre()
            Dim des As New DESCryptoServiceProvider()
            Dim tmp = strText.Trim().Replace(" ", "+")
            'The encrypted string may have a plus sign, "+". When a string is passed through encoding process, the plus sign(+) is replaced by 
            'Blank space. So, if there are any blank spaces in the encrypted string, passed into Decyrpt function, they are replaced by plus(+) sign
            '
            'Next, replace all the space character, if any, with the plus sign. Proper padding is required in order decrypt the string because
            'The length of the encrypted string must be in a multiple of 4
            If (tmp.Length Mod 4 > 0) Then
                tmp = tmp.PadRight(tmp.Length + 4 - (tmp.Length Mod 4), "="c)
            End If

            Convert.FromBase64String(tmp)
            inputByteArray = System.Convert.FromBase64String(tmp)
            'Assign the decoded byte array to inputByteArray[]

            Dim mStream As New MemoryStream()
            'Instantiate a new MemoryStream object
            Dim cs = New CryptoStream(mStream, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
            'Instantiate a newobject of CryptoStream. Pass in the memory stream, decryptor of DES Cryprography Service Provider object
            'Decryptor takes the secret key and IV values to decrypt the string. 
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            'Write out the streams
            cs.FlushFinalBlock()
            'Flush the stream, transfer all the final bytes
            Dim utf8Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            'Instantiate an UTF8 Encoding object
            Return utf8Encoding.GetString(mStream.ToArray())
            'Encode the decrypted string  from CypherStream object and  return it

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Check if a URL is valid
    ''' </summary>
    ''' <param name="mLinkText">string - URL to be checked</param>
    ''' <remarks>Urls are considered as links to resources on the Internet, 
    ''' therefore a web request is used to check validity of a URL</remarks>
    Public Shared Sub IsURLValid(ByVal mLinkText As String)
        'Initialize WebRequest object
        Dim myRequest As WebRequest = Nothing
        Try
            myRequest = WebRequest.Create(New Uri(mLinkText))
            'Check for HTTP Response back from the server
            myRequest.GetResponse().Close()
            myRequest = Nothing
            'Indicate that string is an existing URL/email address/filepath. 
            MessageBox.Show("Indirizzo valido!", "Verifica Host", MessageBoxButtons.OK, MessageBoxIcon.None)

        Catch Ex As Exception
            'In case of any exception, indicate that URL is invalid 
            myRequest = Nothing
            MessageBox.Show("Indirizzo non trovato. Verificare il link e la connessione.", "Verifica Host", MessageBoxButtons.OK, MessageBoxIcon.None)
        End Try
    End Sub
    ''' <summary>
    ''' Check for signal on address host
    ''' </summary>
    ''' <param name="mHostAddress">base site url</param>
    ''' <returns>true if connection access completed, false if otherwise</returns>
    Public Shared Function IsServerAccessible(ByVal mHostAddress As Uri) As Boolean
        Try
            If My.Computer.Network.IsAvailable AndAlso My.Computer.Network.Ping(mHostAddress, 1000) Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False 'No message box here, keep it simple.
        End Try
    End Function

    '''<summary>
    ''' check the website protocol
    '''</summary>
    ''' <param name="mHostAddress">full base url</param>
    ''' <returns>true if higher or equal protocol, false if otherwise</returns>
    Public Function CheckURL(ByVal mHostAddress As String) As Boolean
        Dim URLcheck As Boolean = False

        'Initialize WebRequest object
        Dim myRequest As WebRequest = Nothing
        Try
            myRequest = WebRequest.Create(New Uri(mHostAddress))
            Dim myResponse As WebResponse = myRequest.GetResponse()
            If myResponse.ResponseUri.Scheme = myRequest.RequestUri.Scheme OrElse myResponse.ResponseUri.Scheme = Uri.UriSchemeHttps Then
                URLcheck = True
            End If
            'Check for HTTP Response back from the server

            myResponse.Close()
            myRequest = Nothing
            'Indicate that string is an existing URL/email address/filepath. 
        Catch Ex As Exception
            'In case of any exception, indicate that URL is invalid 
            myRequest = Nothing
            MessageBox.Show(Ex.ToString())
        End Try
        Return URLcheck
    End Function
    Public Shared Function isValidFTPConnection(ByVal mUrl As String, ByVal mUser As String, ByVal mPsw As String) As Object
        Try
            Dim request As FtpWebRequest = CType(WebRequest.Create(mUrl), FtpWebRequest)
            request.Method = WebRequestMethods.Ftp.ListDirectory
            request.Credentials = New NetworkCredential(mUser, mPsw)
            request.GetResponse().Close()
        Catch ex As WebException
            Return False
        End Try
        Return True
    End Function
    Public Shared Function CheckFTPConnection(ByVal mUrl As String, ByVal mUser As String, ByVal mPsw As String) As Boolean
        Dim mRequest As FtpWebRequest = CType(WebRequest.Create(New Uri(mUrl)), FtpWebRequest)
        mRequest.Credentials = New System.Net.NetworkCredential(mUser, mPsw)

        mRequest.Method = WebRequestMethods.Ftp.GetDateTimestamp
        mRequest.UsePassive = True
        mRequest.UseBinary = True
        mRequest.KeepAlive = False

        Dim mResponse As System.Net.FtpWebResponse

        Try
            mResponse = CType(mRequest.GetResponse, System.Net.FtpWebResponse)
            mResponse.Close()
            Return True
        Catch ex As System.Net.WebException
            Dim ftpResp As FtpWebResponse = TryCast(ex.Response, FtpWebResponse)
            If ex.Status = WebExceptionStatus.ProtocolError AndAlso ftpResp IsNot Nothing AndAlso ftpResp.StatusCode <> FtpStatusCode.NotLoggedIn Then
                Return True
            Else
                Return False
            End If
        End Try
    End Function

End Class
