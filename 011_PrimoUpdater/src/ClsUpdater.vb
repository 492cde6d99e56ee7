Imports System.IO

''' <summary>
''' Rules the two windows share: the news hide list and what is left to do as a window closes.
''' </summary>
Public Class ClsUpdater
    ''' <summary>Whether the news window shows the "Nascondi" box.</summary>
    Public Shared isVisibleCheck As Boolean = False

    ''' <summary>
    ''' True when imageName is not in listFile (one name a line, case ignored as Windows does); a
    ''' missing list hides nothing.
    ''' </summary>
    Public Shared Function ImageIsVisible(ByVal listFile As String, ByVal imageName As String) As Boolean
        If Not File.Exists(listFile) Then Return True
        For Each line As String In File.ReadAllLines(listFile)
            If String.Equals(line.Trim(), imageName, StringComparison.OrdinalIgnoreCase) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Called by each window as it closes, which ends the program: removes the news images'
    ''' temporary files (mono's Application.Exit raises no FormClosed on the other window). True
    ''' while another window is still open.
    ''' </summary>
    Public Shared Function IsLoadedForm() As Boolean
        For Each fileName As String In ClassCustomer.imagesFileNameMkt
            If File.Exists(fileName) Then File.Delete(fileName)
        Next
        Return Application.OpenForms.Count > 1
    End Function
End Class
