''' <summary>
''' Holds one recipient's ID, e-mail address, Name, DescriName and Azienda as public string fields,
''' which the EmailInfo constructor fills in that order.
''' </summary>
Public Class EmailRecipientInfo
    Public Structure EmailInfo
        Sub New(ByVal _id As String, ByVal _emailaddress As String, ByVal _name As String, ByVal _descriname As String, ByVal _azienda As String)
            ID = _id
            EmailAddress = _emailaddress
            Name = _name
            DescriName = _descriname
            Azienda = _azienda
        End Sub
        Public ID As String
        Public EmailAddress, Name As String
        Public DescriName, Azienda As String
    End Structure

End Class
