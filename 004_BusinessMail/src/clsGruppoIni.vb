''' <summary>
''' Represents one INI section as a list of clsChiaveIni entries, plus a name and an optional
''' comment. clsFileIni.Carica stores the whole header line, brackets included, as the name, so
''' lookups by name must include the brackets.
''' </summary>
Public Class clsGruppoIni
    Inherits List(Of clsChiaveIni)

#Region "--------- METODI PUBBLICI ---------"
    Public Property Nome() As String
        Get
            Return m_nome
        End Get
        Set(ByVal value As String)
            m_nome = value
        End Set
    End Property

    Public Property Commento() As String
        Get
            Return m_commento
        End Get
        Set(ByVal value As String)
            m_commento = value
        End Set
    End Property

    Public Sub New(ByVal nome As String)
        m_nome = nome
    End Sub

    Public Sub New(ByVal nome As String, Optional ByVal commento As String = "")
        m_nome = nome
        If commento <> "" Then
            m_commento = commento
        End If
    End Sub

    Public Function GetChiaveByNome(ByVal nomeChiave As String) As clsChiaveIni
        For Each ch As clsChiaveIni In Me
            ' The match is case-sensitive and returns the first key with that name, so later
            ' duplicates cannot be reached through this method.
            If ch.Nome = nomeChiave Then
                Return ch
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "--------- VARIABILI PRIVATE ---------"
    Private m_nome As String
    Private m_commento As String
#End Region

End Class
