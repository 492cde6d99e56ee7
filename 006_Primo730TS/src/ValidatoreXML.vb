' Validates an XML file against an XSD and keeps the outcome on the instance for the caller to
' read afterwards. ValidateXML resets the success flag and the error text, then lets
' ValidationEventHandler collect each schema message. Callers must read ValidazioneRiuscita,
' DettaglioErrori and TipoErrore after the call, because the next call overwrites them. Separate
' helpers read a schema into a DataSet and write a DataSet to a fixed file.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema

Public Class ValidatoreXML

    Private _ValidazioneRiuscita As Boolean
    Private _DettaglioErrori As String
    ''' <summary>
    ''' Holds only the severity of the last event reported, and it is not reset at the start of a
    ''' new validation.
    ''' </summary>
    Private _TipoErrore As XmlSeverityType

    Public ReadOnly Property ValidazioneRiuscita As Boolean
        Get
            Return _ValidazioneRiuscita
        End Get
    End Property
    Public ReadOnly Property DettaglioErrori As String
        Get
            Return _DettaglioErrori
        End Get
    End Property
    Public ReadOnly Property TipoErrore As XmlSeverityType
        Get
            Return _TipoErrore
        End Get
    End Property

    Private Sub ValidationEventHandler(sender As Object, e As ValidationEventArgs)
        _DettaglioErrori &= "Errore: " & e.Message & vbCrLf & vbCrLf
        ' Warnings also mark validation as failed, because every event sets the flag to False.
        _ValidazioneRiuscita = False
        _TipoErrore = e.Severity
    End Sub

    Public Function ValidateXML(ByVal XMLFilePath As String,
                           ByVal XSDFilePath As String,
                 Optional targetNamespace As String = "") As Boolean

        _DettaglioErrori = ""
        _ValidazioneRiuscita = True
        Dim xmlDoc As New XmlDocument()
        ' With no resolver, external DTDs and entities are not fetched while loading.
        xmlDoc.XmlResolver = Nothing
        ' If the file is not well-formed, Load throws to the caller rather than reporting through
        ' the handler.
        xmlDoc.Load(XMLFilePath)
        xmlDoc.Schemas.Add(targetNamespace, XSDFilePath)
        Dim eventHandler As New Schema.ValidationEventHandler(AddressOf ValidationEventHandler)
        xmlDoc.Validate(eventHandler)
        Return ValidazioneRiuscita
    End Function

    Public Sub ReadSchemaFromXmlTextReader(ByVal filename As String)

        Dim xmlSchemaSet As New DataSet()

        'input here can be a well-formed XML file -tablename dataset to load in xmlReader 
        'when passed to xmlSchemaSet.ReadXmlSchema 
        Dim fs As New FileStream(filename, FileMode.Open)
        Dim xmlReader As New XmlTextReader(fs)
        Try
            xmlSchemaSet.ReadXmlSchema(xmlReader)
        Finally
            ' Closing the reader also closes the FileStream it wraps, even when schema reading
            ' fails.
            xmlReader.Close()
        End Try

    End Sub

    Public Shared Sub WriteXmlToFile(ByVal thisDataSet As DataSet)
        If thisDataSet Is Nothing Then
        Else
            ' The relative name is resolved against the current working directory, and
            ' FileMode.Create overwrites any existing file.
            Const file As String = "myXmlDoc.xml"
            Dim fs As New FileStream(file, FileMode.Create)
            ' Output is written as UTF-16 (Encoding.Unicode).
            Dim writer As New XmlTextWriter(fs, Encoding.Unicode)

            ' writes to the writer
            thisDataSet.WriteXml(CType(writer, XmlWriter))
            writer.Close()
        End If
    End Sub

    ''' <summary>
    ''' A plain StringWriter always reports UTF-16. Overriding Encoding lets an XmlWriter built on
    ''' it declare the encoding passed to the constructor.
    ''' </summary>
    Public NotInheritable Class StringWriterWithEncoding
        Inherits StringWriter

        Public Sub New(ByVal encoding As Encoding)
            m_encoding = encoding
        End Sub


        Public Overrides ReadOnly Property Encoding() As Encoding
            Get
                Return m_encoding
            End Get
        End Property

        Private ReadOnly m_encoding As Encoding
    End Class

End Class
