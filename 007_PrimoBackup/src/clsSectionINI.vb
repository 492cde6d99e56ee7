Public Class clsSectionINI
    Private m_IniFile As clsFileIni

    Private m_sSectionName As String


    Private m_listKeys As List(Of IniKey)


    ''' <summary>
    ''' Crea nuovo oggetto sezione.
    ''' </summary>
    ''' <param name="parent">Deve essere un oggetto <see cref="clsFileIni"/> che rappresenta il file INI in cui risiede la sezione.</param>
    Friend Sub New(parent As clsFileIni)
        m_IniFile = parent


        'crea la list che conterrà le varie chiavi
        m_listKeys = New List(Of IniKey)

    End Sub

End Class
