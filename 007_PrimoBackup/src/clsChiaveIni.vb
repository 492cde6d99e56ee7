Option Strict On

''' <summary>
''' Definisce l'entita' chiave-valore separati dall'operatore =
''' utilizzate nei file ini.
''' </summary>
Public Class clsChiaveIni

    ''' <summary>
    ''' Stores the name and value exactly as given, with no trimming or checks, so either one may be
    ''' Nothing or empty.
    ''' </summary>
    Sub New(ByVal nomeChiave As String, ByVal valoreChiave As String)
        m_nome = nomeChiave
        m_valore = valoreChiave
    End Sub

    Private m_nome As String
    Public Property Nome() As String
        Get
            Return m_nome
        End Get
        Set(ByVal value As String)
            m_nome = value
        End Set
    End Property

    Private m_valore As String
    Public Property Valore() As String
        Get
            Return m_valore
        End Get
        Set(ByVal value As String)
            m_valore = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Rebuilds the ini line with a space on each side of the equals sign; for example, name a
        ' and value 1 give "a = 1", and a Nothing part is joined as empty text.
        Return m_nome & " = " & m_valore
    End Function

End Class
