''' <summary>
''' Holds the parent clsFileIni and a list of INIKey entries, each storing a name, a value and its
''' section.
''' </summary>
Public Class INISection
    Public Class INIKey

        Private m_sKeyName As String
        Private m_sValue As String
        Private m_Section As INISection

    End Class

    Private m_IniFile As clsFileIni
    Private m_sSectionName As String
    Private m_listKeys As List(Of INIKey)

    ''' <summary>
    ''' The key list starts empty, and the section name stays unset.
    ''' </summary>
    Friend Sub New(parent As clsFileIni)

        m_IniFile = parent
        m_listKeys = New List(Of INIKey)()
    End Sub
End Class
