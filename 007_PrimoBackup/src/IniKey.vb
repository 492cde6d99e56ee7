''' <summary>
''' Holds one key/value pair belonging to an IniSection. The name is fixed when the key is created
''' and is only readable, while the value can be read or changed through either the Value property
''' or GetValue/SetValue, which share one field.
''' </summary>
Public Class IniKey


    Private m_sKey As String
    Private m_sValue As String


    Private m_section As IniSection
    Protected Friend Sub New(ByVal parent As IniSection, ByVal sKey As String)
        m_section = parent
        m_sKey = sKey
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_sKey
        End Get
    End Property

    Public Property Value() As String
        Get
            Return m_sValue
        End Get
        Set(ByVal Value As String)
            m_sValue = Value
        End Set
    End Property

    Public Sub SetValue(ByVal sValue As String)
        m_sValue = sValue
    End Sub

    Public Function GetValue() As String
        Return m_sValue
    End Function

    Public Function GetName() As String
        Return m_sKey
    End Function

End Class
