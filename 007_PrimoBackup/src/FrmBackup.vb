Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports APP.UI

Public Class FrmBackup

    ''' <summary>
    ''' Parsed ParGen.cnf, loaded by LoadDefaultParGen; it supplies the connection data, the BACKUP
    ''' and SYNCROFTP paths and the PRIMOBCKP flags.
    ''' </summary>
    Public INI As clsFileIni
    ''' <summary>
    ''' Parsed ParLoc.cnf; most handlers replace it with a freshly loaded instance before reading,
    ''' so they see values that INIWrite has just put on disk.
    ''' </summary>
    Public INIParLoc As clsFileIni
    ''' <summary>
    ''' Holds the connection type and the server, database and password values read by
    ''' LoadDefaultParGen; connType 0 takes the Access file paths and 1 the SQL Server paths in
    ''' every backup step below.
    ''' </summary>
    Public DBCls As New clsDataDB
    ''' <summary>
    ''' Created only for SQL Server, in LoadDefaultParGen, and used for BackupSQLDB in
    ''' ExecuteBackupFile.
    ''' </summary>
    Public DBConn As clsDataDB
    ''' <summary>
    ''' Replaced in LoadDefaultParGen, on SQL Server only, by a connection to the remote server on
    ''' port 1433.
    ''' </summary>
    Public DBRemCls As New clsDataDB

    ''' <summary>
    ''' Set to False when no ParGen.cnf is found; BtnDestination_Click then opens the folder dialog
    ''' without preselecting a folder.
    ''' </summary>
    Private existFileConfig As Boolean = True
    ''' <summary>
    ''' Access file name without extension, or the SQL database name; it is the prefix of every
    ''' backup file name and the filter used by both the local and the FTP history pruning.
    ''' </summary>
    Private nomeFileDatabase As String = ""
    ''' <summary>
    ''' Path of the newest backup, which SaveLocalSetting writes to SETTINGLASTBACKUPFILE; a run
    ''' that finds the database unchanged sets it back to the previously recorded file.
    ''' </summary>
    Private fileNameLastBackup As String = ""
    ''' <summary>
    ''' After LoadDefaultParGen it always starts with a dot, ".mdbkp" when EXT is empty; the same
    ''' value builds new names and matches old ones during pruning.
    ''' </summary>
    Private defaultExtFileBackup As String = "" 'scelto in EXT del Par Gen
    ''' <summary>
    ''' Access file path, or for SQL Server a display text "Server Name: ..." that is only shown in
    ''' TxtPathDb.
    ''' </summary>
    Private pathDb As String = ""
    ''' <summary>
    ''' Set by the exit button and the tray Close item so that FrmBackup_FormClosing asks for
    ''' confirmation even when ChkVerExe is checked.
    ''' </summary>
    Private isManualClose As Boolean = False
    ''' <summary>
    ''' Tracks whether the form is on screen; the load and resize handlers set it and no shown code
    ''' reads it.
    ''' </summary>
    Private VedoFrm As Boolean = True

    ''' <summary>
    ''' Var memorizzate per verificare param per backup vari. 
    ''' </summary>
    Private mVerifyDB As Boolean = False 'Check Param for UnlockDB (Clienti Massivi con Tranfert)
    Private mUnlockSyvivan As Boolean = False 'Check Param for UnlockDB (Contatti per tutti i clienti)
    Private mMobileDB_forAPP As Boolean = False 'Check Param for UnlockDB (APP_MOBILE)
    ''' <summary>
    ''' Days of data passed to the app copy; ExecuteBackupFile reads it from SETTINGCURRENCYDAYS and
    ''' replaces 0 with 7.
    ''' </summary>
    Private mCurrencyDayAPP As Integer = 0

    ''' <summary>
    ''' True means web sync is off; LoadDefaultParGen sets it to False when SYNCRO or
    ''' SETTINGWEBLOCAL is "1", and only then does ExecuteBackupFile try the FTP upload.
    ''' </summary>
    Private isSyncroParGen As Boolean = True
    ''' <summary>
    ''' Receives the button chosen in the error dialogs of the backup and load paths.
    ''' </summary>
    Private msgResult As DialogResult = System.Windows.Forms.DialogResult.OK

    ''' <summary>
    ''' Shared across all form instances and created signaled; UploadFileFTP sets it and waits on it
    ''' around each upload.
    ''' </summary>
    Private Shared uploadLock As New ManualResetEvent(True)

    ''' <summary>
    ''' Establish current culture.  
    ''' </summary>
    Private culture As CultureInfo = CultureInfo.CurrentCulture

    ''' <summary>
    ''' Instance field initializers run in declaration order, so culture must stay above this line
    ''' and timeSep above strSep, or these would read Nothing.
    ''' </summary>
    Private timeSep As DateTimeFormatInfo = culture.DateTimeFormat

    ''' <summary>
    ''' The current culture's time separator, ":" or "." in the cases handled, is used by Load and
    ''' Timer1_Tick to repair SETTINGLASTEXE values written with the other separator.
    ''' </summary>
    Private strSep As String = timeSep.TimeSeparator.ToString

