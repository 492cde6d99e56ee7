' Provides regex and substring helpers that pull text from between delimiters or locate repeated
' markers, plus two independent e-mail format checks. Only EverythingBetween is Shared; the other
' methods need an instance.
Imports System.Text.RegularExpressions
Imports System.Net.Mail

Public Class StringExtensionMethods
    Public Shared Function EverythingBetween(ByVal source As String, _
                                             ByVal start As String, _
                                             ByVal [end] As String) As List(Of String)
        Dim theMatches As New List(Of String)
        ' The delimiters are escaped so they match literally. The lazy group stops at the nearest
        ' end marker and needs at least one character. Example: "[a][b]" with "[" and "]" gives
        ' {"a","b"}, and "[]" gives nothing.
        Dim [pattern] As String = String.Format("{0}{1}{2}", Regex.Escape(start), "(.+?)", Regex.Escape([end]))
        Dim m As Match
        For Each m In Regex.Matches(source, [pattern])
            theMatches.Add(m.Groups(1).Value)
        Next
        Return theMatches
    End Function

    Public Function GetSubstringByString(ByVal a As String, _
                                        ByVal b As String, _
                                        ByVal c As String) As String
        'metodo da usare con stringhe senza interruzione di riga
        ' c = stringa originale
        ' a = String che precede la sottostringa
        ' b = String che termina la sottostringa
        Try
            ' Uses the first occurrence of a and of b. If b comes before a, or either is missing,
            ' Substring throws and the result is "".
            Return c.Substring(c.IndexOf(a) + a.Length, c.IndexOf(b) - c.IndexOf(a) - a.Length)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetPositions(source As String, _
                                 searchString As String, _
                                 startFrom As Integer, _
                                 lenString As Integer) As Integer
        Dim length As Integer = searchString.Length
        Dim myIndex As Integer
        Dim index As Integer = startFrom
        If index + length > source.Length Then Return -1
        ' The search starts at startFrom plus the search string's length, so a match at startFrom
        ' itself is skipped. A return of -1 means no later match.
        index = source.IndexOf(searchString, index + length)
        myIndex = index
        Return myIndex
    End Function

    Public Function EmailAddressChecker(ByVal emailAddress As String) As Boolean
        ' The domain must end in a dot followed by 2 to 4 letters. Longer top-level names fail.
        Dim [pattern] As String = "^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,4}$"
        If Regex.IsMatch(emailAddress, [pattern]) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ValidateEmail(strCheck As [String]) As Boolean
        Try
            ' Validity here means only that the MailAddress constructor does not throw. The parsed
            ' object is discarded.
            Dim mail As New MailAddress(strCheck)
        Catch
            Return False
        End Try
        Return True
    End Function

End Class
