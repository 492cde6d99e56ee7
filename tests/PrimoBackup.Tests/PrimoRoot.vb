Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' A Primo root of one test in a temporary folder: ParGen.cnf, DB\Primo.mdb made from primo.sql,
''' Backup\ and FTP\, the program in PrimoBackup\bin\ with its ParLoc.cnf, and on request the FTP
''' and web-service stand-ins on free ports. The program runs as its users start it (mono, from its
''' folder): in the test process its version check would read the test host's file version.
''' Dispose stops and removes all of it.
''' </summary>
Public Class PrimoRoot
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "PrimoBackup." & Guid.NewGuid().ToString("N"))
    Public ReadOnly Bin As String = Path.Combine(Root, "PrimoBackup", "bin")
    Public ReadOnly ParLoc As String = Path.Combine(Bin, "ParLoc.cnf")
    Private ReadOnly servers As New List(Of Process)
    Private webUrl As String = ""

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "DB"))
        Directory.CreateDirectory(BackupDir)
        Directory.CreateDirectory(FtpDir)
        Directory.CreateDirectory(Bin)
        Sql(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "primo.sql")))
        File.SetLastWriteTime(Db, DateTime.Now.AddMinutes(-5))
        PrimoBackup.Module1.myParGenConfig = Path.Combine(Root, "ParGen.cnf")
        PrimoBackup.Module1.myParLocConfig = ParLoc
    End Sub

    Public ReadOnly Property Db As String
        Get
            Return Path.Combine(Root, "DB", "Primo.mdb")
        End Get
    End Property

    Public ReadOnly Property BackupDir As String
        Get
            Return Path.Combine(Root, "Backup")
        End Get
    End Property

    Public ReadOnly Property FtpDir As String
        Get
            Return Path.Combine(Root, "FTP")
        End Get
    End Property

    Public Sub Sql(text As String)
        Using c As New SqliteConnection("Data Source=" & Db)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = text
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Function Query(db As String, text As String) As List(Of String)
        Dim result As New List(Of String)
        Using c As New SqliteConnection("Data Source=" & db)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = text
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        result.Add(Convert.ToString(r(0), Globalization.CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Writes ParGen.cnf (Access, backups in Backup\, no Primo watchdog) and ParLoc.cnf (schedule
    ''' of 30 minutes last run an hour ago, 3 copies, FTP user primo/primo), each key overridden by
    ''' the "KEY=value" items given.
    ''' </summary>
    Public Sub Configure(ParamArray keys() As String)
        Dim gen = "[CONN_SQL]|TYPE=0|PATH_DB=" & Root & "\DB\Primo.mdb|NAME_SERVER=|NAME_DB_GEN=Primo|PASSWORD_SA=|" &
            "[PATH]|BACKUP=" & Root & "\Backup|SYNCROFTP=|[PRIMOBCKP]|VEREXE=F|SYNCRO=0|UNLKDB=0|APPDB=0|UNLKNS=0|EXT=bak"
        Dim loc = "[SETTING]|SETTINGCOPIES=3|SETTINGMINUTES=30|SETTINGPLAN=True|SETTINGLASTEXE=" & DateTime.Now.AddHours(-1).ToString() &
            "|SETTINGLASTBACKUPFILE=|SETTINGFTPUSER=primo|SETTINGFTPPSW=" & PrimoBackup.ClassCrypto.Encrypt("primo") &
            "|SETTINGWEBLOCAL=0|SETTINGONLYLOCAL=1|SETTINGCURRENCYDAYS=7"
        For Each k In keys
            Dim name = k.Substring(0, k.IndexOf("="c))
            gen = Regex.Replace(gen, "(?<=\|)" & name & "=[^|]*", k.Replace("$", "$$"))
            loc = Regex.Replace(loc, "(?<=\|)" & name & "=[^|]*", k.Replace("$", "$$"))
        Next
        File.WriteAllText(Path.Combine(Root, "ParGen.cnf"), gen.Replace("|", Environment.NewLine) & Environment.NewLine)
        File.WriteAllText(ParLoc, loc.Replace("|", Environment.NewLine) & Environment.NewLine)
    End Sub

    Public Function ParLocValue(key As String) As String
        Return File.ReadAllLines(ParLoc).First(Function(l) l.StartsWith(key & "=")).Substring(key.Length + 1)
    End Function

    ''' <summary>Sets a ParLoc.cnf key while the program runs (it reads the file on every tick).</summary>
    Public Sub SetParLoc(key As String, value As String)
        File.WriteAllLines(ParLoc, File.ReadAllLines(ParLoc).Select(Function(l) If(l.StartsWith(key & "="), key & "=" & value, l)).ToArray())
    End Sub

    Public Function ParGenValue(key As String) As String
        Return File.ReadAllLines(Path.Combine(Root, "ParGen.cnf")).First(Function(l) l.StartsWith(key & "=")).Substring(key.Length + 1)
    End Function

    Public Function Log() As String
        Dim p = Path.Combine(BackupDir, "LogBkp.cnf")
        Return If(File.Exists(p), File.ReadAllText(p), "")
    End Function

    ''' <summary>Starts the FTP stand-in (user primo/primo) over FTP\ and returns its address.</summary>
    Public Function StartFtp() As String
        Return "ftp://127.0.0.1:" & Start("ftpserver.py", "{0} """ & FtpDir & """ primo primo") & "/"
    End Function

    ''' <summary>Starts the web-service stand-in over FTP\ and returns its parse.ashx address.</summary>
    Public Function StartWeb() As String
        webUrl = "http://127.0.0.1:" & Start("backupweb.py", "{0} """ & FtpDir & """ """ & Path.Combine(Root, "Web") & """") & "/parse.ashx"
        Return webUrl
    End Function

    ''' <summary>Starts the program from its folder, told the web service's address if one runs.</summary>
    Public Function StartProgram() As Process
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            Dim name = Path.GetFileName(f)
            If {"PrimoBackup.exe", "JetOleDb.", "JRO.", "Mono.Data.Sqlite.", "libkernel32.", "System."}.Any(Function(x) name.StartsWith(x)) Then File.Copy(f, Path.Combine(Bin, name))
        Next
        Dim config = Path.Combine(Bin, "PrimoBackup.exe.config")
        If webUrl.Length > 0 Then File.WriteAllText(config, File.ReadAllText(config).Replace("http://127.0.0.1:18768/parse.ashx", webUrl))
        servers.Add(Process.Start(New ProcessStartInfo("mono", "PrimoBackup.exe") With {.UseShellExecute = False, .WorkingDirectory = Bin}))
        Return servers.Last()
    End Function

    ''' <summary>Starts a process named Primo (a copy of sleep), as the host shows to the watchdog.</summary>
    Public Function StartHost() As Process
        File.Copy("/bin/sleep", Path.Combine(Root, "Primo"))
        servers.Add(Process.Start(New ProcessStartInfo(Path.Combine(Root, "Primo"), "600") With {.UseShellExecute = False}))
        Return servers.Last()
    End Function

    ''' <summary>Waits up to a minute for the condition; False when it never held.</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim until = DateTime.Now.AddMinutes(1)
        While DateTime.Now < until
            Try
                If condition() Then Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is InvalidOperationException
            End Try
            Threading.Thread.Sleep(200)
        End While
        Return False
    End Function

    Private Function Start(script As String, args As String) As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim python = If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3")
        servers.Add(Process.Start(New ProcessStartInfo(python, """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, script) & """ " & String.Format(args, port)) With {.UseShellExecute = False}))
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return port
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException(script & " did not start")
    End Function

    ''' <summary>Calls a handler of a form of the program, as its event would.</summary>
    Public Shared Function Run(target As Object, name As String, ParamArray args() As Object) As Object
        Try
            Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In servers
            Try
                p.Kill()
                p.WaitForExit(5000)
            Catch ex As InvalidOperationException
            End Try
        Next
        Directory.Delete(Root, True)
        File.Delete(Path.Combine(Path.GetTempPath(), "custxml_enc.xml"))
    End Sub

End Class