#Region "Methods"

    ''' <summary>
    ''' Imposta una sola TextBox che accetta solo valori numerici. 
    ''' </summary>
    Private Sub NumericTextBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMinuti.KeyPress

        ' Backspace always passes so digits can be erased; every other key goes to
        ' AccettaTextNumericoConVirgola together with the current text, and a True result sets
        ' Handled, which makes the TextBox drop the key.
        If e.KeyChar <> ControlChars.Back Then
            Dim myTextBox As TextBox = DirectCast(sender, TextBox)
            e.Handled = ValidaTextBox.AccettaTextNumericoConVirgola(e.KeyChar.ToString, myTextBox.Text, "")
        End If

    End Sub

    ''' <summary>
    ''' Method to set new Version in Setting file setting. 
    ''' </summary>
    Private Sub SetSettingVersion()

        Dim mLastAssemblyVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Dim _LastApplicationVersion As String = mLastAssemblyVersion.ToString

        If My.Settings.ApplicationVersion <> mLastAssemblyVersion.ToString() Then

            ''' Load new setting one by one into the Settings Editor.
            My.Settings.Upgrade()

            ''' Assign Last Version into New Setting of My-Settings.
            My.Settings.ApplicationVersion = _LastApplicationVersion

            ''' My Setting Save
            My.Settings.Save()
            ' Save persists the new version and Reload re-reads the stored values, so later reads
            ' see what was written rather than cached defaults.
            My.Settings.Reload()

        End If

    End Sub

    ''' <summary>
    ''' Sovrascrive le impostazioni del file ini parametrico. 
    ''' </summary>
    ''' <param name="pLastBackupFileName"></param>
    Private Sub SaveLocalSetting(ByRef pLastBackupFileName As String, pOnlyFileName As Boolean)

        ' Writes ParLoc.cnf and then refreshes the three labels from the reloaded file; any
        ' exception ends the method silently, which can leave the labels partly updated.
        Try

            ' Path taken after every backup run: the file name is written even when empty, and
            ' SETTINGLASTEXE becomes now, which restarts the timer's wait.
            ' Date.Parse(DateTime.Now) turns now into text and back, so the stored value is the
            ' current time in current-culture text with whole seconds.
            If pOnlyFileName Then

                INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTBACKUPFILE", pLastBackupFileName)
                INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTEXE", Date.Parse(DateTime.Now).ToString)

            Else

                ' Path taken at close: a known file name is written first; the schedule block
                ' below may then overwrite SETTINGLASTEXE.
                If pLastBackupFileName.Length > 0 Then

                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTBACKUPFILE", pLastBackupFileName)
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTEXE", Date.Parse(DateTime.Now).ToString)

                End If

                ' Unchecked scheduling restores 30 minutes, 10 copies, plan off and an empty last
                ' run; an Indeterminate box matches neither branch and leaves the schedule keys
                ' untouched.
                If ChkStoricizza.CheckState = CheckState.Unchecked Then

                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGMINUTES", "30")
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGCOPIES", "10")
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGPLAN", "False")
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTEXE", "")

                Else

                    If ChkStoricizza.CheckState = CheckState.Checked Then

                        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGMINUTES", If(TxtMinuti.Text.Length > 0, Convert.ToString(TxtMinuti.Text), "30"))
                        ' The copy count is the combo text without its last six characters,
                        ' trimmed; an item of eight characters keeps its first two, so "NN"
                        ' followed by a six-character suffix stores "NN".
                        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGCOPIES", CmbStoricizza.SelectedItem.ToString.Substring(0, CmbStoricizza.SelectedItem.ToString.Length - 6).Trim)
                        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGPLAN", "True")
                        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTEXE", Date.Parse(DateTime.Now).ToString)

                    End If

                End If

            End If

            ' Reloading makes the labels show what was just written rather than the earlier
            ' in-memory values.
            If File.Exists(myParLocConfig) Then

                INIParLoc = New clsFileIni(myParLocConfig)
                INIParLoc.Carica()

                LblLastBackup.Text = "Ultimo backup: " & INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore
                ' The next backup is last run plus minutes, e.g. a last run at 10:00 with 30
                ' minutes shows 10:30; with 0 minutes the label shows only its prefix.
                LblNextBackup.Text = "Prossimo backup: " & If(CDbl(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore) > 0, CDate(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore).AddMinutes(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore), "")

                If GBSyncroWeb.Visible Then
                    ' With the web panel visible, an empty last file name falls back to the FTP
                    ' base path so the label is never blank.
                    LblLastBackupFile.Text = If(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore.ToString.Length > 0, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore.ToString, TxtPathSyncro.Text)
                Else
                    LblLastBackupFile.Text = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore.ToString
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub InizialazeTimerCopy()

        ' Timer1 fires every second; each tick reloads ParLoc.cnf and decides whether a run is
        ' due, so a scheduled backup starts at most about one second late.
        With Timer1
            .Interval = 1000
            .Enabled = True
            .Start()
        End With

    End Sub

    Private Sub InizialazeTimerProcess()

        ' TimerProcess also fires every second and calls ControlMainProcess while ChkVerExe is
        ' checked.
        With TimerProcess
            .Interval = 1000
            .Enabled = True
            .Start()
        End With

    End Sub

    ''' <summary>
    ''' Display Person Group Box of Periodic Backup (Frequency Backup). 
    ''' </summary>
    Private Sub DisplayPianificazione(ByVal mOraConfronto As DateTime)

        ' Reloads ParLoc.cnf and shows the schedule on screen; any failure, such as non-numeric
        ' minutes, is swallowed and the controls keep what was set up to that point.
        Try

            INIParLoc = New clsFileIni(myParLocConfig)
            INIParLoc.Carica()

            ' SETTINGPLAN goes through CBool, so "True" or "1" check the box and load the minutes,
            ' while "False" or "0" uncheck it and leave TxtMinuti as it is.
            If CBool(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGPLAN").Valore) = True Then
                ChkStoricizza.CheckState = CheckState.Checked
                TxtMinuti.Text = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore.ToString
            Else
                ' Se nel file ini il ckh e' unchecked allora non so programmazione
                ChkStoricizza.CheckState = CheckState.Unchecked
            End If

            ' Retained Referent Time for Last Execute Periodic File. 
            ' Difference Time between Time Referent and Last Executed Time. 
            mOraConfronto = mOraConfronto.AddMinutes(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore)

            ' mOraConfronto already includes the minutes here: passing a last run of 10:00 with
            ' SETTINGMINUTES 30 shows 10:30, and 0 minutes clears the label.
            LblNextBackup.Text = If(CDbl(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore) > 0, "Prossimo backup: " & mOraConfronto.ToString, "")

            ' Display last backup file name under "Last Backup Copy". 
            LblLastBackupFile.Text = If(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore.Length > 0, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore, "...")

            ' Selects the combo item whose stripped number equals SETTINGCOPIES; when no item
            ' matches, the previous selection stays, and the check below forces index 1 only if
            ' nothing is selected.
            If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGCOPIES").Valore.ToString.Length > 0 Then

                For i As Integer = 0 To CmbStoricizza.Items.Count - 1

                    If CmbStoricizza.Items(i).ToString.Substring(0, CmbStoricizza.Items(i).ToString.Length - 6).Trim = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGCOPIES").Valore Then
                        CmbStoricizza.SelectedIndex = i
                        Exit For
                    End If

                Next

            Else

                ' Default Select N Copies. 
                CmbStoricizza.SelectedIndex = 1

            End If

            ' Default Select N Copies. 
            If CmbStoricizza.SelectedIndex < 0 Then CmbStoricizza.SelectedIndex = 1

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Finds and loads both configuration files, fills the connection, path and flag fields and the
    ''' main text boxes, and returns "" on success or an error text that callers treat as a reason
    ''' not to back up.
    ''' </summary>
    Private Function LoadDefaultParGen(ctrlPrimoExe As Boolean) As String

        Dim isErrorSetting As Boolean = False
        Dim mError As String = ""

        Try

            Dim filePathConfig As String = ""
            Dim filePathConfigParLoc As String = ""

            ' ParGen.cnf is looked for first in the program folder and then in the folder of
            ' myParGenConfig; if myParGenConfig is empty, Directory.GetParent throws and the
            ' general catch below reports it.
            If File.Exists(Application.StartupPath.ToString() + "\ParGen.cnf".ToString) Then

                filePathConfig = Application.StartupPath.ToString() + "\ParGen.cnf".ToString

            Else

                If File.Exists(Directory.GetParent(myParGenConfig).ToString + "\ParGen.cnf".ToString) Then
                    filePathConfig = Directory.GetParent(myParGenConfig).ToString + "\ParGen.cnf".ToString
                End If

            End If

            ' A missing ParLoc.cnf is created with defaults: 15 copies, 30 minutes, plan on, last
            ' run now, web off, local only on and 7 currency days.
            If Not File.Exists(Application.StartupPath.ToString() + "\ParLoc.cnf".ToString) Then

                Dim fileParLoc As String = Application.StartupPath.ToString() + "\ParLoc.cnf"

                Dim objWriter As New System.IO.StreamWriter(fileParLoc)
                objWriter.WriteLine("[SETTING]")
                objWriter.WriteLine("SETTINGCOPIES=" & "15")
                objWriter.WriteLine("SETTINGMINUTES=" & "30")
                objWriter.WriteLine("SETTINGPLAN=" & "True")
                objWriter.WriteLine("SETTINGLASTEXE=" & Date.Parse(DateTime.Now).ToString)
                objWriter.WriteLine("SETTINGLASTBACKUPFILE=")
                objWriter.WriteLine("SETTINGFTPUSER=")
                objWriter.WriteLine("SETTINGFTPPSW=")
                objWriter.WriteLine("SETTINGWEBLOCAL=" & "0")
                objWriter.WriteLine("SETTINGONLYLOCAL=" & "1")
                objWriter.WriteLine("SETTINGCURRENCYDAYS=" & "7")
                objWriter.Close()

            End If

            filePathConfigParLoc = Application.StartupPath.ToString() + "\ParLoc.cnf".ToString

            ' UpdateVersion runs before ParGen is parsed and calls INIRead through INIParLoc, so
            ' callers create INIParLoc before calling this method.
            Dim _LocalProductVersion As String = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion
            UpdateVersion(_LocalProductVersion)

            ' Without a ParGen.cnf nothing is loaded, existFileConfig becomes False, and the
            ' method still returns "", so callers go on with the previous field values.
            If File.Exists(filePathConfig) Then

                myParGenConfig = filePathConfig

                INI = New clsFileIni(filePathConfig)
                INI.Carica()

                ' TYPE must be numeric for CByte; text such as "SQL" throws and ends in the
                ' general catch with a message box.
                DBCls.connType = CByte(INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("TYPE").Valore)
                If DBCls.connType = 0 Then

                    ' Assume the local database (MsAccess)
                    pathDb = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("PATH_DB").Valore
                    ' For Access, the file name without extension names the backups, e.g.
                    ' Archivio.mdb gives backups starting with "Archivio_".
                    nomeFileDatabase = Path.GetFileNameWithoutExtension(pathDb)

                Else

                    ' Assume the local database (SqlServer)
                    DBCls.SQLServerName = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("NAME_SERVER").Valore
                    nomeFileDatabase = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("NAME_DB_GEN").Valore
                    DBCls.SQLDBName = nomeFileDatabase
                    DBCls.SQLPSWDB = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("PASSWORD_SA").Valore
                    pathDb = "Server Name: " & DBCls.SQLServerName

                    ' The local SQL connection is rebuilt on every reload, so edits made through
                    ' FrmParametri take effect on the next run.
                    DBConn = New clsDataDB(DBCls.SQLServerName, DBCls.SQLDBName, DBCls.SQLPSWDB)

                    ' Assume the remote database (SqlServer)
                    DBCls.SQLDBNameRemoto = "000000SystemNS"
                    DBCls.SQLPSWDBRemoto = "<REMOTE_SQL_PASSWORD>"
                    DBCls.SQLServerNameRemoto = My.Settings.RemoteSqlServer
                    ' The remote database uses fixed name and credentials, the server from
                    ' My.Settings.RemoteSqlServer, and port 1433.
                    DBRemCls = New clsDataDB(DBCls.SQLServerNameRemoto, DBCls.SQLDBNameRemoto, DBCls.SQLPSWDBRemoto, 1433)

                End If

                Dim mPathDestinationBackup As String = ""

                mPathDestinationBackup = INI.GetGruppoByName("[PATH]").GetChiaveByNome("BACKUP").Valore

                ' ChkVerExe is set only when ctrlPrimoExe is True (at load and after the
                ' parameters dialog); ExecuteBackupFile passes False so a run cannot change it.
                If ctrlPrimoExe Then

                    Dim VerPrimoExeHost As String = INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("VEREXE").Valore

                    ' If VerExe = "F" or VerExe <> "T" the settings default is restored to new installation. 
                    If VerPrimoExeHost = "T" Or (IsFirstStart And VerPrimoExeHost <> "F") Then
                        ' VEREXE "T" always checks the box; an empty or other value checks it only
                        ' on the first start, and "F" always unchecks it.
                        ChkVerExe.CheckState = CheckState.Checked
                    Else
                        ChkVerExe.CheckState = CheckState.Unchecked
                    End If

                    ' Clearing IsFirstStart here means a later reload with an empty VEREXE
                    ' unchecks ChkVerExe.
                    IsFirstStart = False

                End If

                TxtPathDb.Text = pathDb

                TxtDestinationPath.Text = mPathDestinationBackup

                INIParLoc = New clsFileIni(filePathConfigParLoc)
                INIParLoc.Carica()

                myParLocConfig = filePathConfigParLoc

                ' For Syncro Web
                ' If Syncro = 1 Or SETTINGWEBLOCAL = 1 La Sincro Web è abilitata SETTINGONLYLOCAL = 0
                If INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("SYNCRO").Valore = "1" Or INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGWEBLOCAL").Valore.ToString = "1" Then
                    GBSyncroWeb.Visible = True
                    isSyncroParGen = False

                    ' Caso Sincro già attivo
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGONLYLOCAL", "0")

                Else
                    GBSyncroWeb.Visible = False
                    isSyncroParGen = True

                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGONLYLOCAL", "1")

                End If

                ' An empty last run is filled with now so Timer1_Tick waits one full interval
                ' instead of starting at once.
                If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.Length = 0 Then
                    INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTEXE", Date.Parse(DateTime.Now))
                End If

                TxtPathSyncro.Text = INI.GetGruppoByName("[PATH]").GetChiaveByNome("SYNCROFTP").Valore
                ' Each flag is "0" when its key is empty, and otherwise goes through CBool, so "1"
                ' or "True" turn it on; any other text throws into the general catch.
                mVerifyDB = CBool(If(INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKDB").Valore.Length > 0, INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKDB").Valore, "0"))
                mMobileDB_forAPP = CBool(If(INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("APPDB").Valore.Length > 0, INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("APPDB").Valore, "0"))
                mUnlockSyvivan = CBool(If(INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKNS").Valore.Length > 0, INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("UNLKNS").Valore, "0"))

                ' E.g. EXT "bak" becomes ".bak" on the next line, and an empty EXT gives ".mdbkp".
                defaultExtFileBackup = If(INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("EXT").Valore.ToString.Length > 0, INI.GetGruppoByName("[PRIMOBCKP]").GetChiaveByNome("EXT").Valore, ".mdbkp")
                If defaultExtFileBackup.Substring(0, 1) <> "." Then defaultExtFileBackup = "." & defaultExtFileBackup

                ' The warning icon appears only for an Access file that is missing; for SQL Server
                ' it is always hidden.
                If Not File.Exists(pathDb) And DBCls.connType = 0 Then
                    PicAlert.Visible = True
                Else
                    PicAlert.Visible = False
                    ToolTipAlert.RemoveAll()
                End If

            Else
                ' If File ParGen and ParLoc isn't exist Flag is false. 
                existFileConfig = False

            End If

            ' Reached only on success, so an empty return means the configuration loaded.
            mError = ""

        Catch ex As NullReferenceException

            ' A null or index error here comes from a missing group or key in a configuration
            ' file; the Finally block adds the invalid-structure note and shows it.
            isErrorSetting = True

            mError = "Errore: " & ex.Message

        Catch exIO As IndexOutOfRangeException

            isErrorSetting = True

            mError = "Errore: " & exIO.Message

        Catch ex As Exception When Not TypeOf ex Is NullReferenceException

            ' Other errors are shown at once; the returned text still makes ExecuteBackupFile skip
            ' the backup and makes Load end the program.
            MessageBox.Show("Errore: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)

            mError = "Errore: " & ex.Message

        Finally

            If isErrorSetting Then
                mError += Environment.NewLine & " - File di configurazione NON valido. Verificare la struttura."
                MessageBox.Show("File di configurazione NON valido. Verificare la struttura.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End Try

        Return mError

    End Function

    ''' <summary>
    ''' Performs one backup run: reloads the configuration, checks the database and destination,
    ''' creates a dated copy only when the database changed since the last backup, optionally
    ''' uploads and prunes, runs the selected unlock variant, and always logs and records the run in
    ''' the Finally block. The mVerifyDB parameter hides the field of the same name; both callers
    ''' pass the field.
    ''' </summary>
    Private Sub ExecuteBackupFile(mTxtPathDb As TextBox, mTxtDestinationPath As TextBox, mCopyWebLocal As Boolean, mVerifyDB As Boolean, mCopyOnlyLocal As Boolean)

        ' Receives the accumulated log text before it is written to LogBkp.cnf in the Finally
        ' block.
        Dim mPathLog As String = ""
        Dim mErrorBackup As String = ""
        Dim existDatabaseChanged As Boolean = False
        ' Set when the database is older than the last backup; it then suppresses the FTP upload,
        ' both prunings and the unlock stage.
        Dim isNoChange As Boolean = False

        ' Month-day-year date handed to VerifyDbWithCancel_APP as the extract date.
        Dim mCurrentDateBackup As String = Date.Now.ToString("MM-dd-yyyy")

        ' New for Temp IsLockedDb
        Dim mIsLockedDb As String = ""

        Try

            ' Stop the Timer Reading
            Timer1.Stop()
            ' Both timers stop so that their ticks cannot start a second run or ControlMainProcess
            ' while this one works; the Finally block starts them again.
            TimerProcess.Stop()

            LblWaiting.Text = "Elaborazione In corso..."
            LblWaiting.ForeColor = Color.Red
            LblWaiting.Visible = True
            ' Refresh paints the waiting label now, because the rest of the run blocks the UI
            ' thread.
            Me.Refresh()

            ' Load default Parameters for Default values. 
            mIsLockedDb = LoadDefaultParGen(False)

            ' Exit Sub still runs the Finally block, so even a failed load writes a log line and
            ' moves SETTINGLASTEXE to now.
            If mIsLockedDb.Length > 0 And mIsLockedDb <> "" Then

                mErrorBackup += "LOAD PARAM - " & mIsLockedDb

                msgResult = MessageBox.Show("Problema nel caricamento dei file di configurazione (" & mErrorBackup & ")" & Environment.NewLine _
                                                & "BACKUP NON ESEGUITO", "Backup File",
                                                MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                Exit Sub

            End If

            ' Check se esiste ancora File DB
            If File.Exists(mTxtPathDb.Text) Or (DBCls.connType = 1) Then

                ' For SQL Server the file check is skipped; missing server, database or password
                ' values only raise this warning, and the run goes on to the destination checks.
                If DBCls.connType = 1 AndAlso ((DBCls.SQLServerName.Length = 0) Or (DBCls.SQLDBName.Length = 0) Or (DBCls.SQLPSWDB.Length = 0)) Then

                    msgResult = MessageBox.Show("Valori di connessione al database non parametrizzati. Verificare...", "Backup File",
                                                  MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                    existDatabaseChanged = False

                End If
                ' Test Nr.9
                ' Check if exist path destination
                If Not Directory.Exists(mTxtDestinationPath.Text) Then

                    ' Only a dialog; the log line for the missing folder is added by the Else
                    ' branch further down.
                    msgResult = MessageBox.Show("Path destinazione non valido e/o cancellato.", "Backup File",
                                                  MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

                    ' Avviso che la directory di destinazione e` sparita!

                End If

                If Not String.IsNullOrWhiteSpace(mTxtDestinationPath.Text) Then

                    ' Se esiste la cartella destinazione backup
                    If System.IO.Directory.Exists(mTxtDestinationPath.Text) Then

                        ' Generate File Backup
                        Dim newPathFileBackup As String = ""
                        ' A timestamp such as 20240101_14:05:09 becomes 20240101_14.05.09, because
                        ' ":" is not allowed in Windows file names.
                        Dim mCurrentDate As String = Date.Now.ToString("yyyyMMdd_HH:mm:ss").Replace(":", ".")

                        ' The name is destination\name_yyyyMMdd_HH.mm.ss plus extension; a file
                        ' with that exact name (same second) is deleted first so the copy cannot
                        ' fail on an existing file.
                        newPathFileBackup = mTxtDestinationPath.Text & "\" & nomeFileDatabase & "_" & mCurrentDate & defaultExtFileBackup

                        ' Elimina File di Backup (se lo trova quello stesso giorno)
                        If System.IO.File.Exists(newPathFileBackup) Then System.IO.File.Delete(newPathFileBackup)

                        ' New
                        If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore.ToString.Length > 0 Then

                            ' Check se il db attuale è differente da quello di backup fatto l'ultima volta
                            ' Qua calcolo la data di backup dal file Db pregesso da disco
                            Dim mFileInfoOldBkpDB As New FileInfo(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore)

                            ' For Access, the database counts as changed when its last write is
                            ' newer than that of the last recorded backup; a missing backup file
                            ' reports the earliest file time, so the database then always counts
                            ' as changed.
                            If DBCls.connType = 0 Then

                                Dim mFileInfoDB As New FileInfo(TxtPathDb.Text)

                                If System.DateTime.Compare(mFileInfoDB.LastWriteTime, mFileInfoOldBkpDB.LastWriteTime) > 0 Then

                                    ' Se il database è stato successivamente modificato sarà rieseguito il backup
                                    existDatabaseChanged = True

                                Else

                                    ' Se il database NON è stato modificato, non viene rieseguito il BKP
                                    mErrorBackup = mErrorBackup & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] - Backup NON ESEGUITO per database invariato."
                                    ' On an unchanged database the previous backup stays recorded
                                    ' as the last one, and SaveLocalSetting writes it back with a
                                    ' new run time.
                                    fileNameLastBackup = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore
                                    isNoChange = True

                                End If

                            ElseIf DBCls.connType = 1 Then

                                ' For SQL Server the last write time comes from clsDataDB as text;
                                ' an empty text counts as changed.
                                Dim modifyDate As String = DBCls.LastWriteTimeInSQLDB(DBCls.SQLDBName)

                                If modifyDate.Length = 0 Then

                                    ' Se il database è stato successivamente modificato sarà rieseguito il backup
                                    existDatabaseChanged = True

                                ElseIf System.DateTime.Compare(Convert.ToDateTime(modifyDate), mFileInfoOldBkpDB.LastWriteTime) > 0 Then

                                    ' Se il database è stato successivamente modificato sarà rieseguito il backup
                                    existDatabaseChanged = True

                                Else

                                    ' Se il database NON è stato modificato, non viene rieseguito il BKP
                                    mErrorBackup = mErrorBackup & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] - Backup NON ESEGUITO per database invariato."
                                    fileNameLastBackup = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore
                                    isNoChange = True

                                End If

                            End If

                        Else
                            ' No previous backup recorded, as on the first run, always counts as a
                            ' change.
                            existDatabaseChanged = True

                        End If

                        ' VB's And binds tighter than Or, so the ElseIf below reads (changed And
                        ' Not onlyLocal) Or (Not onlyLocal And Not isNoChange). That branch copies
                        ' the file for the upload and records it as the last backup, but adds no
                        ' log line.
                        If existDatabaseChanged And (mCopyWebLocal Or mCopyOnlyLocal) Then
                            ' Copia file con stesso nome di DB di Origine e con pattern da ExtBackup e aggiungendo la data corrente. 

                            If DBCls.connType = 0 Then
                                ' Access backup is a plain file copy of the live file.
                                System.IO.File.Copy(mTxtPathDb.Text.Trim, newPathFileBackup)
                            Else

                                ' SQL Server backup goes through BackupSQLDB to the same dated
                                ' path; its error text is appended to the log.
                                Dim errBackup = DBConn.BackupSQLDB(DBCls.SQLDBName, newPathFileBackup, "")
                                If errBackup.Length > 0 Then
                                    mErrorBackup = mErrorBackup & Environment.NewLine & "Errore in fase di backup:" & errBackup
                                End If

                            End If
                            ' Recorded as the newest backup for SaveLocalSetting and for the next
                            ' change check.
                            fileNameLastBackup = newPathFileBackup

                            mErrorBackup = mErrorBackup & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                                                        & "Backup COMPLETATO. " & " (" & newPathFileBackup & ")"

                        ElseIf existDatabaseChanged And Not mCopyOnlyLocal Or Not mCopyOnlyLocal And Not isNoChange Then
                            ' CASO DI SINCRONIZZAZIONE SOLO IN REMOTO, PER CUI DEVE FARE LA COPIA CMQ
                            If DBCls.connType = 0 Then
                                System.IO.File.Copy(mTxtPathDb.Text.Trim, newPathFileBackup)
                            Else
                                Dim errBackup = DBConn.BackupSQLDB(DBCls.SQLDBName, newPathFileBackup, "")
                                If errBackup.Length > 0 Then
                                    mErrorBackup = mErrorBackup & Environment.NewLine & "Errore in fase di backup:" & errBackup
                                End If

                            End If
                            fileNameLastBackup = newPathFileBackup
                        End If

                        ' Becomes True only after a successful upload of this backup and is what
                        ' enables the FTP pruning below.
                        Dim onlyOneCopy As Boolean = False

                        If Not isNoChange Then

                            ' FTP Web Sync Path
                            If Not isSyncroParGen Then

                                ' The FTP base path comes from ParGen SYNCROFTP; UploadFileFTP
                                ' appends the file name to it directly.
                                If TxtPathSyncro.Text.Trim.Length > 0 Then

                                    ' Copia e manda su FTP con pattern da ExtBackup e aggiungendo la data corrente. 
                                    If File.Exists(newPathFileBackup) Then

                                        Dim FtpPsw As String = ""

                                        FtpPsw = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore

                                        ' The FTP password is kept encrypted in ParLoc.cnf and
                                        ' decrypted just before use.
                                        If FtpPsw.Length > 0 Then FtpPsw = ClassCrypto.Decrypt(FtpPsw)

                                        Dim errorUpload As String = ""

                                        Try

                                            Dim FileNameFtpUpload As String = Path.GetFileName(newPathFileBackup)

                                            ' New
                                            If Not mVerifyDB And Not mMobileDB_forAPP And Not mUnlockSyvivan Then

                                                ' Se Upload OK
                                                errorUpload = UploadFileFTP(TxtPathSyncro.Text.Trim, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore, FtpPsw, newPathFileBackup, FileNameFtpUpload, "", False)

                                                ' UploadFileFTP returns "" on success and an error
                                                ' text otherwise, so the length decides which log
                                                ' line is added.
                                                If errorUpload.Length = 0 Then

                                                    onlyOneCopy = True

                                                    mErrorBackup = mErrorBackup & Environment.NewLine & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                                                            & "Sincronizzazione WEB Backup COMPLETATA. " & " (" & newPathFileBackup & ")"

                                                Else

                                                    onlyOneCopy = False

                                                    mErrorBackup = mErrorBackup & Environment.NewLine & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                                                            & "Sincronizzazione WEB - Errore: " & " (" & errorUpload & ")"

                                                End If

                                            End If

                                        Catch ex As Exception

                                            ' A failure inside the upload block is shown and
                                            ' logged, and the run goes on to pruning and
                                            ' unlocking.
                                            MessageBox.Show("LineError:" & GetExceptionInfo(ex) & "-Backup:" & ex.Message, "PRIMO", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                            mErrorBackup = mErrorBackup & Environment.NewLine & "ERRORE - " & ex.Message

                                        End Try


                                    End If

                                Else

                                    ' An empty FTP base with web sync on is logged but does not
                                    ' stop the local pruning.
                                    mErrorBackup = mErrorBackup & Environment.NewLine & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                                                        & "Sincronizzazione WEB incompleta : Indirizzo non valido."

                                End If

                            End If

                        End If

                        ' Storicizza se selezionato
                        Dim NumberCopies As String = "0"

                        If Not isNoChange Then

                            ' With scheduling off the count stays "0", and the +1 below keeps only
                            ' the newest file; with N copies chosen, N+1 files are kept, the new
                            ' one included.
                            If ChkStoricizza.CheckState = CheckState.Checked Then NumberCopies = CmbStoricizza.SelectedItem.ToString.Substring(0, CmbStoricizza.SelectedItem.ToString.Length - 6).Trim

                            ' Local pruning runs when either copy mode is on or the new file
                            ' exists, and it always works on the folder in TxtDestinationPath.
                            If mCopyWebLocal Or mCopyOnlyLocal Or File.Exists(newPathFileBackup) Then
                                ' Storicizza File Backup (Base Path Destinazione) 
                                Dim errStoricizza = StoricizzaFile(nomeFileDatabase, TxtDestinationPath.Text, (CInt(NumberCopies) + 1))

                                If errStoricizza.Length > 0 Then
                                    mErrorBackup = mErrorBackup & Environment.NewLine & "Errore in storicizzazione:" & errStoricizza
                                End If

                            End If

                            ' FTP pruning follows only a successful upload of the plain backup,
                            ' with the same N+1 limit.
                            If onlyOneCopy And Not mVerifyDB And Not mMobileDB_forAPP And Not mUnlockSyvivan Then

                                Dim errStoricizzaWEB = StoricizzaWEBFile(nomeFileDatabase, "", (CInt(NumberCopies) + 1), TxtPathSyncro.Text.Trim, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore, ClassCrypto.Decrypt(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore))

                                If errStoricizzaWEB.Length > 0 Then
                                    mErrorBackup = mErrorBackup & Environment.NewLine & "Errore in storicizzazione sulla sincronizzazione con il web:" & errStoricizzaWEB
                                End If

                            End If

                        End If

                    Else
                        ' Path destinazione Inesistente
                        mErrorBackup = mErrorBackup & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- Path destinazione non valido e/o cancellato."

                    End If

                Else
                    ' Path Destinazione vuoto. 
                    mErrorBackup = mErrorBackup & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- Path destinazione vuoto."

                End If

            Else
                ' PathDB Inesistente. 
                mErrorBackup = mErrorBackup & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- File di database non valido e/o cancellato."

            End If

            ' The unlock stage runs only when the database changed or had no previous backup, and
            ' only with an FTP base set; otherwise it logs that the address is missing if any
            ' unlock flag is on.
            If Not isNoChange Then

                ' Start Unlock Database
                If TxtPathSyncro.Text.Length > 0 Then

                    Dim mStrErrorDb As String = ""

                    ' Versione SYVIVAN
                    ' Se e` il Db Progettista Syvivan, devo eseguire queste query. 
                    Dim OnSyvivanClearContatti As String = ""

                    ' mUnlockSyvivan wins over the other flags; the standard variant needs
                    ' mVerifyDB without mMobileDB_forAPP, and the app variant needs both;
                    ' mMobileDB_forAPP alone selects nothing.
                    If mUnlockSyvivan Then

                        If existDatabaseChanged Then

                            ' SETTINGONLYLOCAL is a string passed to a ByRef Boolean, so VB
                            ' converts it: "1" copies the result to the destination folder and "0"
                            ' uploads it by FTP.
                            OnSyvivanClearContatti = VerifyDbWithCancelSYVIVAN(TxtPathDb.Text, mTxtDestinationPath.Text, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGONLYLOCAL").Valore)
                            mStrErrorDb = "(for SYVIVAN)"

                        Else
                            mStrErrorDb = "(for SYVIVAN) - Database invariato."
                        End If

                    Else

                        If mVerifyDB And Not mMobileDB_forAPP And Not mUnlockSyvivan Then

                            ' Versione Primo Standard 
                            If existDatabaseChanged Then

                                ' Start Unlock Db
                                OnSyvivanClearContatti = VerifyDbWithCancel(TxtPathDb.Text, mTxtDestinationPath.Text, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGONLYLOCAL").Valore, DBCls.connType, pathDbStampe)

                            End If

                        Else

                            If mVerifyDB And mMobileDB_forAPP And Not mUnlockSyvivan Then

                                If existDatabaseChanged Then
                                    ' Versione APP
                                    mCurrencyDayAPP = INIParLoc.INIRead(myParLocConfig, "SETTING", "SETTINGCURRENCYDAYS", 7)

                                    ' Fix Currency Default Value
                                    If mCurrencyDayAPP = 0 Then
                                        ' A stored 0 is replaced by 7 both for this run and in
                                        ' ParLoc.cnf.
                                        mCurrencyDayAPP = 7
                                        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGCURRENCYDAYS", 7)
                                    End If

                                    ' Generate Altervative DB App (Currency). 
                                    OnSyvivanClearContatti = VerifyDbWithCancel_APP(TxtPathDb.Text, mTxtDestinationPath.Text, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGONLYLOCAL").Valore, mCurrencyDayAPP, mCurrentDateBackup, DBCls.connType, pathDbStampe)

                                    ' The tag is appended to the log lines below to say which
                                    ' variant ran.
                                    mStrErrorDb = "(for App)"

                                Else
                                    ' Versione APP
                                    mStrErrorDb = "(for App) - " & " Database invariato."

                                End If

                            End If

                        End If

                    End If

                    ' The unlock functions return the path of their temporary copy on success and
                    ' an error text otherwise; an existing file therefore means success, and any
                    ' other non-empty text is logged as incomplete.
                    If OnSyvivanClearContatti.Length > 0 Then

                        If File.Exists(OnSyvivanClearContatti) Then

                            Try
                                ' The temporary copy is removed after use; a failed delete is
                                ' ignored so the log line is still written.
                                My.Computer.FileSystem.DeleteFile(OnSyvivanClearContatti)
                            Catch ex As Exception

                            End Try

                            mErrorBackup = mErrorBackup & Environment.NewLine & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                            & "Sblocco database " & mStrErrorDb & ": COMPLETATO."

                        Else

                            mErrorBackup = mErrorBackup & Environment.NewLine & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                            & "Sblocco database " & mStrErrorDb & " incompleta: " & OnSyvivanClearContatti

                        End If

                    End If
                Else
                    ' Without an FTP base, an enabled unlock flag only produces this log line.
                    If mVerifyDB Or mMobileDB_forAPP Or mUnlockSyvivan Then
                        mErrorBackup = mErrorBackup & Environment.NewLine & "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " _
                        & "Sblocco database Web incompleta: Indirizzo non valido."
                    End If

                End If

            End If

        Catch ex As Exception

            ' Any unexpected error is shown and logged; the Finally block below still writes the
            ' log and restarts the timers.
            MessageBox.Show("LineError:" & GetExceptionInfo(ex) & "-Backup:" & ex.Message, "PRIMO", MessageBoxButtons.OK, MessageBoxIcon.Error)

            mErrorBackup = mErrorBackup & "ERRORE - " & ex.Message

        Finally

            ' Se esiste la cartella destinazione del backup...
            If System.IO.Directory.Exists(mTxtDestinationPath.Text) Then

                ' Determina il path del file di LogBackUp
                mPathLog = mErrorBackup

                ' Creare un oggetto StreamWriter che scrive caratteri su un file.
                Dim logFileDestinationPath As String = mTxtDestinationPath.Text & "\LogBkp.cnf"

                ' The whole accumulated text, possibly several lines, is appended as one entry;
                ' nothing is logged when the destination folder does not exist.
                Try

                    ' Creare un nuovo file o aggiungi ad un file esistente
                    Dim sw As System.IO.StreamWriter
                    ' CreateText for a new file and AppendText for an existing one; an IO error
                    ' only shows a message.
                    If Not System.IO.File.Exists(logFileDestinationPath) Then
                        ' Crea un file per scrivere.
                        sw = System.IO.File.CreateText(logFileDestinationPath)
                    Else
                        ' Ritorna un StreamWriter che può essere utilizzato per aggiungere testo in un file.
                        sw = System.IO.File.AppendText(logFileDestinationPath)
                    End If

                    ' Scrivere linea...
                    sw.WriteLine(mPathLog)

                    ' Viene chiuso il file
                    sw.Close()

                Catch ioExc As System.IO.IOException

                    ' Visualizza eccezione sollevata in I/O
                    MessageBox.Show("Errore scrittura file LOG: " & ioExc.Message & Environment.NewLine & "Verificare...", "LogWrite", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

            End If

            ' Add Setting in file Ini Parametrico. With the destination folder missing too, so the
            ' next try waits for the next scheduled time.
            SaveLocalSetting(fileNameLastBackup, True)

            ' Riparte il controllo periodico
            Timer1.Start()
            TimerProcess.Start()
            LblWaiting.Visible = False
            Me.Refresh()

        End Try

    End Sub

    ''' <summary>
    ''' Keeps at most mNumeroCopie files named mNomeFile*ext in the top level of the folder,
    ''' deleting the surplus in the order that clsCompareFileInfo sorts them into; errors return as
    ''' text instead of throwing.
    ''' </summary>
    Private Function StoricizzaFile(mNomeFile As String, mPathDestinazione As String, mNumeroCopie As Integer) As String

        Dim dirInfo As New DirectoryInfo(mPathDestinazione)
        ' Built before the Try, so a missing folder throws to the caller instead of returning an
        ' error text.
        Dim fileInfoBackup() As FileInfo = dirInfo.GetFiles(mNomeFile & "*" & defaultExtFileBackup, SearchOption.TopDirectoryOnly)
        Dim mError As String = ""

        Try
            ''' Order the list File Backup in array collection fileInfoBkp of Directory Info (descending).
            System.Array.Sort(fileInfoBackup, New clsCompareFileInfo)

            ' Se il numero di Copie e` maggiore del numero delle copie storicizzate...

            If fileInfoBackup.Length > mNumeroCopie Then
                ' The loop deletes the first Length - mNumeroCopie files of the sorted array: with
                ' 18 files and a limit of 16, i goes 18 to 17 to 16, so two files are deleted and
                ' the While is skipped for the rest.
                Dim i As Integer = fileInfoBackup.Length
                For Each file As FileInfo In fileInfoBackup
                    While i <> mNumeroCopie
                        If file.Exists Then file.Delete()
                        i = i - 1 : Exit While
                    End While

                Next

            End If

        Catch ex As Exception

            mError = "Errore Storicizzazione:" & ex.Message

        End Try

        Return mError

    End Function

    ''' <summary>
    ''' Uploads one file to mUriAddress &amp; mFileName with the given credentials, returning "" on
    ''' success or the exception message; mDownPath is not used.
    ''' </summary>
    Private Function UploadFileFTP(mUriAddress As String, mFtpUser As String, mFtpPsw As String, mSourceFilePath As String, mFileName As String, mDownPath As String, mWithBufferStream As Boolean) As String

        Try

            Dim errMsg As String = ""

            ' The message is only stored; the upload is still attempted, and an exception from it
            ' replaces the message with its own.
            If Not My.Computer.Network.IsAvailable Then
                errMsg = "Nessuna connessione disponibile."
            End If

            ' Lock thread that wuold be enter in accessing lock area after this statement.
            uploadLock.Set()

            ' Lock thread that calling would wait if other eevent grab lock token to access lock area. 
            uploadLock.WaitOne(500)

            ' The base and the name are joined with no separator, so the base must end with the
            ' path separator of the FTP URL.
            Dim mCompleteUriAddressFile As String = mUriAddress & mFileName

            ' Set signals the shared event, so the WaitOne below returns at once; the WebClient
            ' path resets it after the upload.
            If Not mWithBufferStream Then

                Dim mUriDestinationUploadFile As String = mCompleteUriAddressFile

                ' Instantiate the object for EngageFTP. 
                Dim mClientWebUploadSharing As New WebClient With {
                    .Credentials = New NetworkCredential(mFtpUser, mFtpPsw)
                }

                ' The FTP upload is done with the file path instead of a byte array.
                Dim responseArray As Byte() = mClientWebUploadSharing.UploadFile(mUriDestinationUploadFile, mSourceFilePath)

                ' The server reply is decoded as ASCII and shown only when it is non-empty.
                Dim responseMsg As String = System.Text.Encoding.ASCII.GetString(responseArray)
                If responseMsg.Length > 0 Then
                    MessageBox.Show(responseMsg)
                End If
                mClientWebUploadSharing.Dispose()

                ' Resets the state of an event to non-signaled, which causes threads to block. 
                uploadLock.Reset()

            Else

                ' Buffered path: an FtpWebRequest streams the file in binary, without keep-alive
                ' and without a proxy; the file is opened read-only with shared reads.
                Using fsSource As New FileStream(mSourceFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)

                    Dim request As FtpWebRequest = CType(WebRequest.Create(mCompleteUriAddressFile), FtpWebRequest)

                    request.Credentials = New NetworkCredential(mFtpUser, mFtpPsw)

                    request.KeepAlive = False

                    request.Method = WebRequestMethods.Ftp.UploadFile

                    ' Set binary file transfer. 
                    request.UseBinary = True

                    request.ContentLength = fsSource.Length

                    ' Set the proxy to null.
                    request.Proxy = Nothing

                    fsSource.Position = 0
                    Dim bufferLength As Integer = 2048
                    Dim buffer As Byte() = New Byte(bufferLength - 1) {}
                    Dim sizeBuffer As Integer = 0

                    ' Create Stream to write to FTP. 
                    Using strmFTP As Stream = request.GetRequestStream()

                        ' Reads 2048-byte blocks until Read returns 0; a 5000-byte file is sent as
                        ' 2048, 2048 and 904 bytes.
                        sizeBuffer = fsSource.Read(buffer, 0, bufferLength)

                        ' Copy local file to FTP file
                        While sizeBuffer <> 0

                            ' Write file
                            strmFTP.Write(buffer, 0, sizeBuffer)

                            ' Check Next Buffer
                            sizeBuffer = fsSource.Read(buffer, 0, bufferLength)

                        End While

                    End Using

                End Using

            End If

            ' Reached after either path; closing the request stream with Using ends the transfer.
            Return errMsg

        Catch ex As WebException
            ' Web and other errors both come back as their message text, so callers test only the
            ' string length.
            Return ex.Message
        Catch exp As Exception
            Return exp.Message
        End Try

    End Function

    ''' <summary>
    ''' Lists the server files that match the database name and backup extension and deletes the
    ''' surplus beyond mNumeroCopie in listing order; mPathDestinazione is not used and errors
    ''' return as text.
    ''' </summary>
    Private Function StoricizzaWEBFile(mNomeFile As String, mPathDestinazione As String, mNumeroCopie As Integer, mUriAddress As String, mUserFtp As String, mPswFtp As String) As String

        Dim mError As String = ""

        Try
            'These are the full URLs to the file on the FTP server.
            Dim requestUriFile = mUriAddress & mNomeFile & "*" & defaultExtFileBackup

            'Create the web request to get the directory listing.
            Dim requestDir As FtpWebRequest = CType(FtpWebRequest.Create(New Uri(requestUriFile)), FtpWebRequest)

            'this is where we place our login credentials
            requestDir.Credentials = New NetworkCredential(mUserFtp, mPswFtp)
            'This request is the Listing Request.
            requestDir.Method = WebRequestMethods.Ftp.ListDirectoryDetails

            ' ListDirectoryDetails is sent to the wildcard URL; each reply line is a detail line
            ' that ends with the file name.
            Dim response As FtpWebResponse = CType(requestDir.GetResponse(), FtpWebResponse)
            'create a network stream from these credentials
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream())

            ' This variable will represent each line (file) on the FTP server.
            Dim line As String = responseStream.ReadLine()

            ' This collection will store our file names
            ' as we process them
            Dim fileListCollection As List(Of String) = New List(Of String)()

            'we need to transfer each line into the proper
            'collection that we defined above
            'we also need to see when we are at the end of the file list
            While Not String.IsNullOrEmpty(line)
                'add the single file name from the server to our collection
                fileListCollection.Add(line)
                ' Reading stops at the first empty or missing line, which ends the listing.
                line = responseStream.ReadLine()
            End While

            'Close the response stream and response objects.
            responseStream.Close()
            ' Response and stream are closed before the delete requests start.
            response.Close()

            Dim fileCounter As Integer = 0

            Dim singleFileName As String = ""
            Dim singleFilePosition As Integer = 0
            Dim fileCollectionDeleted As New List(Of String)

            ' fileCounter advances with k, so it indexes the same element; only lines that contain
            ' the backup extension are kept.
            For k = 0 To fileListCollection.Count - 1

                ' check for the file/file names we are looking for
                If fileListCollection(fileCounter).ToString.Contains(defaultExtFileBackup) Then
                    Dim mStrFileTemp As String = fileListCollection(fileCounter).ToString
                    ' The name is cut from the first occurrence of mNomeFile to the end of the
                    ' line; a line without the name gives -1, Substring throws, and the method
                    ' returns the error text.
                    singleFilePosition = mStrFileTemp.IndexOf(mNomeFile)
                    singleFileName = mStrFileTemp.Substring(singleFilePosition)
                    fileCollectionDeleted.Add(singleFileName)
                End If

                fileCounter += 1

            Next

            ' With 18 listed files and a limit of 16, the loop deletes the first two entries in
            ' the order the server listed them.
            If fileCollectionDeleted.Count > mNumeroCopie Then

                fileCounter = fileCollectionDeleted.Count

                Dim i = 0
                ' fileCounter falls by one per pass from a count above mNumeroCopie, so the loop
                ' ends exactly at the limit.
                While (fileCounter <> mNumeroCopie)

                    Dim requestUriDelFile As String = mUriAddress & fileCollectionDeleted(i)

                    Dim requestDeleteFile As FtpWebRequest = CType(WebRequest.Create(New Uri(requestUriDelFile)), FtpWebRequest)

                    'these are the FTP user credentials we defined above
                    requestDeleteFile.Credentials = New NetworkCredential(mUserFtp, mPswFtp)

                    ' Check that the file exists on the remote server before deleting it.
                    Dim booExists As Boolean = True

                    ' A GetFileSize request first tests that the file exists; a WebException marks
                    ' it missing, and the deletion is skipped.
                    requestDeleteFile.Method = WebRequestMethods.Ftp.GetFileSize
                    Try
                        Dim FilenameResponse As FtpWebResponse = CType(requestDeleteFile.GetResponse(), FtpWebResponse)
                    Catch exp As WebException
                        booExists = False
                    End Try
                    ' A new request object is needed for DeleteFile because an FtpWebRequest
                    ' cannot be reused after GetResponse.
                    If booExists Then
                        requestDeleteFile = CType(WebRequest.Create(New Uri(requestUriDelFile)), FtpWebRequest)
                        requestDeleteFile.Credentials = New NetworkCredential(mUserFtp, mPswFtp)
                        requestDeleteFile.Method = WebRequestMethods.Ftp.DeleteFile
                        Dim deleteFileResponse As FtpWebResponse = CType(requestDeleteFile.GetResponse(), FtpWebResponse)
                        deleteFileResponse.Close()
                        requestDeleteFile = Nothing
                    End If

                    ' The index and the counter also advance for skipped files, so a missing file
                    ' still counts toward the surplus.
                    i += 1
                    fileCounter -= 1

                End While

            End If

        Catch ex As Exception
            mError = "Errore Storicizzazione su sincronizzazione :" & ex.Message
        End Try

        Return mError

    End Function

    ''' <summary>
    ''' Builds a reduced copy of the database in the temp folder, transforms it through clsDataDB,
    ''' compacts it, and then copies it to the destination folder or uploads it. It returns the temp
    ''' file path on success, or an error text that ExecuteBackupFile logs.
    ''' </summary>
    Private Function VerifyDbWithCancel(mFileDb As String, ByRef mDestPath As String, ByRef isLocalPath As Boolean, pTipoDb As Byte, pPathDBDir As String) As String

        Dim mMdbAppPath As String = ""
        Dim mPermissionToUnlock As Boolean = True

        Try

            Dim mDirectoryCurrentPath As String = My.Computer.FileSystem.SpecialDirectories.Temp

            ' For Access the live file itself is copied; for SQL Server the Stampe.mdb found in
            ' pPathDBDir is copied instead, under the name of the SQL database with .mdb.
            If pTipoDb = TipiDB._MsAccess Then

                ' Temp File 
                mMdbAppPath = mDirectoryCurrentPath & "\" & Path.GetFileName(mFileDb)
                If File.Exists(mMdbAppPath) Then File.Delete(mMdbAppPath)

            Else

                mMdbAppPath = mDirectoryCurrentPath & "\" & DBCls.SQLDBName & ".mdb"
                mFileDb = pPathDBDir & "\" & "Stampe.mdb"
                If File.Exists(mMdbAppPath) Then File.Delete(mMdbAppPath)

            End If

            ' Copy or again copy Temp Database. 
            My.Computer.FileSystem.CopyFile(mFileDb, mMdbAppPath)

            ' The Access copy is opened exclusively with its database password; the copy built for
            ' SQL Server opens without one.
            Dim strConn As String = IIf(pTipoDb = TipiDB._MsAccess, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mMdbAppPath & ";Mode=Share Exclusive;Jet OLEDB:Database Password=<MDB_PASSWORD>;",
                                         "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mMdbAppPath & ";")

            Dim mConnUnlock = New OleDbConnection(strConn)

            ' The connection is opened here and shared by every transformation step below.
            If mConnUnlock.State = ConnectionState.Closed Then mConnUnlock.Open()

            ' NEW
            If DBCls.connType = 0 Then
                ' Each step runs only if the previous one returned True; for Access ManipulateDB
                ' comes first, for SQL Server it comes after DelTablesDB.
                mPermissionToUnlock = clsDataDB.ManipulateDB(mConnUnlock)
            End If

            If mPermissionToUnlock Then mPermissionToUnlock = clsDataDB.DelTablesDB(mConnUnlock, DBCls.connType, DBCls.SQLServerName, DBCls.SQLDBName, DBCls.SQLPSWDB)
            If mPermissionToUnlock And DBCls.connType = 1 Then mPermissionToUnlock = clsDataDB.ManipulateDB(mConnUnlock)

            If mPermissionToUnlock Then mPermissionToUnlock = clsDataDB.DelFieldsDB(mConnUnlock)

            ' Compact Databases. 
            Dim pPathTempNewDB As String = Path.GetDirectoryName(mMdbAppPath) & "\" & "mdbAppo.mdb"

            ' Compaction works through the temporary file mdbAppo.mdb in the same folder; when it
            ' fails, that temporary file is deleted below.
            Dim existCompact As Boolean = New clsDataDB(mMdbAppPath).CompattaDatabase(pPathTempNewDB, DBCls.connType)

            ' The database password is removed from Access copies only.
            If DBCls.connType = 0 Then
                mPermissionToUnlock = clsDataDB.RemoveDBPassword(mConnUnlock)
            End If

            If existCompact = False Then
                If File.Exists(pPathTempNewDB) Then File.Delete(pPathTempNewDB)
            End If

            If mConnUnlock IsNot Nothing Then
                mConnUnlock.Close()
                mConnUnlock.Dispose()
                mConnUnlock = Nothing
            End If


            '' ------------------------------------------------------------------------------------------------------------------------------------------

            ' Unlock. 
            Dim errMsgUnlock As String = ""
            Dim msgStatusFixDBUnlock As String = ""

            ' --------------------------------
            ' Start Upload FTP File. 

            If mDestPath.Trim.Length > 0 Then

                ' isLocalPath True copies the reduced file into mDestPath, replacing a file of the
                ' same name; False uploads it with the FTP account stored in ParLoc.cnf.
                If isLocalPath Then

                    If Directory.Exists(mDestPath) Then

                        ' Intercept DbPath
                        Dim mSlash As String = ""
                        If mDestPath.Substring(0, mDestPath.Length - 1) = "\" Then
                            mSlash = ""
                        Else
                            mSlash = "\"
                        End If

                        Dim mNewPathDB As String = mDestPath & mSlash & Path.GetFileName(mMdbAppPath)
                        If File.Exists(mNewPathDB) Then File.Delete(mNewPathDB)

                        File.Copy(mMdbAppPath, mNewPathDB)

                    Else
                        ' On a missing folder the error text replaces the return value, so the
                        ' caller logs the run as incomplete and deletes nothing.
                        errMsgUnlock = "Percorso non valido (" & mDestPath & ")"
                        mMdbAppPath = errMsgUnlock

                    End If

                Else

                    ' Caso Trasferimento sincro web.

                    INIParLoc = New clsFileIni(myParLocConfig)
                    INIParLoc.Carica()

                    Dim FtpPsw As String = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore

                    If FtpPsw.Length > 0 Then FtpPsw = ClassCrypto.Decrypt(FtpPsw)

                    ' Inizililizzo ftp server Path
                    Dim mNewSourceFilename As String = Path.GetFileName(mMdbAppPath)

                    ' The upload keeps the temp file name on the server; a failure replaces the
                    ' returned path with the error text.
                    errMsgUnlock = UploadFileFTP(TxtPathSyncro.Text.Trim, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore, FtpPsw, mMdbAppPath, mNewSourceFilename, "", False)

                    If errMsgUnlock.Length > 0 Then mMdbAppPath = errMsgUnlock

                End If

            End If

        Catch exp As Exception

            ' Any exception also returns text, which the caller's File.Exists test treats as a
            ' failure.
            mMdbAppPath = "ERRORE: " & exp.Message

        End Try

        ' Return Result of Unlock Database with Online Contacts (For All Customers you choose). 
        ' --------------------------------
        Return mMdbAppPath

    End Function

    ''' <summary>
    ''' Variant that works on customer contacts: for SQL Server it transfers the STARTCONTI rows to
    ''' the remote server; for Access it reduces a temp copy, exports STARTCONTI to an encrypted XML
    ''' file, and copies the database or uploads the XML.
    ''' </summary>
    Private Function VerifyDbWithCancelSYVIVAN(mFileDb As String, ByRef mDestPath As String, ByRef isLocalPath As Boolean) As String

        Dim mMdbPath As String = ""
        Dim mPermissionToUnlock As Boolean = True

        ' Only for Versione Syvivan

        Try

            If DBCls.connType = 1 Then

                ' Only rows with ANFLOBSO equal to 'NO' are transferred, and the result of
                ' RemoteTransferTable becomes the return value.
                mMdbPath = DBCls.RemoteTransferTable(DBCls.SQLServerName, DBCls.SQLDBName, DBCls.SQLPSWDB, "STARTCONTI", DBCls.SQLServerNameRemoto, DBCls.SQLDBNameRemoto, DBCls.SQLPSWDBRemoto, "[ANFLOBSO]='NO'")

            Else
                'Solo se è un db Syvivan Esegui Lock-Unlock Contatti

                ' Temp File
                mMdbPath = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & Path.GetFileName(mFileDb)
                If File.Exists(mMdbPath) Then File.Delete(mMdbPath)

                ' Copy or again copy Temp Database. 
                My.Computer.FileSystem.CopyFile(mFileDb, mMdbPath)

                ' The temp copy is always opened exclusively with the Access password, since this
                ' branch handles Access only.
                Dim strConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mMdbPath & ";Mode=Share Exclusive;Jet OLEDB:Database Password=<MDB_PASSWORD>;"
                Dim mconnUnlock = New OleDbConnection(strConn)
                If mconnUnlock.State = ConnectionState.Closed Then mconnUnlock.Open()

                ' As in VerifyDbWithCancel, each cleanup step runs only while the previous one
                ' returned True.
                mPermissionToUnlock = clsDataDB.ManipulateDB(mconnUnlock)

                ' Clean Database i Tabelle (Se lanciate a mano da risultare ininfluenti, ma non bloccanti!)
                If mPermissionToUnlock Then mPermissionToUnlock = clsDataDB.DelTablesDB_SYVIVAN(mconnUnlock)
                If mPermissionToUnlock Then mPermissionToUnlock = clsDataDB.DelFieldsDB_SYVIVAN(mconnUnlock)

                ' Compact Database. 
                Dim pPathTempNewDB As String = Path.GetDirectoryName(mMdbPath) & "\" & "mdbAppo.mdb"

                ' Compaction and password removal run even if a cleanup step failed.
                Dim existCompact As Boolean = New clsDataDB(mMdbPath).CompattaDatabase(pPathTempNewDB, DBCls.connType)

                ' Remove Password
                mPermissionToUnlock = clsDataDB.RemoveDBPassword(mconnUnlock)

                If existCompact = False Then
                    If File.Exists(pPathTempNewDB) Then File.Delete(pPathTempNewDB)
                End If

                ' Esegue query sql per prendere dati SOLO contatti diversi da Lobs, al fine di leggere lo stato 
                ' per far vedere la scritta gialla di avviso di riattivazione del contatto al cliente.
                Dim consultCommand As String = "Select ANCODICE, ANDESCRI, ANINDWEB, AN_EMAIL, ANCAUTRA, ANFIDCAR, ANDTRIFC, ANDTSCFC, ANPROFES, ANSOCNET, ANORIGIN, ANPERS01, ANPERS02, ANPERS03, ANPERS04, ANPERS05, ANPERS06, ANPERS07, ANPERS08, ANPERS09 FROM STARTCONTI"

                ' Eseguo la query sul mio db in locale. 
                Dim consultCustomers As New OleDbDataAdapter(consultCommand, mconnUnlock)

                Dim OleDbDataSet = New DataSet

                ' The selected STARTCONTI columns fill a DataSet table named Customers, which
                ' becomes the XML document below.
                consultCustomers.Fill(OleDbDataSet, "Customers")

                ' If Restart or Second/Third Backup. 
                If System.IO.File.Exists(System.IO.Path.GetTempPath & "custxml.xml") Then
                    System.IO.File.Delete(System.IO.Path.GetTempPath & "custxml.xml")
                End If

                Dim pCustomerPath As String = System.IO.Path.GetTempPath & "custxml.xml"
                ' Leftover XML files from an earlier run are deleted first, so each run writes
                ' fresh files.
                OleDbDataSet.WriteXml(pCustomerPath)

                ' Encrypt File Xml
                If System.IO.File.Exists(System.IO.Path.GetTempPath & "custxml_enc.xml") Then
                    System.IO.File.Delete(System.IO.Path.GetTempPath & "custxml_enc.xml")
                End If
                ' Only the encrypted XML is kept; the plain file is deleted right after
                ' encryption.
                clsProtectXmlFile.Encrypt(pCustomerPath, System.IO.Path.GetTempPath & "custxml_enc.xml")
                System.IO.File.Delete(pCustomerPath)

                If mconnUnlock IsNot Nothing Then
                    mconnUnlock.Close()
                    mconnUnlock.Dispose()
                    mconnUnlock = Nothing
                End If

                ''' ------------------------------------------------------------------------------------------------------------------------------------------

                ' Estraimento file DbGen x tutti contatti, per upload su ftp web
                Dim errMsgUnlock As String = ""
                Dim msgStatusFixDBUnlock As String = ""

                ' --------------------------------
                ' Start Upload FTP File. 

                If mDestPath.Trim.Length > 0 Then

                    ' A local destination receives the reduced database copy; the web case sends
                    ' only the encrypted XML.
                    If isLocalPath Then

                        If Directory.Exists(mDestPath) Then

                            ' Intercept DbPath
                            Dim mSlash As String = ""
                            If mDestPath.Substring(0, mDestPath.Length - 1) = "\" Then
                                mSlash = ""
                            Else
                                mSlash = "\"
                            End If

                            ' The copy keeps the temp file name and replaces a file of that name
                            ' in the destination.
                            Dim mNewPathDB As String = mDestPath & mSlash & Path.GetFileName(mMdbPath)
                            If File.Exists(mNewPathDB) Then File.Delete(mNewPathDB)

                            File.Copy(mMdbPath, mNewPathDB)

                        Else
                            errMsgUnlock = "Percorso non valido (" & mDestPath & ")"
                            mMdbPath = errMsgUnlock

                        End If

                    Else

                        ' Caso Trasferimento sincro web.

                        INIParLoc = New clsFileIni(myParLocConfig)
                        INIParLoc.Carica()

                        Dim FtpPsw As String = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore

                        If FtpPsw.Length > 0 Then FtpPsw = ClassCrypto.Decrypt(FtpPsw)

                        ' Inizililizzo ftp server Path
                        Dim mNewSourceFilename As String = Path.GetFileName(System.IO.Path.GetTempPath & "\" & "custxml_enc.xml")

                        ' The XML goes through the buffered FTP path, under the name
                        ' custxml_enc.xml.
                        errMsgUnlock = UploadFileFTP(TxtPathSyncro.Text.Trim, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore, FtpPsw, System.IO.Path.GetTempPath & "custxml_enc.xml", mNewSourceFilename, "", True)

                        ' On an upload error the encrypted XML is deleted and the error text
                        ' becomes the return value.
                        If errMsgUnlock.Length > 0 Then
                            mMdbPath = errMsgUnlock
                            If File.Exists(System.IO.Path.GetTempPath & "custxml_enc.xml") Then File.Delete(System.IO.Path.GetTempPath & "custxml_enc.xml")
                        End If

                    End If

                End If

                ' The connection was already closed and disposed above, so this check finds
                ' Nothing.
                If mconnUnlock IsNot Nothing Then
                    mconnUnlock.Dispose()
                    mconnUnlock = Nothing
                End If

            End If

        Catch exp As Exception

            mMdbPath = "ERRORE: " & exp.Message

        End Try

        ' Return Result of Unlock Database with Online Contacts (For All Customers you choose). 
        ' --------------------------------
        Return mMdbPath

    End Function

    ''' <summary>
    ''' Variant for the app: adds a values table limited to pCurrencyDays and dated pDataExtract,
    ''' removes tables and fields, compacts, and delivers the copy like VerifyDbWithCancel. After an
    ''' FTP upload it starts the web service timer.
    ''' </summary>
    Private Function VerifyDbWithCancel_APP(mFileDb As String, ByRef mDestPath As String, ByRef isLocalPath As Boolean, pCurrencyDays As Integer, pDataExtract As String, pTipoDB As Byte, _
                                            Optional pPathDBDir As String = "") As String

        Dim mMdbAppPath As String = ""
        Dim mPermissionToUnlock As Boolean = True

        Try

            Dim mDirectoryCurrentPath As String = My.Computer.FileSystem.SpecialDirectories.Temp

            If pTipoDB = TipiDB._MsAccess Then
                ' Temp File 
                mMdbAppPath = mDirectoryCurrentPath & "\" & Path.GetFileName(mFileDb)
                If File.Exists(mMdbAppPath) Then File.Delete(mMdbAppPath)

            Else
                ' For SQL Server, naming the copy after the database gives the same name that
                ' UpdateWebService later sends as FN, e.g. database Gen gives Gen.mdb.
                mMdbAppPath = mDirectoryCurrentPath & "\" & DBCls.SQLDBName & ".mdb"
                mFileDb = pPathDBDir & "\" & "Stampe.mdb"

                If File.Exists(mMdbAppPath) Then File.Delete(mMdbAppPath)

            End If

            ' Copy or again copy Temp Database. 
            My.Computer.FileSystem.CopyFile(mFileDb, mMdbAppPath)

            Dim strConn As String = IIf(pTipoDB = TipiDB._MsAccess, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mMdbAppPath & ";Mode=Share Exclusive;Jet OLEDB:Database Password=<MDB_PASSWORD>;",
                                        "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mMdbAppPath & ";")

            Dim mConnUnlock = New OleDbConnection(strConn)
            If mConnUnlock.State = ConnectionState.Closed Then mConnUnlock.Open()

            ' CreateTableValoriDB_APP must succeed before the table and field removals run.
            mPermissionToUnlock = clsDataDB.CreateTableValoriDB_APP(mConnUnlock, pCurrencyDays, pDataExtract, pTipoDB)
            If mPermissionToUnlock Then mPermissionToUnlock = clsDataDB.DelTablesDB_APP(mConnUnlock, DBCls.connType, DBCls.SQLServerName, DBCls.SQLDBName, DBCls.SQLPSWDB)
            If mPermissionToUnlock Then mPermissionToUnlock = clsDataDB.DelFieldsDB_APP(mConnUnlock)

            ' The connection is closed before compaction, which needs the file free.
            If mConnUnlock.State = ConnectionState.Open Then mConnUnlock.Close()

            ' Compact Databases. 
            Dim pPathTempNewDB As String = Path.GetDirectoryName(mMdbAppPath) & "\" & "mdbAppo.mdb"

            ' Compaction works through mdbAppo.mdb in the temp folder; when it fails, that file is
            ' deleted below.
            Dim existCompact As Boolean = New clsDataDB(mMdbAppPath).CompattaDatabase(pPathTempNewDB, DBCls.connType)

            ' As in VerifyDbWithCancel, only Access copies have their password removed.
            If pTipoDB = TipiDB._MsAccess Then
                mPermissionToUnlock = clsDataDB.RemoveDBPassword(mConnUnlock)
            End If


            If existCompact = False Then
                If File.Exists(pPathTempNewDB) Then File.Delete(pPathTempNewDB)
            End If

            If mConnUnlock IsNot Nothing Then
                mConnUnlock.Dispose()
                mConnUnlock = Nothing
            End If


            '' ------------------------------------------------------------------------------------------------------------------------------------------

            ' Unlock. 
            Dim errMsgUnlock As String = ""
            Dim msgStatusFixDBUnlock As String = ""

            ' --------------------------------
            ' Start Upload FTP File. 

            If mDestPath.Trim.Length > 0 Then

                If isLocalPath Then

                    If Directory.Exists(mDestPath) Then

                        ' Intercept DbPath
                        Dim mSlash As String = ""
                        If mDestPath.Substring(0, mDestPath.Length - 1) = "\" Then
                            mSlash = ""
                        Else
                            mSlash = "\"
                        End If

                        Dim mNewPathDB As String = mDestPath & mSlash & Path.GetFileName(mMdbAppPath)
                        If File.Exists(mNewPathDB) Then File.Delete(mNewPathDB)

                        File.Copy(mMdbAppPath, mNewPathDB)

                    Else
                        errMsgUnlock = "Percorso non valido (" & mDestPath & ")"
                        mMdbAppPath = errMsgUnlock

                    End If

                Else

                    ' Caso Trasferimento sincro web.

                    INIParLoc = New clsFileIni(myParLocConfig)
                    INIParLoc.Carica()

                    Dim FtpPsw As String = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore

                    If FtpPsw.Length > 0 Then FtpPsw = ClassCrypto.Decrypt(FtpPsw)

                    ' Inizililizzo ftp server Path
                    Dim mNewSourceFilename As String = Path.GetFileName(mMdbAppPath)

                    ' The label and Refresh show progress because the upload blocks the UI thread.
                    LblWaiting.Text = "Elaborazione in corso...Upload File FTP."
                    Me.Refresh()

                    ' Uses the WebClient path; a failure replaces the returned path with the error
                    ' text.
                    errMsgUnlock = UploadFileFTP(TxtPathSyncro.Text.Trim, INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore, FtpPsw, mMdbAppPath, mNewSourceFilename, "", False)

                    If errMsgUnlock.Length > 0 Then
                        mMdbAppPath = errMsgUnlock
                    End If

                    LblWaiting.Text = "Elaborazione in corso...Upload Terminato."
                    Me.Refresh()

                    ' Start Call WebService. 
                    With (TimerWebService)

                        ' The web service timer is started after the upload, whatever its outcome;
                        ' its first tick, ten seconds later, calls SincronizeWithWebService and
                        ' then stops it.
                        .Interval = 10000
                        .Enabled = True
                        .Start()

                    End With

                End If

            End If

        Catch exp As Exception

            ' Errors become the returned text, which the caller logs as an incomplete unlock.
            mMdbAppPath = "ERRORE: " & exp.Message

        End Try

        ' Return Result of Unlock Database with Online Contacts (For All Customers you choose). 
        ' --------------------------------
        Return mMdbAppPath

    End Function
    ''' <summary>
    ''' Waits pSecondi seconds without leaving the UI thread, e.g. 5 waits until now plus 5 s;
    ''' DoEvents keeps handling window messages, so timers and clicks can still run during the wait.
    ''' </summary>
    Private Sub PausaProgram(pSecondi As Integer)

        Dim pDateAdded As DateTime = System.DateTime.Now
        pDateAdded = pDateAdded.AddSeconds(pSecondi)
        Dim pCicli As Long

        ' qui si va in pausa e si aspetta che siano passati i secondi necessari
        While (System.DateTime.Now <= pDateAdded)
            ' Serve a permettere alla form di non andare in "Non risponde" durante la pausa
            Application.DoEvents()
            ' pCicli only counts loop passes.
            pCicli += 1
        End While

    End Sub

    ''' <summary>
    ''' Calls the web service for the uploaded app copy, turns its answer into a log entry, and
    ''' brings the form back from the tray when the service reports an error.
    ''' </summary>
    Private Sub SincronizeWithWebService(mNomeDB As String, mPathDestinationBackup As String)
        'Attende il WebService (Accoppiato con Sycro FTP)

        LblWaiting.Text = "Attesa chiamata WebService..."
        LblWaiting.ForeColor = Color.Red
        LblWaiting.Visible = True
        Me.Refresh()

        ' A failed request returns text starting with "ERRORE: ", which the lower-case "errore"
        ' test below catches.
        Dim mReslutWebService = UpdateWebService(mNomeDB)

        ' Start Write Log File. 
        Dim writeLogMessage As String = ""
        Dim isErrorWebServer As Boolean = False

        ' Write Log Message Result WebService for FileLogBackup. 
        If mReslutWebService.Trim.ToLower.Contains("errore") Then

            MessageBox.Show(mReslutWebService, "WebService Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            writeLogMessage = mReslutWebService

        Else

            ' The answer is split on CR and LF characters with empty entries removed; only the
            ' first line is kept, e.g. "0", a line break and more text gives "0".
            Dim splits As String() = mReslutWebService.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

            Dim j As Integer = 0
            For j = 0 To splits.Length - 1

                If j = 0 Then
                    writeLogMessage = splits(j).ToString
                    Exit For
                End If

            Next

            ' "0" means success; any other first line, or an empty answer that leaves the text
            ' empty, is logged with "(Errore)".
            If writeLogMessage <> "0" Then
                MessageBox.Show("Errore in WebService: " & writeLogMessage, "WebService Result", MessageBoxButtons.OK, MessageBoxIcon.Information)
                writeLogMessage = writeLogMessage & " (Errore)"
                isErrorWebServer = True
            Else

                writeLogMessage = writeLogMessage & " (Esito OK)"

            End If

        End If

        ' The result is logged only when the destination folder still exists.
        If System.IO.Directory.Exists(mPathDestinationBackup) Then
            ' Se esiste la cartella destinazione del backup...

            ' Determina il path del file di LogBackUp
            Dim mPathLogBackup = mPathDestinationBackup & "\LogBkp.cnf"
            WriteFileLog(mPathLogBackup, writeLogMessage)

        End If

        ' The form comes out of the tray as from the tray menu: shown, activated, tray icon hidden.
        If isErrorWebServer Then
            mnuOpen_Click(Me, EventArgs.Empty)
        End If

        LblWaiting.Text = "Esito WebService: " & writeLogMessage
        LblWaiting.ForeColor = Color.Red
        LblWaiting.Visible = True
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Update Online DB File and Start WebService. 
    ''' </summary>
    ''' <param name="mNomeDB"></param>
    Private Function UpdateWebService(mNomeDB As String) As String

        Dim mvalueReadPHP As String = ""

        ' ".mdb" is appended unless the name already contains it, in any case: "Gen" becomes
        ' "Gen.mdb", and "Archivio.mdb" stays as it is.
        If Not mNomeDB.ToString.ToLower.Contains(".mdb") Then mNomeDB = mNomeDB & ".mdb"

        ' The service URL comes from My.Settings.BackupSyncUrl and receives the file name as FN,
        ' together with D=1.
        Dim DB_NomeFilePhp = My.Settings.BackupSyncUrl & "?FN=" & mNomeDB & "&D=1"

        Try

            ' Read result string from the web service. 
            mvalueReadPHP = (New System.Net.WebClient).DownloadString(DB_NomeFilePhp)

        Catch ex As Exception

            ' Errors come back as text instead of throwing, so SincronizeWithWebService always has
            ' a string to inspect.
            mvalueReadPHP = "ERRORE: " & ex.Message.ToString

        End Try

        Return mvalueReadPHP

    End Function

    Private Function WriteFileLog(mLogFileDestinationPath As String, mMsg As String) As String

        ' Each entry gets a timestamp with dots instead of colons and the fixed "WebService (for
        ' App)" tag before the message.
        Dim writeLogMessage As String = "[" & (DateTime.Now).ToString("yyyy MM dd_HH:mm:ss").Replace(":", ".") & "] " & "- " & "WebService (for App) : Result " & mMsg
        Dim Sw As System.IO.StreamWriter
        Dim mError As String = ""

        Try

            If Not System.IO.File.Exists(mLogFileDestinationPath) Then
                ' Crea un file per scrivere.
                Sw = System.IO.File.CreateText(mLogFileDestinationPath)
            Else
                ' Ritorna un StreamWriter che può essere utilizzato per aggiungere testo in un file.
                Sw = System.IO.File.AppendText(mLogFileDestinationPath)
            End If

            ' Scrivere linea...
            Sw.WriteLine(writeLogMessage)

            ' Viene chiuso il file
            Sw.Close()

        Catch ex As Exception

            ' Visualizza eccezione sollevata
            MessageBox.Show("Errore scrittura file LOG: " & ex.Message & Environment.NewLine & "Verificare...", "LogWrite", MessageBoxButtons.OK, MessageBoxIcon.Error)

            mError = ex.Message

        End Try

        Return mError

    End Function

    Private Sub UpdateVersion(pLocalVers As String)

        Dim StringNumeric As String = Regex.Replace(pLocalVers, "\D", "")

        Dim localVers As Int32 = Convert.ToInt32(StringNumeric)

        If File.Exists(Application.StartupPath.ToString() + "\ParLoc.cnf".ToString) Then

            ' From 1300 on, an empty or zero SETTINGCURRENCYDAYS is set to 7.
            If localVers >= 1300 Then

                ' Set the Default Value for Currency DayApp. 
                Dim mCurrencyDays As String = INIParLoc.INIRead(Application.StartupPath.ToString() + "\ParLoc.cnf".ToString, "SETTING", "SETTINGCURRENCYDAYS")

                ' The write goes through a new clsFileIni on the same path; INIParLoc is reloaded
                ' later by the caller.
                If mCurrencyDays.Length = 0 Or mCurrencyDays = "0" Then
                    Dim fileIniParLoc As New clsFileIni(Application.StartupPath.ToString() + "\ParLoc.cnf".ToString)
                    fileIniParLoc.INIWrite(Application.StartupPath.ToString() + "\ParLoc.cnf".ToString, "SETTING", "SETTINGCURRENCYDAYS", "7")
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets SETTINGCURRENCYDAYS to 7 in the given file when it is empty or "0", the same rule
    ''' UpdateVersion applies to the program folder's ParLoc.cnf.
    ''' </summary>
    Private Sub DefaultStructureParLoc(pPathParLoc As String)

        Dim mCurrencyDays As String = ""

        ' Set the Default Value for Currency DayApp. 
        mCurrencyDays = INIParLoc.INIRead(pPathParLoc, "SETTING", "SETTINGCURRENCYDAYS")

        If mCurrencyDays.Length = 0 Or mCurrencyDays = "0" Then
            Dim fileIniParLoc As New clsFileIni(pPathParLoc)
            fileIniParLoc.INIWrite(pPathParLoc, "SETTING", "SETTINGCURRENCYDAYS", "7")
        End If

    End Sub

#End Region

#Region "Event Screen Form"

    Private Sub FrmBackup_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Dim msgAlert As String = "Chiudendo l'applicazione, verranno annullate tutte le operazioni pianificate di backup dei dati." & Environment.NewLine & _
            "Continuare ugualmente?"

        ' Salva nello storico ogni volta che viene chiuso il programma
        If (ChkVerExe.CheckState = CheckState.Unchecked And Not IsFirstStart) Or isManualClose Then

            ' Confirmation is asked when ChkVerExe is unchecked after the first start, or on a
            ' close chosen by the user; No cancels the close and keeps the scheduler running.
            If MessageBox.Show(msgAlert, "Avviso", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                ' Add Setting in file Ini Parametrico
                SaveLocalSetting(fileNameLastBackup, False)
                ' On Yes the full settings are saved, including the schedule block, and the tray
                ' icon is hidden so it does not remain after exit.
                NotifyIcon1.Visible = False
                e.Cancel = False
            Else
                e.Cancel = True

            End If

        Else
            ' Any other close, such as one while ChkVerExe is checked, goes ahead without saving.
            e.Cancel = False

        End If

    End Sub

    ''' <summary>
    ''' Handles the SizeChanged event of the form.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub FrmBackup_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        ' A hidden form stays hidden: mono raises SizeChanged for it too and reads it as Normal.
        If Not Me.Visible Then Exit Sub
        ' Minimizing hides the form and shows the tray icon; returning to Normal restores the
        ' taskbar button and hides the icon.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            VedoFrm = False
            Me.ShowInTaskbar = False
            Me.Hide()
            NotifyIcon1.Visible = True

        ElseIf Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            VedoFrm = True
            Me.ShowInTaskbar = True
            MyBase.Show()
            NotifyIcon1.Visible = False

        End If


    End Sub

    Private Sub FrmBackup_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        ' Resize repeats the minimize handling for cases where SizeChanged has not hidden the form
        ' yet.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            VedoFrm = False
            Me.WindowState = FormWindowState.Minimized
            Me.ShowInTaskbar = False
            NotifyIcon1.Visible = True
            Me.Hide()
        End If

    End Sub

    Private Sub FrmBackup_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Mono raises Load again whenever ShowInTaskbar rebuilds the window; INIParLoc is set by the first Load.
        If INIParLoc IsNot Nothing Then Exit Sub
        ' Start the program minimized. 
        Me.WindowState = FormWindowState.Minimized

        ' The title shows the program version and the folder the program runs from.
        Me.Text = "Primo Backup - ver. " & My.Application.Info.Version.ToString & " (" & Application.StartupPath.ToString() & ")"

        VedoFrm = False

        ' The tray icon's tooltip and balloon text match, and its context menu is the main menu.
        With (NotifyIcon1)

            .Text = "PrimoBackup in esecuzione..."
            .BalloonTipText = .Text
            .ContextMenuStrip = mnuMainMenu

        End With

        ' Timers stay stopped until loading succeeds, so no run can start with half-loaded fields.
        Me.ShowInTaskbar = False

        ' Ferma il controllo periodico
        Timer1.Stop()
        TimerProcess.Stop()
        TimerWebService.Stop()
        LblWaiting.Visible = False

        ' INIParLoc is created before LoadDefaultParGen, whose UpdateVersion step calls INIRead
        ' through it.
        INIParLoc = New clsFileIni(myParLocConfig)

        Dim mIsLockedDb As String = ""

        ' Load default Parameters for Default values. 
        mIsLockedDb = LoadDefaultParGen(True)

        ' A loading error shows two dialogs and then End ends the process at once, whatever button
        ' is pressed.
        If mIsLockedDb.Length > 0 Then

            msgResult = MessageBox.Show("Problema nel caricamento dei file di configurazione." & Environment.NewLine & _
                                        "(" & mIsLockedDb & ")" & Environment.NewLine & _
                                        "BACKUP NON ESEGUITO", "Backup File",
                                        MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

            msgResult = MessageBox.Show("L'applicazione verrà terminata." & Environment.NewLine & _
                                    "(Contattare il Supporto Tecnico Syvivan!)" & Environment.NewLine & _
                                    "BACKUP NON ESEGUITO", "Backup File",
                                    MessageBoxButtons.OKCancel, MessageBoxIcon.Error)

            End

        End If

        ' Indeterminate is matched by neither branch of ChkStoricizza_CheckedChanged or
        ' SaveLocalSetting until DisplayPianificazione sets it from SETTINGPLAN.
        ChkStoricizza.CheckState = CheckState.Indeterminate

        INIParLoc.Carica()
        Dim LastDateExe As Date = DateTime.Now

        ' Display last Time Setting in Setting Local File ParLoc.Ini. 
        If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Length <> 0 Then

            ' A value without the current time separator has the other separator swapped in, e.g.
            ' with ":" as separator "12.30.00" becomes "12:30:00" before the implicit date
            ' conversion.
            If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Contains(strSep) Then
                LastDateExe = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore
            Else

                Select Case strSep

                    Case ":"
                        LastDateExe = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Replace(".", strSep)

                    Case "."
                        LastDateExe = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Replace(":", strSep)

                End Select

            End If

        End If

        ' Display in body Frame and period editable from time from INI file. 
        DisplayPianificazione(LastDateExe)
        ' Shows the last backup file name in the label; the run time itself is shown only by
        ' SaveLocalSetting.
        LblLastBackup.Text = "Ultimo backup: " & INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTBACKUPFILE").Valore

        ' When web sync is on and both FTP user and password are empty, Load returns before
        ' starting the timers, so no scheduled backup runs until the program restarts.
        If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGWEBLOCAL").Valore.ToString = "1" Then

            If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPUSER").Valore.ToString.Length = 0 And _
                INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGFTPPSW").Valore.ToString.Length = 0 Then

                MessageBox.Show("Parametri mancanti per effettuare il backup sul Web.", "Avviso", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub

            End If

        End If

        ' Executes Timer of Read.
        InizialazeTimerCopy()
        ' Both one-second timers start only after a successful load.
        InizialazeTimerProcess()

    End Sub

    ' Controllo il click sull'alert per vedere il messaggio con il percorso del DB
    Private Sub PicAlert_Click(sender As Object, e As EventArgs) Handles PicAlert.Click

        ' The icon is visible only when the Access file is missing, so the click warns about the
        ' database path.
        If PicAlert.Visible = True Then
            MessageBox.Show("ATTENZIONE! Percorso non valido!", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Open Dialog Window Choose Destination. 
    ''' </summary>
    Private Sub BtnDestination_Click(sender As Object, e As EventArgs) Handles BtnDestination.Click

        Try

            Dim myFolderBrowser As New FolderBrowserDialog
            Dim mPathCustomerDefault As String = ""

            myFolderBrowser.Description = "Seleziona la cartella di destinazione del backup"
            myFolderBrowser.ShowNewFolderButton = True

            ' The dialog opens on TxtDestinationPath when the text box or the ParGen BACKUP path
            ' names an existing folder.
            If existFileConfig Then

                ' Renew Path Destination Output. 
                If String.IsNullOrWhiteSpace(TxtDestinationPath.Text) Then
                    mPathCustomerDefault = INI.GetGruppoByName("[PATH]").GetChiaveByNome("BACKUP").Valore

                Else
                    mPathCustomerDefault = TxtDestinationPath.Text.Trim

                End If

                If Directory.Exists(mPathCustomerDefault) Then
                    myFolderBrowser.SelectedPath = TxtDestinationPath.Text

                End If

            End If

            If myFolderBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                TxtDestinationPath.Text = myFolderBrowser.SelectedPath

            End If

        Catch ex As Exception

            MessageBox.Show("Destination: " & ex.Message, "PRIMO", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click

        ' ParLoc.cnf is reloaded so that the web and local flags reflect the file as it is now.
        INIParLoc = New clsFileIni(myParLocConfig)
        INIParLoc.Carica()

        ' Start Back-up File input.
        ExecuteBackupFile(TxtPathDb, TxtDestinationPath, CBool(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGWEBLOCAL").Valore), mVerifyDB, CBool(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGONLYLOCAL").Valore))

    End Sub

    Private Sub ChkStoricizza_CheckedChanged(sender As Object, e As EventArgs) Handles ChkStoricizza.CheckedChanged

        ' Abilito i controlli nella Group Box

        For Each mControl As Control In GBProgrammazione.Controls

            ' Controls whose names contain "chk" stay enabled; checking the box also resets each
            ' combo to its first item, which DisplayPianificazione may then change.
            If ChkStoricizza.CheckState = CheckState.Checked Then

                If Not mControl.Name.ToString.ToLower.Contains("chk") Then mControl.Enabled = True
                If TypeOf mControl Is ComboBox Then DirectCast(mControl, ComboBox).SelectedIndex = 0

            ElseIf ChkStoricizza.CheckState = CheckState.Unchecked Then
                If Not mControl.Name.ToString.ToLower.Contains("chk") Then mControl.Enabled = False

            End If

        Next

    End Sub

    Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click

        ' Clearing IsFirstStart and setting isManualClose makes FrmBackup_FormClosing ask for
        ' confirmation.
        IsFirstStart = False
        isManualClose = True

        ' Exit from Back-up Controls. 
        Me.Close()

    End Sub

    ' Timer per gestione avvio periodico dei Backup
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' The file is reloaded on every tick so changes made through other handlers or by hand are
        ' picked up within a second.
        INIParLoc = New clsFileIni(myParLocConfig)
        INIParLoc.Carica()

        ' Start Timer Plan
        If CDbl(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore) > 0 Then

            ' An empty SETTINGLASTEXE leaves the earliest DateTime here, so adding the minutes
            ' still gives a past moment and a backup starts on this tick.
            Dim mDateExe As DateTime = Nothing

            ' Display last Time Setting in Setting Local File ParLoc.Ini. 
            If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.Length > 0 Then

                ' The same separator repair as in Load: a value without the current time separator
                ' gets it swapped in before conversion.
                If INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Contains(strSep) Then
                    mDateExe = CDate(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore)
                Else

                    Select Case strSep

                        Case ":"
                            mDateExe = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Replace(".", strSep)

                        Case "."
                            mDateExe = INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore.ToString.Replace(":", strSep)

                    End Select

                End If

            End If

            ' With a last run at 10:00 and 30 minutes, no run starts before 10:30; afterwards
            ' ExecuteBackupFile has written a new SETTINGLASTEXE, which DisplayPianificazione uses
            ' to show the next time.
            mDateExe = mDateExe.AddMinutes(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGMINUTES").Valore)

            'tempo attuale >= tempo LastDateExe + valore in minuti 
            If DateTime.Now >= mDateExe Then

                ' Check Path Custom. 
                ExecuteBackupFile(TxtPathDb, TxtDestinationPath, CBool(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGWEBLOCAL").Valore), mVerifyDB, CBool(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGONLYLOCAL").Valore))

                ' Display Next Time in GroupFrame Backup of Next Backup. 
                DisplayPianificazione(CDate(INIParLoc.GetGruppoByName("[SETTING]").GetChiaveByNome("SETTINGLASTEXE").Valore))

            End If

        End If

    End Sub

    Private Sub TimerProcess_Tick(sender As Object, e As EventArgs) Handles TimerProcess.Tick

        ' ControlMainProcess is called on every tick while ChkVerExe is checked, and IsFirstStart
        ' is cleared first.
        If ChkVerExe.CheckState = CheckState.Checked Then
            IsFirstStart = False
            ControlMainProcess()
        End If


    End Sub

    Private Sub TimerWebService_Tick(sender As Object, e As EventArgs) Handles TimerWebService.Tick

        ' SQL Server passes the database name and Access the file name; UpdateWebService adds
        ' ".mdb" when it is missing.
        SincronizeWithWebService(IIf(DBCls.connType = TipiDB._MsSql, DBCls.SQLDBName, Path.GetFileName(TxtPathDb.Text.Trim)), TxtDestinationPath.Text)

        ' Stopping after the call makes the ten-second timer a one-shot per upload.
        TimerWebService.Stop()
        LblWaiting.Visible = False

    End Sub

    ''' <summary>
    ''' Method that shows balloon tip when user clicks the Label.
    ''' </summary>
    Private Sub LblLastBackupFile_Click(sender As Object, e As EventArgs) Handles LblLastBackupFile.Click

        ' Click and hover both show the full file name as a balloon, since the label may be too
        ' short for it.
        ToolTipLastFileBackup.IsBalloon = True
        ToolTipLastFileBackup.Show(LblLastBackupFile.Text, LblLastBackupFile)

    End Sub

    ''' <summary>
    ''' Method that shows balloon tip when user moves the cursor 
    ''' over the Label.
    ''' </summary>
    Private Sub LblLastBackupFile_MouseHover(sender As Object, e As EventArgs) Handles LblLastBackupFile.MouseHover

        ToolTipLastFileBackup.IsBalloon = True
        ToolTipLastFileBackup.Show(LblLastBackupFile.Text, LblLastBackupFile)

    End Sub

    Private Sub BtnLog_Click(sender As Object, e As EventArgs) Handles BtnLog.Click

        ' Controls exist file log backup
        If File.Exists(TxtDestinationPath.Text & "\LogBkp.cnf") Then

            ' Opens LogBkp.cnf from the destination folder in Notepad, maximized; nothing happens
            ' when the file does not exist.
            Dim notepadpad As New Process
            With notepadpad.StartInfo
                .Arguments = TxtDestinationPath.Text & "\LogBkp.cnf"
                .UseShellExecute = True
                .WindowStyle = ProcessWindowStyle.Maximized
                .WorkingDirectory = Environment.SystemDirectory 'Windows System Folder
                .FileName = "Notepad.exe"
            End With
            notepadpad.Start()
            ' Close and Dispose release only this Process object; Notepad stays open.
            notepadpad.Close()
            notepadpad.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Nascondi nella tray bar (Stay in Backgroud Mode). 
    ''' </summary>
    Private Sub BtnNascondi_Click(sender As Object, e As EventArgs) Handles BtnNascondi.Click

        ' Setting Minimized raises Resize and SizeChanged, which hide the form to the tray.
        Me.WindowState = FormWindowState.Minimized

    End Sub

    ''' <summary>
    ''' Show and Activate bring the hidden form back from the tray (setting Normal raises no
    ''' SizeChanged for a hidden form) and the tray icon is hidden.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick

        ' Ripristina 
        Me.WindowState = FormWindowState.Normal

        ' Show TaskBar
        Me.ShowInTaskbar = True
        Me.Show()
        Me.Activate()

        Me.StartPosition = FormStartPosition.CenterScreen

        With (NotifyIcon1)

            .Visible = False

        End With

    End Sub

    ''' <summary>
    ''' Same restore as a double-click on the tray icon; SincronizeWithWebService also calls it to
    ''' show the form after a web service error.
    ''' </summary>
    Private Sub mnuOpen_Click(sender As Object, e As EventArgs) Handles mnuOpen.Click

        ' Ripristina 
        Me.WindowState = FormWindowState.Normal

        ' Show TaskBar
        Me.ShowInTaskbar = True
        Me.Show()
        Me.Activate()

        Me.StartPosition = FormStartPosition.CenterScreen

        With (NotifyIcon1)

            .Visible = False

        End With

    End Sub

    Private Sub mnuClose_Click(sender As Object, e As EventArgs) Handles mnuClose.Click

        ' Same close flags as the exit button, so the confirmation dialog is shown.
        IsFirstStart = False
        isManualClose = True

        ' Exit from Back-up Controls. 
        Me.Close()

    End Sub

    ''' <summary>
    ''' Open From Main Menu "Parameters Settings...". 
    ''' </summary>
    Private Sub ImpostazioniToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImpostazioniToolStripMenuItem.Click

        ' FrmParametri needs the database file name, so the dialog does not open while TxtPathDb
        ' is empty.
        If TxtPathDb.Text.Trim.Length = 0 Then
            MessageBox.Show("Nome Database non impostato!", "Avviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim formParametri As New FrmParametri(Path.GetFileName(TxtPathDb.Text.Trim))

        If (formParametri.ShowDialog) = System.Windows.Forms.DialogResult.OK Then
            ' On OK the configuration is loaded again with ctrlPrimoExe True, so ChkVerExe is
            ' evaluated again from VEREXE.
            LoadDefaultParGen(True)
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Uploads a fixed local file to a fixed FTP target with fixed credentials, showing the
        ' progress UI with a 500 ms timeout and throwing if the user cancels.
        My.Computer.Network.UploadFile("G:\Progetti VBNet\FIRSTBackupMsAccess\FirstBackup\bin\Primo\Backup\PRIMO_NS_MASTER_20131127_17.56.59.mdbkp", New Uri("ftp.ftphosting.it/PROVA_UPLOADFILE.mdbkp"), "<FTP_USER>", "<FTP_PASSWORD>", True, 500, FileIO.UICancelOption.ThrowException)


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim nomeDbDaTrasferire = Me.TxtPathDb.Text
        Dim nomePercDestinazione = Me.TxtDestinationPath.Text.Trim

        ' Runs the standard unlock with the local-only flag from My.Settings and then deletes the
        ' returned path, which on success is the temp copy.
        Dim localDb = VerifyDbWithCancel(nomeDbDaTrasferire, nomePercDestinazione, My.Settings.SettingOnlyLocal, DBCls.connType,
                            pathDbStampe)

        My.Computer.FileSystem.DeleteFile(localDb)


    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' Rewrites ParLoc.cnf with test values: 5 copies, a 1-minute schedule and last run now, so
        ' Timer1_Tick starts a backup about one minute later; web off, local only on.
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "ApplicationVersion", "1.3.0")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGCOPIES", "5")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGMINUTES", "1")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGPLAN", "True")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTEXE", Date.Parse(DateTime.Now))

        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGLASTBACKUPFILE", "")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGFTPUSER", "")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGFTPPSW", "")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGWEBLOCAL", "0")
        INIParLoc.INIWrite(myParLocConfig, "SETTING", "SETTINGONLYLOCAL", "1")

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

        ' Transfers the STARTCONTI rows whose ANFLOBSO is 'NO' from the local SQL database to the
        ' remote one; the result is kept in v.
        Dim v As Boolean = DBCls.RemoteTransferTable(DBCls.SQLServerName, DBCls.SQLDBName, DBCls.SQLPSWDB, "STARTCONTI", DBCls.SQLServerNameRemoto,
                                      DBCls.SQLDBNameRemoto, DBCls.SQLPSWDBRemoto, " [ANFLOBSO]='NO'")

    End Sub


#End Region

End Class
