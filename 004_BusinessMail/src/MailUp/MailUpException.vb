' Defines an exception that carries an integer status code alongside the usual message.
Namespace MailUp

Public Class MailUpException
    Inherits Exception

    Public Property StatusCode() As Integer
        Get
            Return m_StatusCode
        End Get
        Set(ByVal value As Integer)
            m_StatusCode = Value
        End Set
    End Property
    Private m_StatusCode As Integer
    Public Sub New(ByVal statusCode As Integer, ByVal message As String)
        MyBase.New(message)
        ' Assigns through the property setter, which stores the value in m_StatusCode.
        Me.StatusCode = statusCode
    End Sub
End Class

End Namespace
