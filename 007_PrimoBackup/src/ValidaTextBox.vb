Namespace Global.APP.UI

    ''' <summary>
    ''' Key checks for numeric text boxes.
    ''' </summary>
    Public Class ValidaTextBox

        ''' <summary>
        ''' True when the key must be rejected (the caller puts the result in e.Handled). Digits
        ''' pass, one decimal comma passes, and so does any character listed in extra.
        ''' </summary>
        Public Shared Function AccettaTextNumericoConVirgola(keyChar As String, currentText As String, extra As String) As Boolean
            If String.IsNullOrEmpty(keyChar) Then Return True
            If Char.IsDigit(keyChar(0)) Then Return False
            If keyChar = "," Then Return If(currentText, "").Contains(",")
            Return Not (extra IsNot Nothing AndAlso extra.Contains(keyChar))
        End Function

    End Class

End Namespace
