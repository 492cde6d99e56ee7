Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports PrimoUpdater

''' <summary>
''' A Primo root in a temporary folder (Primo.exe, ParGen.cnf) and the update stand-in
''' (stubs/Update/update.py) serving its www folder on a free port; Program points at both.
''' </summary>
Public Class UpdateService
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "updtest" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Www As String
    Public ReadOnly Url As String
    Public Shared ReadOnly Repo As String = FindRepo()
    Private ReadOnly server As Process
    ''' <summary>Processes a test starts, ended with the service.</summary>
    Public ReadOnly Started As New List(Of Process)

    Public Sub New(ByVal version As String, ParamArray images() As String)
        Www = Path.Combine(Root, "www", "update")
        Directory.CreateDirectory(Path.Combine(Www, "news"))
        File.Copy(GetType(Program).Assembly.Location, Path.Combine(Root, "Primo.exe"))
        File.WriteAllText(Path.Combine(Root, "ParGen.cnf"), "[AZIENDA]" & vbCrLf & "CODICE_ULTIMA_USATA=TEST" & vbCrLf)
        File.WriteAllText(Path.Combine(Www, "verfile.txt"), version & vbCrLf & "PrimoSetup.exe" & vbCrLf)
        Dim logo As Byte() = File.ReadAllBytes(Path.Combine(Repo, "stubs", "Update", "www", "update", "news", "news1.png"))
        For Each name As String In images
            File.WriteAllBytes(Path.Combine(Www, "news", name), logo)
        Next
        If images.Length > 0 Then File.WriteAllLines(Path.Combine(Www, "news", "list.txt"), images.Select(Function(n) n & ";http://127.0.0.1/" & n))
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        server = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Repo, "stubs", "Update", "update.py"), port, Path.Combine(Root, "www"))) With {.UseShellExecute = False})
        Url = "http://127.0.0.1:" & port & "/update/"
        For i As Integer = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Program.SetPaths(Path.Combine(Root, "PrimoUpdater", "bin", "PrimoUpdater.exe"))
        Directory.CreateDirectory(Path.GetDirectoryName(Program.FileNameLisImage))
        Program.UpdateUrl = Url
        Program.enableDownload = False
        ClearNews()
    End Sub

    ''' <summary>Empties the news lists, as a new start of the program finds them.</summary>
    Public Shared Sub ClearNews()
        ClassCustomer.imagesMkt.Clear()
        ClassCustomer.imagesFileNameMkt.Clear()
        ClassCustomer.imagesFileListURL.Clear()
    End Sub

    ''' <summary>The test's own call to the stand-in: sets the company's contract paid ("si") or not.</summary>
    Public Sub SetContract(ByVal paid As String)
        Using c As New WebClient()
            c.UploadString(Url & "contract?cliente=TEST", paid)
        End Using
    End Sub

    Private Shared Function FindRepo() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(d, "stubs", "Update"))
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return d
    End Function

    ''' <summary>Pumps the window messages for the given time.</summary>
    Public Shared Sub Pump(ByVal ms As Integer)
        Dim stopAt As DateTime = DateTime.Now.AddMilliseconds(ms)
        Do While DateTime.Now < stopAt
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        ' The news window's Application.Exit leaves a quit message that would end the next dialog.
        Application.DoEvents()
        For Each p As Process In Started.Where(Function(x) Not x.HasExited)
            p.Kill()
        Next
        server.Kill()
        server.WaitForExit()
        Directory.Delete(Root, True)
    End Sub
End Class
