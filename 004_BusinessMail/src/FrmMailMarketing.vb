Imports BusinessMail.MailUp
Imports BusinessMail.NotificationExtensions
Imports System.Text
Imports System.Configuration
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports System.Web
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmMailMarketing
    Inherits System.Windows.Forms.Form


#Region "Variables & Constructor"

    ' create a private client with your MailUp Client Id and Secret
    Dim APIClient As New MailUpClient(System.Configuration.ConfigurationManager.AppSettings("MailUpClientID"),
                     System.Configuration.ConfigurationManager.AppSettings("MailUpClientSecret"),
                     System.Configuration.ConfigurationManager.AppSettings("MailUpCallbackUri"))

    'create a Type for Extension Function using
    Dim clsStringMethods As New StringExtensionMethods

    'Classe del config delle api MailUpClient
    Dim MailConfig As New ConfigMailUp
    ''' <summary>
    ''' Declared without New, unlike APIClient, so it stays Nothing until assigned. Any use before
    ''' then throws NullReferenceException.
    ''' </summary>
    Private mailUpInstance As MailUpClient
    'Variabile per memorizzare l'ID della lista che recupero dopo il login recuperando la lista di tutte le ML
    Dim globalIdList As Integer = -1
    ''' <summary>
    ''' Add throws on a duplicate Integer key. Reloading into this dictionary needs Clear or indexer
    ''' assignment.
    ''' </summary>
    Dim globalListNews As New Dictionary(Of Integer, String)

    ' old base Code for the Preview//Template HTML
    Dim old_PreviewHtmlCode As String = ""
    ''' <summary>
    ''' Kept at form level, so text appended in one call is still there in the next unless it is
    ''' cleared first.
    ''' </summary>
    Dim replaceFields As New StringBuilder

    'Dichiarazione delle variabili generali
    Dim INI As clsFileIni
    Dim nomeFileDatabaseLocale As String = ""

    ''' <summary>
    ''' Nothing until a CheckBox is assigned. The counters below start at zero and hold only what
    ''' the code later stores in them.
    ''' </summary>
    Dim HeaderCheckBox As CheckBox
    Dim isHeaderCheckBoxClicked As Boolean = False
    Dim TotalCheckBoxes As Integer = 0
    Dim TotalCheckedBoxes As Integer = 0
    Dim HeaderCheckBoxFilter As CheckBox
    Dim isHeaderCheckBoxClickedFilter As Boolean = False
    Dim lastAzienda As String = ""
    Dim mServer As String = ""
    Dim mDbName As String = ""
    Dim mPs As String = ""
    Dim loginMailUp As New clsData
    ''' <summary>
    ''' -1 follows the same convention as globalIdList: no row index yet. Test for it before
    ''' indexing a grid, because -1 is not a valid row.
    ''' </summary>
    Dim indSelectRow As Integer = -1
    Dim startSendMailProcess As Boolean = False
    Dim isStart As Boolean = False
    Dim urlConsole As String = ""
    Dim _tokenConsole As String = ""
    ''' <summary>
    ''' Typed as Object, so member calls on it are late-bound and checked only at run time. This
    ''' needs Option Strict Off, and a misspelled member fails only when that line runs.
    ''' </summary>
    Dim ToolTipAlert As Object = New ToolTip()
    Dim contaNONSelezionati As Integer = 0

    ''' <summary>
    ''' VB runs field initializers before this body, so APIClient has already read AppSettings when
    ''' InitializeComponent starts. Those initializers must not touch controls. A missing config key
    ''' reaches MailUpClient as Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

    '''<summary>
    '''Variabile di progettazione necessaria.
    '''</summary>
    Private components As System.ComponentModel.IContainer


#Region "Funzioni Generale Mail-UP"
    ''' <summary>
    ''' Shared, so one value is seen by every FrmMailMarketing instance and outlives any single
    ''' form. Setting it in one form changes it for all.
    ''' </summary>
    Public Shared TypeDBConn As String = ""

#End Region

End Class
