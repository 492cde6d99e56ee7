' Pairs an integer identifier with a text description through two plain properties.
' EmailDynamicFieldDTO inherits both and adds a Value, so the subclass shares this id and
' description.
Namespace Entity
''' <summary>
''' Classe using for storing dynamic field informations
''' </summary>
''' <remarks></remarks>
Public Class DynamicFieldDTO
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            m_Id = value
        End Set
    End Property
    Private m_Id As Integer

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property
    Private m_Description As String
End Class
End Namespace
