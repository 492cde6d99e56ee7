Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography


Public Class clsProtectXmlFile

    Public Shared Sub Encrypt(inputFilePath As String, outputfilePath As String)

        Dim password As String = "PASSWORD_PLACEHOLDER"

        Using aes__1 As Aes = Aes.Create()

            Dim pdb = New Rfc2898DeriveBytes(password, Encoding.UTF8.GetBytes("FILE_SALT_PLACEHOLDER"))

            aes__1.Key = pdb.GetBytes(32)
            aes__1.IV = pdb.GetBytes(16)

            ' Now, encrypt the file

            Using fsOuput As New FileStream(outputfilePath, FileMode.Create)

                Using cs As New CryptoStream(fsOuput, aes__1.CreateEncryptor(), CryptoStreamMode.Write)

                    Using fsInput As New FileStream(inputFilePath, FileMode.Open)

                        Dim data As Integer
                        Do
                            ' Read one byte from FileStream fsInput
                            data = fsInput.ReadByte()
                            ' Write one byte at a tme from the CrypteStream to the FileStream
                            If data <> -1 Then
                                cs.WriteByte(CType(data, Byte))
                            Else
                                Exit Do
                            End If
                        Loop

                    End Using
                End Using
            End Using

        End Using

    End Sub

    Public Shared Sub Decrypt(inputFilePath As String, outputfilePath As String)

        Dim password As String = "PASSWORD_PLACEHOLDER"

        Using aes__1 As Aes = Aes.Create()

            Dim pdb = New Rfc2898DeriveBytes(password, Encoding.UTF8.GetBytes("FILE_SALT_PLACEHOLDER"))

            aes__1.Key = pdb.GetBytes(32)
            aes__1.IV = pdb.GetBytes(16)

            Using fsInput As New FileStream(inputFilePath, _
                                            FileMode.Open)
                Using cs As New CryptoStream(fsInput, aes__1.CreateDecryptor(), _
                                             CryptoStreamMode.Read)
                    Using fsOutput As New FileStream(outputfilePath, FileMode.Create)
                        Dim data As Integer
                        Do
                            data = cs.ReadByte()
                            If data <> -1 Then
                                fsOutput.WriteByte(CType(data, Byte))
                            Else
                                Exit Do
                            End If
                        Loop
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Shared Function EncryptFileXml(ByVal text As String, ByVal key _
    As String) As String
        Try

            ' Creazione del provider encryption
            Dim des3 As New TripleDESCryptoServiceProvider

            ' Creazione metodo encryption
            Dim utfEncoder As New UnicodeEncoding
            Dim textToEncrypt() As Byte = utfEncoder.GetBytes(text)

            ' Creazione stream encryption encryption
            Dim encryptedStream As New MemoryStream

            ' Sale per il generatore di codice
            Dim salt() As Byte = Encoding.UTF8.GetBytes("SALT_PLACEHOLDER")

            ' Creazione del generatore chiave basato su una password e i valori della sale
            Dim pwKeyGen As New Rfc2898DeriveBytes(key, salt)

            ' Creazione della chiave
            Dim crptoKey() As Byte = pwKeyGen.GetBytes(24)

            ' Chiave e IV
            des3.Key = crptoKey
            des3.IV = pwKeyGen.GetBytes(8)

            ' Creazione della trasformazione per una encryption sicura
            Dim cryptStream As New CryptoStream(encryptedStream, _
                                des3.CreateEncryptor(), _
                                CryptoStreamMode.Write)

            ' Scrittura del testo
            cryptStream.Write(textToEncrypt, 0, textToEncrypt.Length)
            cryptStream.FlushFinalBlock()

            ' Valori di return
            EncryptFileXml = Convert.ToBase64String(encryptedStream.ToArray)

        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Function DecryptFileXml(ByVal text As String, ByVal key _
       As String) As String
        Try
            ' Definizione
            Dim des3 As New TripleDESCryptoServiceProvider
            Dim utfEncoder As New UnicodeEncoding

            ' Creazione byte codificati
            Dim encryptedText() As Byte = Convert.FromBase64String(text)

            ' Creazione stream di lettura  e scrittura testo
            Dim plainTextStream As New MemoryStream
            Dim encryptedStream As New MemoryStream(encryptedText)

            ' Sale per il generatore di codice
            Dim salt() As Byte = Encoding.UTF8.GetBytes("SALT_PLACEHOLDER")

            ' Creazione chiave
            Dim pwKeyGen As New Rfc2898DeriveBytes(key, salt)
            Dim crptoKey() As Byte = pwKeyGen.GetBytes(24)

            ' Setting della chiave e IV
            des3.Key = crptoKey
            des3.IV = pwKeyGen.GetBytes(8)

            ' Creazione della trasformazione per una encryption sicura
            Dim cryptStream As New CryptoStream(encryptedStream, _
                                des3.CreateDecryptor(), _
                                CryptoStreamMode.Read)

            ' Lettura stream
            Dim sw As New StreamWriter(plainTextStream, New UnicodeEncoding(False, False))
            Dim sr As New StreamReader(cryptStream, utfEncoder)
            sw.Write(sr.ReadToEnd)
            sw.Flush()

            ' Chiusura stream
            cryptStream.Clear()
            des3.Clear()

            ' return del risultato
            DecryptFileXml = utfEncoder.GetString(plainTextStream.ToArray)

        Catch
            Return Nothing
        End Try
    End Function

End Class
