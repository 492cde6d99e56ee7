Imports System.Configuration
Imports System.Reflection
Imports Mono.Data.Sqlite
Imports BusinessMail

''' <summary>
''' A Primo root of the test's own in a temporary folder (ParGen.cnf, DB\Primo.mdb as an SQLite file
''' read through the Jet stand-in: company START with its MailUp account, customers and special
''' filters), the MailUp stand-in of stubs/MailUp on a free port with the program's settings pointing
''' at it, and FrmMailMarketing opened over them with its message boxes answered.
''' </summary>
Friend NotInheritable Class MailRoot
    Implements IDisposable

    Public Shared ReadOnly Repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bm_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Url As String
    Public Form As FrmMailMarketing
    Private ReadOnly service As Process
    Private ReadOnly answerTimer As New Timer With {.Interval = 50}
    ' The settings are read once per process: every root's stand-in takes the free port the first one got.
    Private Shared port As String = "0"

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "DB"))
        Exec("CREATE TABLE ANA_AZIENDE (AZCODAZI VARCHAR(10), AZCODWEB VARCHAR(20), AZMAILUPUSR VARCHAR(40), AZMAILUPPSW VARCHAR(40), AZMAILUPURL VARCHAR(120), AZMAILMITTEN VARCHAR(80), AZMAILINDMITT VARCHAR(80), AZMAILSMTP VARCHAR(80));
            CREATE TABLE STARTCONTI (ANTIPCON VARCHAR(1), ANCODICE VARCHAR(15), ANDESCRI VARCHAR(80), ANDESCR2 VARCHAR(80), AN_EMAIL VARCHAR(80), ANLOCALI VARCHAR(40));
            CREATE TABLE STARTFILSPE_CLI (FLCODICE VARCHAR(10), FLDESCRI VARCHAR(80), FLDAT_DA DATETIME, FLDAT_AL DATETIME, FLFRASQL TEXT);
            INSERT INTO ANA_AZIENDE (AZCODAZI, AZCODWEB, AZMAILUPUSR, AZMAILUPPSW, AZMAILUPURL) VALUES ('START', '1001', 'm12345', 'start2026', 'http://127.0.0.1/console/index.aspx');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', '1', 'Alfa Srl', 'Alfa', 'info@alfa.example.com', 'Milano');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', '2', 'Beta Spa', '', 'beta@example.com', 'Torino');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', '3', 'Conti Laura', 'Laura', 'laura@example.com', 'Milano');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', '4', 'Delta Snc', '', 'delta@servizi', 'Milano');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', '5', 'Eco Sas', '', '', 'Milano');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('F', '6', 'Fornitore Spa', '', 'ordini@example.com', 'Milano');
            INSERT INTO STARTFILSPE_CLI (FLCODICE, FLDESCRI, FLDAT_DA, FLDAT_AL, FLFRASQL) VALUES ('MILANO', 'Clienti di Milano', '2000-01-01 00:00:00', '2099-12-31 00:00:00',
              'SELECT  ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL FROM STARTCONTI WHERE ANTIPCON = ''C'' AND ANLOCALI = ''Milano'' ORDER BY ANDESCRI');
            INSERT INTO STARTFILSPE_CLI (FLCODICE, FLDESCRI, FLDAT_DA, FLDAT_AL, FLFRASQL) VALUES ('OLD', 'Scaduto', '2000-01-01 00:00:00', '2001-12-31 00:00:00', 'SELECT  ANCODICE FROM STARTCONTI');")
        File.WriteAllText(Path.Combine(Root, "ParGen.cnf"), "; host settings" & vbCrLf & "[CONN_SQL]" & vbCrLf & "TYPE=0" & vbCrLf & "PATH_DB=" & Root & "\DB\Primo.mdb" & vbCrLf &
                          "[AZIENDA]" & vbCrLf & "CODICE_ULTIMA_USATA=START" & vbCrLf)
        Program.myParGenConfig = Root & "\ParGen.cnf"

        service = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Repo, "stubs", "MailUp", "mailup.py") & """ " & port & " """ &
                                                     Path.Combine(Repo, "stubs", "MailUp", "mailup.json") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Url = "http://127.0.0.1:" & service.StandardOutput.ReadLine().Split(":"c).Last()
        If port <> "0" Then Return
        port = Url.Split(":"c).Last()
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MailUpTest.config"),
            "<appSettings><add key=""MailUpClientID"" value=""test"" /><add key=""MailUpClientSecret"" value=""secret"" />" &
            "<add key=""MailUpConsoleEndpoint"" value=""" & Url & "/API/v1.1/Rest/ConsoleService.svc"" />" &
            "<add key=""MailUpToken"" value=""" & Url & "/Authorization/OAuth/Token"" /></appSettings>")
        ConfigurationManager.RefreshSection("appSettings")
    End Sub

    ''' <summary>Opens the window as Program.Main does: load, then the first activation logs on.</summary>
    Public Function Open() As FrmMailMarketing
        AddHandler answerTimer.Tick, AddressOf AnswerMessageBox
        answerTimer.Start()
        Form = New FrmMailMarketing
        Program.CostruzioneControlli(Form)
        Form.Show()
        Application.DoEvents()
        Handle("FrmMailMarketing_Activated")
        Return Form
    End Function

    ' Mono's message box is a modal form holding its text in msgbox_text: record the text and close it.
    Private Sub AnswerMessageBox(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If field IsNot Nothing AndAlso f.Visible Then
                Messages.Add(CStr(field.GetValue(f)))
                f.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    ''' <summary>Runs one of the window's event handlers as the control raising it would.</summary>
    Public Sub Handle(name As String, Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        GetType(FrmMailMarketing).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public) _
            .Invoke(Form, {If(sender, Form), If(e, EventArgs.Empty)})
        Application.DoEvents()
    End Sub

    Public Function Field(name As String) As Object
        Return GetType(FrmMailMarketing).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ''' <summary>A client of the stand-in of the test's own, logged on as the company's account.</summary>
    Public Function Client() As MailUp.MailUpClient
        Dim c As New MailUp.MailUpClient("test", "secret", "") With {.ConsoleEndpoint = Url & "/API/v1.1/Rest/ConsoleService.svc", .TokenEndpoint = Url & "/Authorization/OAuth/Token"}
        c.LogOnWithUsernamePassword("m12345", "start2026")
        Return c
    End Function

    Public Sub Exec(sql As String)
        Using c As New SqliteConnection("Data Source=" & Path.Combine(Root, "DB", "Primo.mdb"))
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answerTimer.Stop()
        If Form IsNot Nothing Then Form.Dispose()
        If Not service.HasExited Then service.Kill()
        service.WaitForExit()
        service.Dispose()
        SqliteConnection.ClearAllPools()
        Directory.Delete(Root, True)
    End Sub
End Class
