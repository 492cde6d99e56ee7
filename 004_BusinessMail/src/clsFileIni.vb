Imports System.IO

''' <summary>
''' INI file held as a list of sections in file order, each section a list of keys.
''' </summary>
Public Class clsFileIni
    Inherits List(Of clsGruppoIni)

#Region "--------- METODI PUBBLICI ---------"

    ''' <summary>
    ''' COSTRUTTORE
    ''' </summary>
    ''' <param name="nomeFileCompleto">NOME DEL FILE INI</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal nomeFileCompleto As String)
        m_nomeFileCompleto = nomeFileCompleto
    End Sub

    ''' <summary>
    ''' CARICA I DATI DAL FILE
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Carica()
        Try
            ' The list is cleared first, so a failed load leaves only what was read before the
            ' failure.
            Me.Clear()

            Using sr As TextReader = File.OpenText(m_nomeFileCompleto)
                Dim line As String = ""
                Dim nomeChiave As String = ""
                Dim valoreChiave As String = ""
                Dim obj_cls_GruppoIni As clsGruppoIni = Nothing
                Do

                    line = sr.ReadLine

                    ' At end of file ReadLine returns Nothing, which equals "" in VB, so the last
                    ' pass adds nothing.
                    If line <> "" Then
                        ' The section name is kept with its brackets, for example "[Mail]".
                        If Convert.ToString(line(0)) = "[" And Convert.ToString(line(line.Length - 1)) = "]" Then
                            obj_cls_GruppoIni = New clsGruppoIni(line)
                            Me.Add(obj_cls_GruppoIni)
                        Else
                            ' All the text after the first '=' becomes the value, so
                            ' "a=b=c" gives value "b=c". A line without '=' (a comment) is kept
                            ' as it is, with no value; a key before any section goes in a section
                            ' with no name.
                            Dim occorrenze() As String = line.Split(New Char() {"="c}, 2)
                            nomeChiave = occorrenze(0)
                            valoreChiave = If(occorrenze.Length > 1, occorrenze(1), Nothing)
                            If obj_cls_GruppoIni Is Nothing Then
                                obj_cls_GruppoIni = New clsGruppoIni("")
                                Me.Add(obj_cls_GruppoIni)
                            End If
                            obj_cls_GruppoIni.Add(New clsChiaveIni(nomeChiave, valoreChiave))
                        End If
                    End If

                Loop Until line Is Nothing
                sr.Close()
            End Using
        Catch ex As IndexOutOfRangeException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' SALVA I DATI SULFILE
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Salva()
        ' With no sections nothing is written, so an existing file is not truncated.
        If Me.Count <> 0 Then
            Using sr As TextWriter = File.CreateText(m_nomeFileCompleto)
                For Each item As clsGruppoIni In Me
                    ' Nome is written as stored, brackets included. Commento is never written.
                    sr.WriteLine(item.Nome)
                    For Each ch As clsChiaveIni In item
                        sr.WriteLine(If(ch.Valore Is Nothing, ch.Nome, ch.Nome & "=" & ch.Valore))
                    Next
                    sr.WriteLine("") 'riga vuota
                Next
                sr.Flush()
                sr.Close()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' RESTITUISCE UN OGGETTO GRUPPO INI
    ''' </summary>
    ''' <param name="nomeGruppo">INDICE O NOME DEL GRUPPO</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGruppoByName(ByVal nomeGruppo As String) As clsGruppoIni
        For Each gr As clsGruppoIni In Me
            ' Case-insensitive match on the stored name, which includes the brackets.
            If gr.Nome.ToLower = nomeGruppo.ToLower Then
                Return gr
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "--------- VARIABILI PRIVATE ---------"
    Private m_nomeFileCompleto As String
    Private Sections As New ArrayList
#End Region

End Class
