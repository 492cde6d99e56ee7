' Edits the backup settings kept in two INI files, a general one (FTP host, backup folder, backup
' flags, file extension) and a local one (FTP user, encrypted FTP password, web and local modes,
' currency days). The Load event fills the controls through LoadParam, and the checkbox handlers
' keep dependent controls enabled or visible. BtnExecute checks the web fields, writes everything
' back through SaveParam and closes. In admin mode the user can call a web service for the
' database name given to the constructor, and its result is appended to a log file in the backup
' folder read by LoadParam.
Imports System.IO

Public Class FrmParametri
    ''' <summary>
    ''' General INI file, reloaded from disk on each LoadParam and SaveParam call.
    ''' </summary>
    Public INI As clsFileIni
    Public INIParLoc As clsFileIni
    Private mAdmin As Boolean
    ''' <summary>
    ''' Set only by the constructor that takes a name; the parameterless constructor leaves it
    ''' empty. It is sent as the FN query value to the web service.
    ''' </summary>
    Private MainDbName As String = ""
    ''' <summary>
    ''' Filled by LoadParam from the BACKUP key of the general file; it stays empty if loading
    ''' failed, so no log is written later.
    ''' </summary>
    Private pathDestinationBackup As String = ""

    Public ReadOnly Property DbName() As String
        Get
            Return MainDbName
        End Get
    End Property
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub
    Public Sub New(ByVal InitialDbNameValue As String)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        MainDbName = InitialDbNameValue

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub
    Private Sub NumericTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtSettingCurrencyDays.KeyPress
        If e.KeyChar <> ChrW(Keys.Back) Then
            Dim txt As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
            ' Backspace always passes; for any other key the helper's return value becomes
            ' Handled, so a True result discards the key.
            e.Handled = APP.UI.ValidaTextBox.AccettaTextNumericoConVirgola(e.KeyChar.ToString, txt.Text, "")
        End If
    End Sub

    Private Sub LoadParam(ByVal mFileParGen As String, ByVal mTxtHost As TextBox, ByVal mTxtUser As TextBox, ByVal mTxtPsw As TextBox, ByVal mFileParLoc As String)
        Dim FTPHost As String = ""
        Dim FtpUser As String = ""
        Dim FtpPsw As String = ""
        Dim CurrencyDays As String = ""

        ' Any failure, such as a missing group or key, stops loading at that point. Controls
        ' already filled keep their values and the rest keep designer defaults, and a message is shown.
        Try
            ' Without the general file nothing is loaded and no message is shown. The local file
            ' is opened without an existence check, so a missing one ends up in the Catch.
            If System.IO.File.Exists(mFileParGen) Then
                INI = New clsFileIni(mFileParGen)
                INI.Carica()
                FTPHost = INI.GetGruppoByName("[PATH]").GetChiaveByNome("SYNCROFTP").Valore
                pathDestinationBackup = INI.GetGruppoByName("[PATH]").GetChiaveByNome("BACKUP").Valore
                mTxtHost.Text = FTPHost

                INIParLoc = New clsFileIni(mFileParLoc)
                INIParLoc.Carica()
                FtpUser = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore
                FtpPsw = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore
                mTxtUser.Text = FtpUser
                ' A stored password is decrypted before display; an empty value stays empty
                ' without calling Decrypt.
                mTxtPsw.Text = If(FtpPsw.Length > 0, ClassCrypto.Decrypt(FtpPsw), "")

                If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGWEBLOCAL").Valore = "1" Then
                    OptWebLocal.Checked = True
                Else
                    OptWebLocal.Checked = False
                End If

                If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGONLYLOCAL").Valore = "1" Then
                    OptOnlyLocal.Checked = True
                Else
                    OptOnlyLocal.Checked = False
                End If

                If INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("SYNCRO").Valore = "1" Then
                    OptSyncro.Checked = True
                Else
                    OptSyncro.Checked = False
                End If

                If INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKDB").Valore = "1" Then
                    ' Changing CheckState here can raise ChkVerfDB_CheckedChanged, which also sets
                    ' ChkMobileApp's state and the label.
                    ChkVerfDB.CheckState = CheckState.Checked
                Else
                    ChkVerfDB.CheckState = CheckState.Unchecked
                End If

                ' ChkUNLKNS is display only: it is always disabled and only visible when UNLKNS is
                ' 1. SaveParam never writes UNLKNS, so the file value is kept as it is.
                ChkUNLKNS.Enabled = False

                If INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKNS").Valore = "1" Then
                    ChkUNLKNS.CheckState = CheckState.Checked
                    ChkUNLKNS.Visible = True
                Else
                    ChkUNLKNS.CheckState = CheckState.Unchecked
                    ChkUNLKNS.Visible = False
                End If

                'Mobile APP Sub Parameters
                If INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("APPDB").Valore = "1" Then
                    ' Checking this raises ChkMobileApp_CheckedChanged, which shows the web
                    ' service button and the currency days group. Currency days are read only in
                    ' this branch, otherwise the text box keeps its designer value.
                    ChkMobileApp.CheckState = CheckState.Checked
                    CurrencyDays = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGCURRENCYDAYS").Valore
                    TxtSettingCurrencyDays.Text = CurrencyDays
                Else
                    ChkMobileApp.CheckState = CheckState.Unchecked
                End If

                TxtExt.Text = INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("EXT").Valore

                If ChkVerfDB.CheckState = CheckState.Checked Then
                    ChkMobileApp.Enabled = True
                Else
                    ChkMobileApp.Enabled = False
                    ChkMobileApp.CheckState = CheckState.Unchecked
                End If

                ' This runs after the ChkMobileApp block, so unchecking ChkVerfDB here goes
                ' through its handler and clears ChkMobileApp. The handler hides the label, so the
                ' label is set visible afterwards to stay shown.
                If ChkUNLKNS.CheckState = CheckState.Checked Then
                    ChkVerfDB.CheckState = CheckState.Unchecked
                    ChkVerfDB.Enabled = False
                    LblDisabledStoricizzaFile.Visible = True
                End If
            End If
        Catch ex As System.NullReferenceException
            MessageBox.Show("Errore: " & ex.Message, "LoadParam", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Errore: " & ex.Message, "LoadParam", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub SaveParam(ByVal mFileParGen As String, ByVal mHost As String, ByVal mUser As String, ByVal mPsw As String, ByVal mFileParLoc As String)
        Try
            If System.IO.File.Exists(mFileParGen) Then

                ' Local settings are written only when the local file exists, and each key is
                ' written at once through INIWrite with the unbracketed section name. The general
                ' file is changed in memory and written only by Salva at the end.
                If System.IO.File.Exists(mFileParLoc) Then
                    INIParLoc = New clsFileIni(mFileParLoc)
                    INIParLoc.Carica()
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGFTPUSER", If(mUser.Trim.Length > 0, mUser.Trim, ""))

                    Dim tByte As String = ""
                    If mPsw.Length > 0 Then
                        tByte = ClassCrypto.Encrypt(mPsw)
                    End If

                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGFTPPSW", tByte)
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGWEBLOCAL", If(OptWebLocal.Checked, "1", "0"))
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGONLYLOCAL", If(OptOnlyLocal.Checked, "1", "0"))
                    ' An empty currency days box is saved as 7.
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGCURRENCYDAYS", If(TxtSettingCurrencyDays.Text.Length = 0, "7", TxtSettingCurrencyDays.Text))
                End If

                INI = New clsFileIni(mFileParGen)
                INI.Carica()

                If mHost.Length > 0 AndAlso Not mHost.StartsWith("ftp://") Then mHost = "ftp://" & mHost
                If mHost.Length > 0 AndAlso Not mHost(mHost.Length - 1) = "/" Then mHost = mHost & "/"

                INI.GetGruppoByName("[PATH]").GetChiaveByNome("SYNCROFTP").Valore = If(mHost.Trim.Length > 0, mHost.Trim, "")


                INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("SYNCRO").Valore = If(OptSyncro.Checked, "1", "0")
                INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKDB").Valore = If(ChkVerfDB.CheckState = CheckState.Checked, "1", "0")
                INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("APPDB").Valore = If(ChkMobileApp.CheckState = CheckState.Checked, "1", "0")

                ' Dots are removed from the extension shown in the box, so ".bak" is saved as
                ' "bak"; an empty box saves the default "mdbkp".
                If TxtExt.Text.Length > 0 Then TxtExt.Text = TxtExt.Text.ToString.Replace(".", "")
                INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("EXT").Valore = If(TxtExt.Text.Length > 0, TxtExt.Text, "mdbkp")

                INI.Salva()
            End If

        Catch ex As Exception
            MessageBox.Show("Errore: " & ex.Message, "SaveParam", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub SetPerAdmin()
        mAdmin = True
        BtnLockUnlockAdmin.Image = My.Resources.unlockAdmin
        BtnUpdateWebService.Enabled = True
    End Sub

    Private Sub OkButton()
        ' A match turns on admin mode; the panel hides in either case, and a wrong entry gets no
        ' message.
        If TxtAdminPsw.Text.Trim = "PrimoAdmin" & Date.Now.ToString("dd") Then SetPerAdmin()
        GBPassword.Visible = False
    End Sub

    Private Function ExecuteWebService(ByVal mNomeDB As String) As String
        ' The database name is appended to the configured service URL as FN, with a fixed D=1.
        Dim WebServiceAddress As String = My.Settings.PrimoWebServiceUrl & "?FN=" & mNomeDB & "&D=1"
        Dim WebServiceExecute As String = ""

        Try
            Dim wc As New System.Net.WebClient()
            WebServiceExecute = wc.DownloadString(WebServiceAddress)
        Catch ex As Exception
            ' Failures come back as text starting with "ERRORE: ", which BtnUpdateWebService_Click
            ' detects by looking for that word.
            WebServiceExecute = "ERRORE: " & ex.Message.ToString
        End Try

        Return WebServiceExecute
    End Function

    Private Sub WriteFileLog(ByVal mLogFileDestinationPath As String, ByVal mMsg As String)
        Dim sw As StreamWriter
        ' The line is stamped with the local time, and colons are replaced by dots, so 14:05:09 is
        ' written as 14.05.09.
        Dim append As String = "[" & (Date.Now.ToString("yyyy MM dd_HH:mm:ss")).Replace(":", ".") & "] - WebService (for App) : Result " & mMsg

        Try
            'Seleziona il metodo di apertura del file
            If Not System.IO.File.Exists(mLogFileDestinationPath) Then
                ' A new file is created on the first write; later calls append one line each.
                sw = System.IO.File.CreateText(mLogFileDestinationPath)
            Else
                sw = System.IO.File.AppendText(mLogFileDestinationPath)
            End If

            'Aggiunge le informazioni "append"
            sw.WriteLine(append)
            'Chiude l'oggetto stream
            sw.Close()
        Catch ex As Exception
            MessageBox.Show("Errore scrittura file LOG: " & ex.Message & System.Environment.NewLine & "Verificare...", "LogWrite", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmParametri_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub FrmParametri_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The paths come from myParGenConfig and myParLocConfig, which SaveParam uses too when
        ' BtnExecute saves.
        LoadParam(myParGenConfig, TxtFTPHost, TxtFtpUser, TxtFtpPsw, myParLocConfig)

        BtnLockUnlockAdmin.FlatAppearance.BorderSize = 0
        BtnLockUnlockAdmin.Image = My.Resources.lockAdmin

    End Sub

    Private Sub BtnExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExecute.Click
        If OptSyncro.Checked Or OptWebLocal.Checked Then
            ' Web sync or web-local mode needs host, user and password, unless ChkUNLKNS is
            ' checked. If the check fails, nothing is saved and the form stays open.
            If Not ChkUNLKNS.CheckState = CheckState.Checked AndAlso (TxtFTPHost.TextLength = 0 Or TxtFtpPsw.TextLength = 0 Or TxtFtpUser.TextLength = 0) Then
                MessageBox.Show("Parametri non sufficienti per il backup sul Web!" & System.Environment.NewLine & "Controllare...", "Avviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        SaveParam(myParGenConfig, TxtFTPHost.Text.Trim, TxtFtpUser.Text.Trim, TxtFtpPsw.Text.Trim, myParLocConfig)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub PicAlert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicAlert.Click
        If Not ClassCrypto.CheckFTPConnection(TxtFTPHost.Text.Trim, TxtFtpUser.Text.Trim, TxtFtpPsw.Text.Trim) Then
            MessageBox.Show("Indirizzo non trovato. Verificare!", "Verifica Host", MessageBoxButtons.OK)
        Else
            MessageBox.Show("Indirizzo valido!", "Verifica Host", MessageBoxButtons.OK)
        End If
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        ' Also closes with OK but without calling SaveParam, so the DialogResult does not tell
        ' whether anything was saved.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ChkVerfDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkVerfDB.CheckedChanged
        If ChkVerfDB.CheckState = CheckState.Checked Then
            ChkMobileApp.Enabled = True
            ' The label is shown whenever this box is checked; LoadParam shows it in a different
            ' case as well.
            LblDisabledStoricizzaFile.Visible = True
        Else
            ChkMobileApp.Enabled = False
            ChkMobileApp.CheckState = CheckState.Unchecked
            LblDisabledStoricizzaFile.Visible = False
        End If
    End Sub

    Private Sub OptOnlyLocal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptOnlyLocal.CheckedChanged
        If OptOnlyLocal.Checked Then
            GBWebFlag.Visible = False
        Else
            GBWebFlag.Visible = True
        End If
    End Sub

    Private Sub ChkMobileApp_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkMobileApp.CheckedChanged
        ' The CheckState value converts to Boolean: Unchecked gives False, and Checked or
        ' Indeterminate gives True. Enabling the button is left to admin mode.
        BtnUpdateWebService.Visible = ChkMobileApp.CheckState
        GBCurrencyDays.Visible = ChkMobileApp.CheckState
    End Sub

    Private Sub BtnUpdateWebService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUpdateWebService.Click
        Dim WebServiceResult As String = ExecuteWebService(MainDbName)
        Dim ResultNoSpace As String = ""

        ' Any reply containing "errore" in any case counts as a failure, including the text built
        ' by ExecuteWebService on an exception; the raw text is then logged.
        If WebServiceResult.Trim.ToLower.Contains("errore") Then
            'ERRORE
            MessageBox.Show(WebServiceResult, "WebService Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ResultNoSpace = WebServiceResult
        Else
            'OK ELSE
            Dim arrResult() As String = WebServiceResult.Split(Environment.NewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            For i As Integer = 0 To arrResult.Length - 1
                If i = 0 Then
                    ResultNoSpace = arrResult(i).ToString
                    Exit For
                End If
            Next

            ' Only a first line of exactly "0" counts as success; an empty reply leaves
            ' ResultNoSpace empty and is reported as an error.
            If ResultNoSpace <> "0" Then
                MessageBox.Show("Errore in WebService: " & ResultNoSpace, "WebService Result", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ResultNoSpace &= " (Errore)"
            Else
                ResultNoSpace &= " (Esito OK)"
            End If
        End If

        ' A log line is written only if the backup folder read by LoadParam exists, into
        ' LogBkp.cnf in that folder.
        If Directory.Exists(pathDestinationBackup) Then
            Dim LogFileDestinationPath = pathDestinationBackup & "\LogBkp.cnf"
            WriteFileLog(LogFileDestinationPath, ResultNoSpace)
        End If
    End Sub


    Private Sub BtnOkPsw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOkPsw.Click
        OkButton()
    End Sub

    Private Sub BtnLockUnlockAdmin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnLockUnlockAdmin.Click
        ' The first click shows the password panel; the next click leaves admin mode and disables
        ' the web service button again.
        If Not mAdmin Then
            GBPassword.Visible = True
            TxtAdminPsw.Text = ""
            TxtAdminPsw.Focus()
        Else
            mAdmin = False
            BtnLockUnlockAdmin.Image = My.Resources.lockAdmin
            BtnUpdateWebService.Enabled = False
        End If
    End Sub
    Private Sub TxtAdminPsw_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TxtAdminPsw.KeyDown
        If e.KeyCode = Keys.Enter Then OkButton()
    End Sub
End Class
