Namespace Entity
''' <summary>
''' Class use for storing email dynamic field
''' informations
''' </summary>
''' <remarks></remarks>
Public Class EmailDynamicFieldDTO
    Inherits DynamicFieldDTO
#Region "Costructors..."


#End Region

#Region "Properties..."
    ''' <summary>
    ''' Dynamic Field Value
    ''' </summary>
    ''' <value>Value</value>
    ''' <returns>Value</returns>
    ''' <remarks></remarks>
    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property
    ''' <summary>
    ''' Adds Value to the Id and Description inherited from DynamicFieldDTO. It is Nothing until
    ''' set.
    ''' </summary>
    Private m_Value As String

#End Region

End Class
End Namespace
