Imports System.IO
Imports System.Runtime.InteropServices

Public Class clsFileIni
    Inherits List(Of clsGruppoIni)

    ''' <summary>
    ''' Path of the file that Carica reads and Salva rewrites. The shared INIDelete methods and the
    ''' INIRead/INIWrite methods ignore it and take their own path argument.
    ''' </summary>
    Private m_nomeFileCompleto As String
    Private Sections As New ArrayList

    ''' <summary>
    ''' Win32 call that fills the passed string buffer and returns the count of characters copied.
    ''' With a null section it lists all section names, and with a null key it lists the key names
    ''' of the section. Each name ends in a null character.
    ''' </summary>
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" _
        (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
         ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' In this Win32 call, a null key removes the whole section and a null value removes just that
    ''' key. INIDelete relies on both cases.
    ''' </summary>
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" _
        (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, _
         ByVal lpFileName As String) As Integer

    Public Shared Sub INIDelete(INIPath As String, SectionName As String)
        'delete a section
        Call WritePrivateProfileString(SectionName, vbNullString, _
                                vbNullString, INIPath)
    End Sub

    Public Shared Sub INIDelete(INIPath As String, SectionName As String, KeyName As String)
        'delete a value in a section
        Call WritePrivateProfileString(SectionName, KeyName, _
                                vbNullString, INIPath)
    End Sub

    ''' <summary>
    ''' Section names come back separated by Chr(0) characters, not line breaks.
    ''' </summary>
    Public Overloads Function INIRead(INIPath As String) As String
        'return a list with all sections
        Return INIRead(INIPath, Nothing, Nothing, "")
    End Function

    Public Overloads Function INIRead(INIPath As String, SectionName As String) As String
        'return a list with all keys and values in a section
        Return INIRead(INIPath, SectionName, Nothing, "")
    End Function

    Public Overloads Function INIRead(INIPath As String, SectionName As String, KeyName As String) As String
        'return a value
        Return INIRead(INIPath, SectionName, KeyName, "")
    End Function

    Public Overloads Function INIRead(INIPath As String, _
                SectionName As String, KeyName As String, _
                             DefaultValue As String) As String
        Dim Value As String
        ' The API writes into this 2048-space buffer, so longer results are cut to fit it.
        Value = Space(2048)
        Dim length As Integer
        length = GetPrivateProfileString(SectionName, _
                  KeyName, DefaultValue, Value, Value.Length, INIPath)
        ' Zero means nothing was found and the default was empty. Substring drops the unused space
        ' padding after the copied characters.
        If length > 0 Then
            Return Value.Substring(0, length)
        Else
            Return ""
        End If
    End Function

    Public Sub INIWrite(INIPath As String, _
                    SectionName As String, _
                    KeyName As String, TheValue As String)
        Call WritePrivateProfileString(SectionName, KeyName, TheValue, INIPath)
    End Sub

    ''' <summary>
    ''' The constructor only stores the path, and nothing is read until Carica is called.
    ''' </summary>
    Public Sub New(nomeFileCompleto As String)
        m_nomeFileCompleto = nomeFileCompleto
    End Sub

    Public Sub Carica()
        ' Any failure, such as a missing file, leaves the list empty rather than half loaded.
        Try
            'pulisce la lista corrente
            Clear()

            'Apre il file
            Using sr As TextReader = File.OpenText(m_nomeFileCompleto)
                Dim riga As String = ""
                Dim chiave As String = ""
                Dim valore As String = ""
                Dim gruppo As clsGruppoIni = Nothing

                'Legge tutto il file
                While Not riga Is Nothing
                    riga = sr.ReadLine()

                    'Verifica che non sia severivo su file
                    If riga <> "" Then

                        'è un nuovo gruppo
                        If riga(0) = "[" And riga(riga.Length - 1) = "]" Then
                            gruppo = New clsGruppoIni(riga)
                            Me.Add(gruppo)
                        Else
                            'è un elemento del gruppo
                            Dim valori() As String
                            ' The limit of 2 splits at the first '=' only, so "cmd=a=b" gives key
                            ' "cmd" and value "a=b".
                            valori = riga.Split(New Char() {"="c}, 2)
                            chiave = valori(0)
                            ' a line without '=' (a comment) is kept as it is, with no value
                            valore = If(valori.Length > 1, valori(1), Nothing)

                            ' Lines before any header go into a group with an empty name, which
                            ' Salva writes out as a blank line.
                            If gruppo Is Nothing Then
                                gruppo = New clsGruppoIni("")
                                Me.Add(gruppo)
                            End If
                            gruppo.Add(New clsChiaveIni(chiave, valore))
                        End If
                    End If
                End While

                'chiude il file
                sr.Close()
            End Using

        Catch ex As IndexOutOfRangeException
            Clear()
        Catch ex As Exception
            Clear()
        End Try
    End Sub

    Public Sub Salva()
        Dim gr As clsGruppoIni
        Dim ch As clsChiaveIni

        ' This guard stops an empty list, for example after a failed Carica, from truncating the
        ' file to nothing.
        If Me.Count = 0 Then
            'Non scrive nulla, se la lista è vuota
            Return
        End If

        'Scrive tutto il file
        Using sw As TextWriter = File.CreateText(m_nomeFileCompleto)

            For Each gr In Me
                sw.WriteLine(gr.Nome)
                For Each ch In gr
                    ' Keys with a Nothing value are written bare, so lines without '=' read by
                    ' Carica come back unchanged.
                    sw.WriteLine(If(ch.Valore Is Nothing, ch.Nome, ch.Nome & "=" & ch.Valore))
                Next
                'linea vuota tra un gruppo e l'altro
                sw.WriteLine("")
            Next

            'Scarica il buffer
            sw.Flush()
            'Chiude il file
            sw.Close()

        End Using
    End Sub

    ''' <summary>
    ''' The comparison ignores case, but nomeGruppo must include the brackets as stored. Returns the
    ''' first match, or Nothing if none.
    ''' </summary>
    Public Function GetGruppoByName(nomeGruppo As String) As clsGruppoIni
        For Each gr As clsGruppoIni In Me
            If gr.Nome.ToLower = nomeGruppo.ToLower Then
                Return gr
            End If
        Next

        Return Nothing
    End Function


End Class

Public Class clsGruppoIni
    Inherits List(Of clsChiaveIni)

    'Class ini file
    Private m_nome As String
    ''' <summary>
    ''' Carica never sets this field and Salva never writes it.
    ''' </summary>
    Private m_commento As String

    Public Sub New(nome As String)
        m_nome = nome
    End Sub

    Public Property Nome() As String
        Get
            Return m_nome
        End Get

        Set(value As String)
            m_nome = value
        End Set
    End Property

    Public Property Commento() As String
        Get
            Return m_commento
        End Get

        Set(value As String)
            m_commento = value
        End Set
    End Property

    ''' <summary>
    ''' An empty commento leaves m_commento as Nothing.
    ''' </summary>
    Public Sub New(nome As String, Optional commento As String = "")
        m_nome = nome
        If commento <> "" Then
            m_commento = commento
        End If
    End Sub

    ''' <summary>
    ''' The match is exact and case-sensitive, unlike GetGruppoByName. Returns the first key found,
    ''' or Nothing.
    ''' </summary>
    Public Function GetChiaveByNome(nomeChiave As String) As clsChiaveIni
        For Each ch As clsChiaveIni In Me
            If ch.Nome = nomeChiave Then
                Return ch
            End If
        Next

        Return Nothing
    End Function
End Class
