Imports System.IO
Imports System.Net
Imports System.Configuration

''' <summary>
''' Entry point. Primo.exe and ParGen.cnf are looked for two folders above this exe's own folder.
''' The update service (app.config UpdateUrl) gives the new version and its installer, the news
''' images and whether the customer's maintenance contract is paid.
''' </summary>
Public Class Program
    ''' <summary>Address of the installer the update window downloads.</summary>
    Public Shared fileToUpgrade As String = ""
    ''' <summary>True only when the update service answers that the maintenance contract is paid.</summary>
    Public Shared enableDownload As Boolean = False
    Public Shared MainPathApp As String = ""
    Public Shared MainPathExe As String = ""
    ''' <summary>File listing the news images not to show again, one name a line.</summary>
    Public Shared FileNameLisImage As String = ""
    ''' <summary>Base address of the update service, ending in "/".</summary>
    Public Shared UpdateUrl As String = ConfigurationManager.AppSettings("UpdateUrl")

    <STAThread()>
    Public Shared Sub Main()
        Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            SetPaths(Application.ExecutablePath)
            If Not File.Exists(MainPathExe) Then
                MessageBox.Show("Primo.exe non presente!")
                Exit Sub
            End If
            ' With a new version the update window opens (and the news with it); else only the news.
            Dim frm As New FrmSearchUpdater
            If SearchUpdate(frm) Then
                Application.Run(frm)
            Else
                frm.Dispose()
                LoadMarketingImage()
                If Application.OpenForms.Count > 0 Then Application.Run()
            End If
        Catch ex As Exception
            MessageBox.Show("Errore in Program - " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Primo root is the parent of the exe's folder's parent; the hide list sits beside the exe.
    ''' </summary>
    Public Shared Sub SetPaths(ByVal exePath As String)
        Dim di As DirectoryInfo = Directory.GetParent(New FileInfo(exePath).DirectoryName)
        MainPathApp = di.Parent.FullName
        MainPathExe = MainPathApp & "\Primo.exe"
        FileNameLisImage = Path.GetDirectoryName(exePath) & "\ListImage.txt"
    End Sub

    ''' <summary>
    ''' Puts the local version (Primo.exe's file version) and the new one on the update window and
    ''' sets fileToUpgrade from verfile.txt (version on the first line, installer on the second).
    ''' True when the new version is newer; False too when the service can't be reached.
    ''' </summary>
    Public Shared Function SearchUpdate(ByVal frm As FrmSearchUpdater) As Boolean
        Try
            Using client As New WebClient()
                Dim lines() As String = client.DownloadString(UpdateUrl & "verfile.txt").Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                frm.LblLocalVersion.Text = FileVersionInfo.GetVersionInfo(MainPathExe).FileVersion
                frm.LblRemoteVersion.Text = lines(0).Trim()
                fileToUpgrade = UpdateUrl & lines(1).Trim()
                enableDownload = ContractPaid(client)
                Return New Version(lines(0).Trim()) > New Version(frm.LblLocalVersion.Text)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the service about the contract of the company in use (ParGen.cnf); the answer is
    ''' &lt;contratto cliente="..." pagato="si|no"/&gt;. Any other answer or error means not paid.
    ''' </summary>
    Private Shared Function ContractPaid(ByVal client As WebClient) As Boolean
        Try
            Dim ini As New clsFileIni(MainPathApp & "\ParGen.cnf")
            ini.Carica()
            Dim code As String = ini.GetGruppoByName("[AZIENDA]").GetChiaveByNome("CODICE_ULTIMA_USATA").Valore
            Dim answer As XDocument = XDocument.Parse(client.DownloadString(UpdateUrl & "contract?cliente=" & Uri.EscapeDataString(code)))
            Return CStr(answer.Root.Attribute("pagato")) = "si"
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches the news (news/list.txt, "image;link" a line), leaves out the images in the hide
    ''' list, keeps at most 11 (the news window has 11 dots) as temporary files and, when there are
    ''' any, shows the news window on the first one.
    ''' </summary>
    Public Shared Sub LoadMarketingImage()
        Try
            Using client As New WebClient()
                For Each line As String In client.DownloadString(UpdateUrl & "news/list.txt").Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim item() As String = line.Split(";"c)
                    Dim name As String = Path.GetFileName(item(0).Trim())
                    If ClassCustomer.imagesMkt.Count < 11 AndAlso ClsUpdater.ImageIsVisible(FileNameLisImage, name) Then
                        Dim fileName As String = Path.GetTempPath() & name
                        client.DownloadFile(UpdateUrl & "news/" & Uri.EscapeDataString(name), fileName)
                        ClassCustomer.imagesMkt.Add(Image.FromStream(New MemoryStream(File.ReadAllBytes(fileName))))
                        ClassCustomer.imagesFileNameMkt.Add(fileName)
                        ClassCustomer.imagesFileListURL.Add(If(item.Length > 1, item(1).Trim(), ""))
                    End If
                Next
            End Using
        Catch ex As Exception
        End Try
        If ClassCustomer.imagesMkt.Count > 0 Then
            Dim frm As New FrmMrkt
            ClassCustomer.imageIndexMkt = 0
            frm.PictMkt.BackgroundImageLayout = ImageLayout.Stretch
            frm.PictMkt.BackgroundImage = ClassCustomer.imagesMkt(0)
            frm.PictMkt.Tag = 0
            frm.Location = New Point((Screen.PrimaryScreen.WorkingArea.Width - frm.Width) \ 2, (Screen.PrimaryScreen.WorkingArea.Height - frm.Height) \ 2)
            ClsUpdater.isVisibleCheck = FileNameLisImage.Length > 0
            frm.Show()
        End If
    End Sub
End Class
