' Lists two data formats, JSON as 0 and XML as 1.
Namespace MailUp
    Public Enum ContentType
        Json = 0
        Xml = 1
    End Enum
End Namespace
