Option Strict On

Imports System.Collections

Public Class clsCompareFileInfo
    Implements IComparer
    ''' <summary>
    ''' Orders FileInfo objects by creation time, earliest first; a non-FileInfo argument makes
    ''' DirectCast throw InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim fisX As IO.FileInfo = DirectCast(x, IO.FileInfo)
        Dim fisY As IO.FileInfo = DirectCast(y, IO.FileInfo)

        Dim iDifference As Integer
        ' The result is negative when x was created earlier and zero when both times are equal.
        iDifference = DateTime.Compare(fisX.CreationTime, fisY.CreationTime)
        Return iDifference
    End Function
End Class
