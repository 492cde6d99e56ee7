' Helpers that cut text between markers, find the next occurrence of a string and check e-mail
' address syntax. Only EverythingBetween is Shared, so the others need an instance.
Imports System.Text.RegularExpressions

Public Class StringExtensionMethods

    ''' <summary>
    ''' The lazy group captures each run between the markers, which are escaped so they match
    ''' literally. For example, "&lt;a&gt;&lt;b&gt;" with "&lt;" and "&gt;" gives "a" and "b".
    ''' </summary>
    Public Shared Function EverythingBetween(ByVal source As String, ByVal start As String, ByVal [end] As String) As List(Of String)
        Dim found As New List(Of String)()
        Dim pattern As String = String.Format("{0}{1}{2}", Regex.Escape(start), "(.+?)", Regex.Escape([end]))

        For Each m As Match In Regex.Matches(source, pattern)
            found.Add(m.Groups(1).Value)
        Next
        Return found
    End Function

    Public Function GetSubstringByString(a As String, b As String, c As String) As String
        Try
            ' Takes the text between the first a and the first b. For a="[", b="]" and c="x[ab]y",
            ' the start is 2 and the length is 4-1-1=2, giving "ab". A negative length or a null
            ' argument throws, and the result is then "".
            Return c.Substring(c.IndexOf(a) + a.Length, c.IndexOf(b) - c.IndexOf(a) - a.Length)
        Catch
            Return ""
        End Try
    End Function

    Public Function GetPositions(ByVal source As String, ByVal searchString As String, ByVal startFrom As Integer, ByVal lenString As Integer) As Integer
        Dim currentindex As Integer = 0
        Dim myStartFrom As Integer = startFrom
        Dim Ind As Integer = searchString.Length
        currentindex = myStartFrom
        If currentindex + Ind > source.Length Then Return -1
        ' The search starts just past a match assumed at startFrom, so it finds the next one. For
        ' example, "abcabc" with "abc" and 0 returns 3.
        myStartFrom = source.IndexOf(searchString, currentindex + Ind)
        Return myStartFrom
    End Function

    Public Function EmailAddressChecker(ByVal emailAddress As String) As Boolean
        ' The top-level domain must be 2 to 4 letters.
        Dim pattern As String = "^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,4}$"

        If Regex.IsMatch(emailAddress, pattern) Then
            EmailAddressChecker = True
        Else
            EmailAddressChecker = False
        End If
    End Function

    Public Function ValidateEmail(ByVal strCheck As String) As Boolean
        Try
            ' Only whether the MailAddress constructor throws matters here; the object itself is
            ' not kept.
            Dim m As New System.Net.Mail.MailAddress(strCheck)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
