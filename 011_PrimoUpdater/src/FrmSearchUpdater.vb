Imports System.IO
Imports System.Xml
Imports System.Net

Public Class FrmSearchUpdater
    Public INI As clsFileIni

    Private nomeFileDatabaseLocale As String = ""
    Public datiAzienda As New ClassCustomer
    ''' <summary>
    ''' Set to True once DownloadFile has fetched the file, so any later click reuses the same local
    ''' path instead of downloading again.
    ''' </summary>
    Private isClickedLink As Boolean = False
    Public viewUpdate As Boolean = False


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FormPosition()
    End Sub
    ''' <summary>
    ''' Same as the parameterless constructor, but also stores the flag in viewUpdate, which nothing
    ''' in this class reads.
    ''' </summary>
    Public Sub New(ByVal m_wiewUpdate As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FormPosition()
        viewUpdate = m_wiewUpdate
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Flipping visibility on every tick makes the remote-version label blink until LinkClicked
    ''' stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.LblRemoteVersion.Visible = Not (Me.LblRemoteVersion.Visible)
    End Sub

    ''' <summary>
    ''' Empties the shared marketing image list, then deletes each temporary image file recorded in
    ''' imagesFileNameMkt; any I/O error is swallowed so closing the form cannot fail.
    ''' </summary>
    Private Sub FrmSearchUpdater_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ClassCustomer.imagesMkt.Clear()
        Me.Refresh()
        Try
            If ClassCustomer.imagesFileNameMkt.Count > 0 Then
                For t As Integer = 0 To ClassCustomer.imagesFileNameMkt.Count - 1
                    If File.Exists(ClassCustomer.imagesFileNameMkt.Item(t).ToString) Then
                        File.Delete(ClassCustomer.imagesFileNameMkt.Item(t).ToString)
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Deletes the encrypted and decrypted XML files left in the user temp folder, then calls
    ''' ClsUpdater.IsLoadedForm.
    ''' </summary>
    Private Sub FrmSearchUpdater_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If File.Exists(Path.GetTempPath() & "outputxml_enc.xml") Then
            File.Delete(Path.GetTempPath() & "outputxml_enc.xml")
        End If
        If File.Exists(Path.GetTempPath() & "outputxml_dec.xml") Then
            File.Delete(Path.GetTempPath() & "outputxml_dec.xml")
        End If
        ClsUpdater.IsLoadedForm()
    End Sub

    Private Sub FrmSearchUpdater_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Timer1.Stop()
        Timer1.Start()
        LinkDownload.Text = "Clicca qui per installare l'aggiornamento *"
        ' "Clicca " is seven characters, so start 7 with length 3 turns only "qui" into the link;
        ' its LinkData holds Program.fileToUpgrade, which LinkClicked passes to DownloadFile as
        ' the URL.
        LinkDownload.Links.Add(7, 3, Program.fileToUpgrade)

        ' When Program.enableDownload is True, the download link and contract message are shown;
        ' otherwise only the contact message is shown.
        If Program.enableDownload = True Then  'VERSIONE AI CONTRAENTI
            LinkDownload.Visible = True
            LblMsgContratto.Visible = True
            LblMsgContact.Visible = False
        Else
            LinkDownload.Visible = False
            LblMsgContratto.Visible = False
            LblMsgContact.Visible = True
        End If
        Program.LoadMarketingImage()

    End Sub

    Private Sub LinkDownload_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkDownload.LinkClicked
        Dim mNewfilePath As String
        Timer1.Stop()
        Me.LblRemoteVersion.Visible = True
        LinkDownload.LinkVisited = True
        LblMsgContratto.Visible = True
        LblWaitDownload.Visible = True
        LblWaitDownload.Refresh()
        ' Downloads go into a Download folder under Program.MainPathApp, which is created the
        ' first time it is needed.
        Dim m_LocalUpdateDir As String = Program.MainPathApp & "\Download"
        If Not Directory.Exists(m_LocalUpdateDir) Then
            Directory.CreateDirectory(m_LocalUpdateDir)
        End If

        mNewfilePath = DownloadFile(e.Link.LinkData.ToString(), m_LocalUpdateDir)

        LblWaitDownload.Visible = False


        ' DownloadFile returns an empty string on failure, so a zero length skips the install
        ' prompt.
        If mNewfilePath.Length > 0 Then
            If MessageBox.Show("Procedere con l'aggiornamento?" & Environment.NewLine & "Al termine dell'installazione, sarà necessario rieseguire PRIMO.", "Aggiornamento...", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ' The installer is only launched while no process named "Primo" is running; if one
                ' is, Explorer opens with the downloaded file selected so the user can run it
                ' later.
                If Not VerifyProcessExe("Primo") Then
                    If File.Exists(mNewfilePath) Then
                        If Not GotoUpdatePrimo(mNewfilePath, Program.MainPathExe) Then
                            MessageBox.Show("Aggiornamento non eseguito a causa di un problema di esecuzione..." & Environment.NewLine & "Verificare...")

                        End If
                    End If
                Else
                    MessageBox.Show("PRIMO in esecuzione..." & Environment.NewLine & "E' necessario chiudere prima tutte le operazioni e poi eseguire l'aggiornamento.", "PRIMO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    System.Diagnostics.Process.Start("explorer.exe", "/select," & mNewfilePath)
                End If
            End If
        End If
        ' The label is made visible and the timer is stopped during the download, and the timer is
        ' restarted here so the blinking resumes on every path that does not close the form.
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Builds the local path from the URL's last segment, so a URL ending in "/setup.exe" saves to
    ''' mLocation\setup.exe. Any existing copy is deleted first. On an exception the error is shown
    ''' and an empty string is returned.
    ''' </summary>
    Private Function DownloadFile(ByRef mUrlAddress As String, ByVal mLocation As String) As String
        Using Client As New WebClient()
            Dim urlAddress As Uri = New Uri(mUrlAddress)
            Dim fileName As String = Path.GetFileName(mUrlAddress)
            mLocation = mLocation & "\" & fileName

            Try
                If Not isClickedLink Then
                    If File.Exists(mLocation) Then
                        File.Delete(mLocation)
                    End If
                    Client.DownloadFile(urlAddress, mLocation)
                    isClickedLink = True
                End If

                Return mLocation

            Catch ex As Exception
                MessageBox.Show("Errore in Download:" & ex.Message)
                Return ""
            End Try

        End Using
    End Function

    ''' <summary>
    ''' ProcessName has no ".exe" extension, and the comparison is exact and case-sensitive. If
    ''' enumerating the processes throws, the method returns False, as if none were found.
    ''' </summary>
    Private Function VerifyProcessExe(ByVal mProcess As String) As Boolean
        Dim mRet As Boolean = False
        Try
            For Each p As Process In Process.GetProcesses()
                If p.ProcessName = mProcess Then
                    mRet = True
                    Exit For
                End If
            Next
            Return mRet

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Starts the downloaded installer, then closes this form, which runs the FormClosing and
    ''' FormClosed cleanup. Returns False only if Process.Start throws; mfilePrimo is not used.
    ''' </summary>
    Private Function GotoUpdatePrimo(ByVal mFileUpdate As String, ByRef mfilePrimo As String) As Boolean

        Try
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(mFileUpdate))
            Me.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Anchors the form to the top-right corner of the primary screen: a 1920-pixel-wide screen and
    ''' a 400-pixel-wide form give x = 1520, y = 0.
    ''' </summary>
    Private Sub FormPosition()
        Dim xSx As Integer = My.Computer.Screen.Bounds.Width - Me.Size.Width.ToString
        Me.Location = New Point(xSx, 0)
    End Sub
End Class
