Imports System.IO
Imports System.Text

''' <summary>
''' Writes the table built by clsData.CreateTableFromGrid to a CSV file: a header line with the
''' column names, then one line per row, fields separated by ";".
''' </summary>
Public Class ExportData

    ' Returns a message naming the file when written, "" when there is nothing to write; a write
    ' error goes to the caller.
    Public Function ExportCSV(dt As DataTable, fullPath As String) As String
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
        Dim sb As New StringBuilder
        sb.AppendLine(String.Join(";", dt.Columns.Cast(Of DataColumn).Select(Function(c) CsvField(c.ColumnName))))
        For Each row As DataRow In dt.Rows
            sb.AppendLine(String.Join(";", row.ItemArray.Select(Function(v) CsvField(Convert.ToString(v)))))
        Next
        File.WriteAllText(fullPath, sb.ToString, New UTF8Encoding(False))
        Return "Esportate " & dt.Rows.Count & " righe nel file " & fullPath
    End Function

    Private Shared Function CsvField(value As String) As String
        If value.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then Return """" & value.Replace("""", """""") & """"
        Return value
    End Function

End Class
