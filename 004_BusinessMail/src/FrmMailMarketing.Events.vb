' Event handlers for the mailing form. Load reads the ParGen INI file, opens either a local
' database or SQL Server, and fetches the stored credentials for the last used company into
' clsData.accessMailUp. It also builds the customer grid with its select-all header boxes and the
' special filters. The first Activated event, which WinForms raises after Load, reads those
' credentials to override the API endpoints from app settings, log on, load lists and templates,
' and fetch the console link. Menu buttons switch between three stacked panels, the preview
' buttons render a template and substitute custom fields, and the send button runs a four-step
' sequence that shows an ok or ko picture for each step. Remote calls share mailUpInstance, which
' is reset to APIClient before use, and globalIdList, the selected list id.
Imports System.IO.File
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Configuration
Imports BusinessMail.MailUp

Partial Public Class FrmMailMarketing
    Inherits Form


#Region "--- FORM ---"


    ''' <summary>
    ''' Activated fires every time the form regains focus, so the isStart guard limits the setup to
    ''' the first activation. isStart is set before any remote call, so a failure part way through
    ''' is not retried on the next activation.
    ''' </summary>
    Private Sub FrmMailMarketing_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            If Not isStart Then
                ' The label is shown and the form repainted before the blocking calls below, so
                ' the user sees it while they run. The line after the outer Try hides it again
                ' whatever the outcome.
                LblLoadDefaultParameters.Visible = True
                Me.Refresh()

                isStart = True

                ' Each endpoint keeps its APIClient default unless the matching appSettings key is
                ' present.
                If ConfigurationManager.AppSettings("MailUpConsoleEndpoint") IsNot Nothing Then APIClient.ConsoleEndpoint = ConfigurationManager.AppSettings("MailUpConsoleEndpoint")
                If ConfigurationManager.AppSettings("MailUpStatisticsEndpoint") IsNot Nothing Then APIClient.MailstatisticsEndpoint = ConfigurationManager.AppSettings("MailUpStatisticsEndpoint")
                If ConfigurationManager.AppSettings("MailUpLogon") IsNot Nothing Then APIClient.LogonEndpoint = ConfigurationManager.AppSettings("MailUpLogon")
                If ConfigurationManager.AppSettings("MailUpAuthorization") IsNot Nothing Then APIClient.AuthorizationEndpoint = ConfigurationManager.AppSettings("MailUpAuthorization")
                If ConfigurationManager.AppSettings("MailUpToken") IsNot Nothing Then APIClient.TokenEndpoint = ConfigurationManager.AppSettings("MailUpToken")

                ' Index 0 holds the user name and index 1 the password; both are copied into the
                ' sign-in boxes when they are not empty.
                If clsData.accessMailUp IsNot Nothing Then
                    If clsData.accessMailUp(0).Length > 0 Then TxtUser.Text = clsData.accessMailUp(0).ToString
                    If clsData.accessMailUp(1).Length > 0 Then TxtPassword.Text = clsData.accessMailUp(1).ToString

                    ' Log on and load lists only when both trimmed values are non-empty; the And
                    ' evaluates both sides.
                    If clsData.accessMailUp(0).ToString().Trim().Length > 0 And clsData.accessMailUp(1).ToString().Trim().Length > 0 Then
                        _tokenConsole = LogOnMailUp(clsData.accessMailUp(0).ToString().Trim(), clsData.accessMailUp(1).ToString().Trim())
                        LoadAllLists(CmbListNews)
                        ' Setting SelectedIndex to 0 on an empty combo throws
                        ' ArgumentOutOfRangeException, which lands in the outer Catch with the
                        ' "Activate" caption.
                        CmbListNews.SelectedIndex = 0
                        globalIdList = CmbListNews.SelectedValue
                        ' The list chooser is shown only when there is more than one list; with a
                        ' single list it is selected silently.
                        If CmbListNews.Items.Count > 1 Then
                            LblListNews.Visible = True
                            CmbListNews.Visible = True
                        Else
                            LblListNews.Visible = False
                            CmbListNews.Visible = False
                        End If

                        ' Templates are loaded only for a positive list id.
                        If globalIdList > 0 Then
                            LoadTemplate(CmbTemplate, globalIdList)
                        End If

                        Dim connConsole As String = ""
                        Dim serviceResponse As String = ""
                        Dim TokenList As New Dictionary(Of String, Object)

                        connConsole = mailUpInstance.SingleSignOn
                        ' A missing single sign-on address is passed to CallMethod as an empty
                        ' string.
                        If connConsole Is Nothing Then connConsole = ""
                        serviceResponse = mailUpInstance.CallMethod(connConsole, "POST", Nothing, ContentType.Json)

                        'Deserialize into our type
                        TokenList = New JavaScriptSerializer().DeserializeObject(serviceResponse)
                        ' Only the "Link" entry is read. JavaScriptSerializer yields its value as
                        ' a nested dictionary, and that dictionary's "href" becomes urlConsole.
                        For Each entry In TokenList
                            If entry.Key = "Link" Then
                                urlConsole = entry.Value("href").ToString
                            End If
                        Next
                    End If

                    ' This inner Try gives logon failures a "Configurazione" message.
                    ' MailUpException is caught before the general case so its text is prefixed
                    ' with the configuration hint. With either value empty, the user is told the
                    ' parameters are missing.
                    Try
                        If clsData.accessMailUp(0).ToString.Length > 0 And clsData.accessMailUp(1).ToString.Length > 0 Then
                            LblToken.Text = LogOnMailUp(clsData.accessMailUp(0).ToString().Trim(), clsData.accessMailUp(1).ToString().Trim())
                        Else
                            MessageBox.Show("Parametri di accesso NON configurati in ''DatiAzienda''!", "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    Catch mue As MailUp.MailUpException
                        MessageBox.Show("Parametri di accesso non configurati correttamente!" & Environment.NewLine & mue.Message.ToString, "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message.ToString, "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, "Activate", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        LblLoadDefaultParameters.Visible = False
    End Sub

    ''' <summary>
    ''' Everything here depends on the ParGen file; without it only a message is shown and the grids
    ''' stay unformatted.
    ''' </summary>
    Private Sub FrmMailMarketing_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If System.IO.File.Exists(Program.myParGenConfig) = True Then
            INI = New clsFileIni(Program.myParGenConfig)
            INI.Carica()
            Dim mPathLocalDb As String = ""

            ' INI groups are looked up by name with their brackets, for example "[CONN_SQL]". Each
            ' key's Valore is its text.
            lastAzienda = INI.GetGruppoByName("[Azienda]").GetChiaveByNome("CODICE_ULTIMA_USATA").Valore
            TypeDBConn = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("TYPE").Valore

            ' TYPE "0" selects a local database file given by PATH_DB, and TYPE "1" selects SQL
            ' Server with server, database and password keys; only these two values are handled.
            If TypeDBConn = "0" Then
                mPathLocalDb = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("PATH_DB").Valore
                nomeFileDatabaseLocale = IO.Path.GetFileNameWithoutExtension(mPathLocalDb)
                loginMailUp = New clsData(mPathLocalDb)
                clsData.accessMailUp = clsData.UserMailUp(loginMailUp.m_ConnectionLocal, lastAzienda)
            ElseIf TypeDBConn = "1" Then
                mServer = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("NAME_SERVER").Valore
                mDbName = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("NAME_DB_GEN").Valore
                mPs = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("PASSWORD_SA").Valore
                loginMailUp = New clsData(mServer, mDbName, mPs)
                clsData.accessMailUp = clsData.UserMailUp_SQL(loginMailUp.m_ConnectionLocalSQL, lastAzienda)
            End If

            ' The title shows the local database path; in SQL mode mPathLocalDb stays "" so the
            ' parentheses are empty.
            Me.Text = "Business Mail Pro    (" & mPathLocalDb.ToString & ")"

            HeaderCheckBox = New CheckBox
            HeaderCheckBox.Name = "SelectAll"
            ' The header checkbox is handed to FormattaGriglia together with the grid.
            loginMailUp.FormattaGriglia(DGVCustomer, lastAzienda, HeaderCheckBox, "", TypeDBConn)

            Dim listaFiltri As String = ""
            If TypeDBConn = "0" Then
                ' LoadSpecialFilter fills the combo and returns a string. When that string is
                ' non-empty it becomes the selected value, the filter tab is brought forward and
                ' its rows are loaded.
                listaFiltri = LoadSpecialFilter(CmbFiltriSpeciali, loginMailUp.m_ConnectionLocal, lastAzienda)
            Else
                listaFiltri = LoadSpecialFilter_SQL(CmbFiltriSpeciali, loginMailUp.m_ConnectionLocalSQL, lastAzienda)
            End If

            HeaderCheckBoxFilter = New CheckBox
            HeaderCheckBoxFilter.Name = "SelectAllFilter"

            If listaFiltri.Length > 0 Then
                CmbFiltriSpeciali.SelectedValue = listaFiltri
                TabControl1.SelectedTab = TabFiltri
                LoadItemSpecialFilter()
            End If

            ' Both header boxes share the same three handlers. The handlers tell them apart by
            ' whether the name contains "Filter", which only "SelectAllFilter" does.
            AddHandler HeaderCheckBox.KeyUp, AddressOf HeaderCheckBox_KeyUp
            AddHandler HeaderCheckBox.MouseClick, AddressOf HeaderCheckBox_MouseClick
            AddHandler HeaderCheckBox.Click, AddressOf HeaderCheckBox_Click
            AddHandler HeaderCheckBoxFilter.KeyUp, AddressOf HeaderCheckBox_KeyUp
            AddHandler HeaderCheckBoxFilter.MouseClick, AddressOf HeaderCheckBox_MouseClick
            AddHandler HeaderCheckBoxFilter.Click, AddressOf HeaderCheckBox_Click
            AddHandler DGVCustomer.CellValueChanged, AddressOf DGVCustomer_CellValueChanged
            AddHandler DGVCustomer.CurrentCellDirtyStateChanged, AddressOf DGVCustomer_CurrentCellDirtyStateChanged
            ' The filter grid reuses the customer grid's cell handlers.
            AddHandler DGVFiltriSpeciali.CellValueChanged, AddressOf DGVCustomer_CellValueChanged
            AddHandler DGVFiltriSpeciali.CurrentCellDirtyStateChanged, AddressOf DGVCustomer_CurrentCellDirtyStateChanged
            ' Mono's grid never raises CurrentCellDirtyStateChanged: a click on a box reaches the same handler.
            AddHandler DGVCustomer.CellContentClick, AddressOf DGVCustomer_CurrentCellDirtyStateChanged
            AddHandler DGVFiltriSpeciali.CellContentClick, AddressOf DGVCustomer_CurrentCellDirtyStateChanged
            ' Mono's grid never raises CellContentDoubleClick: a double click on a free address reaches the same handler.
            AddHandler DGVSelectedMail.CellDoubleClick, AddressOf DGVSelectedMail_CellContentDoubleClick

            ToolTipAlert.SetToolTip(LblAlert, "ATTENZIONE! eMail con errori!")
            ToolTipAlert.SetToolTip(LblAlertFiltri, "ATTENZIONE! eMail con errori!")

            ' Both header boxes start checked and the counters start at the full row count,
            ' matching a grid whose rows begin selected.
            TotalCheckBoxes = DGVCustomer.RowCount
            TotalCheckedBoxes = DGVCustomer.RowCount
            HeaderCheckBox.CheckState = CheckState.Checked
            HeaderCheckBoxFilter.CheckState = CheckState.Checked

            ' The label shows the selected and unselected counts; the alert icon appears when at
            ' least one row is unselected.
            contaNONSelezionati = CheckBoxCount(DGVCustomer, 0, False)
            LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVCustomer, 0, True) & " - NON selezionati: " & contaNONSelezionati
            LblAlert.Visible = If(contaNONSelezionati > 0, True, False)

            loginMailUp.FormattaGrigliaFreeMail(DGVSelectedMail)
        Else
            MessageBox.Show("ParGen non trovato: " & Program.myParGenConfig.ToString)
        End If

        Me.Refresh()
        ' The embedded browser opens a login page once loading finishes.
        WBLinkFacebook.Navigate("https://www.facebook.com/login.php")
    End Sub


    ''' <summary>
    ''' Only the space key toggles a header box. The grid is chosen by the box's name, and the
    ''' cursor is restored whatever key was pressed.
    ''' </summary>
    Private Sub HeaderCheckBox_KeyUp(sender As Object, e As KeyEventArgs)
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()

        If e.KeyCode = Keys.Space Then
            Dim CurrentHeaderCheckBox As CheckBox = CType(sender, CheckBox)

            If Not CurrentHeaderCheckBox.Name.Contains("Filter") Then
                HeaderCheckBoxClick(DGVCustomer, CurrentHeaderCheckBox)
            Else
                HeaderCheckBoxClick(DGVFiltriSpeciali, CurrentHeaderCheckBox)
            End If
        End If
        Me.Cursor = Cursors.Arrow
    End Sub


    ''' <summary>
    ''' After the grid update, the counts and alert are recomputed only for the grid whose header
    ''' box was clicked. The customer and filter labels are kept separately.
    ''' </summary>
    Private Sub HeaderCheckBox_MouseClick(sender As Object, e As MouseEventArgs)
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()

        Dim CurrentHeaderCheckBox As CheckBox = CType(sender, CheckBox)

        If Not CurrentHeaderCheckBox.Name.Contains("Filter") Then
            HeaderCheckBoxClick(DGVCustomer, CurrentHeaderCheckBox)

            contaNONSelezionati = CheckBoxCount(DGVCustomer, 0, False)
            LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVCustomer, 0, True) & " - NON selezionati: " & contaNONSelezionati
            LblAlert.Visible = If(contaNONSelezionati > 0, True, False)
        Else
            HeaderCheckBoxClick(DGVFiltriSpeciali, CurrentHeaderCheckBox)

            contaNONSelezionati = CheckBoxCount(DGVFiltriSpeciali, 0, False)
            LblSelectFilter.Text = "Selezionati: " & CheckBoxCount(DGVFiltriSpeciali, 0, True) & " - NON selezionati: " & contaNONSelezionati
            LblAlertFiltri.Visible = If(contaNONSelezionati > 0, True, False)

        End If
        Me.Cursor = Cursors.Arrow
    End Sub


    Private Sub HeaderCheckBox_CheckedChanged(sender As Object, e As EventArgs)

    End Sub


    ''' <summary>
    ''' The header box must be hosted inside a DataGridView, because its Parent is cast to one to
    ''' find the grid to update.
    ''' </summary>
    Private Sub HeaderCheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim EmailValidator As New StringExtensionMethods
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()
        Dim MyHeaderCheckBox As CheckBox = CType(sender, CheckBox)
        Dim MyDataGridView As DataGridView = CType(MyHeaderCheckBox.Parent, DataGridView)

        ' The flag for the clicked grid stays True only while the loop writes ANSELECT cells, each
        ' of which raises CellValueChanged.
        If Not MyHeaderCheckBox.Name.Contains("Filter") Then
            isHeaderCheckBoxClicked = True
        Else
            isHeaderCheckBoxClickedFilter = True
        End If

        ' Rows whose trimmed AN_EMAIL passes EmailAddressChecker take the header's checked state;
        ' rows that fail are painted red.
        For Each row As DataGridViewRow In MyDataGridView.Rows
            If EmailValidator.EmailAddressChecker(row.Cells("AN_EMAIL").Value.ToString().Trim()) Then
                row.Cells.Item("ANSELECT").Value = MyHeaderCheckBox.Checked
            Else
                row.Cells.Item("ANSELECT").Value = Not MyHeaderCheckBox.Checked
                row.DefaultCellStyle.BackColor = Color.Red
            End If
        Next
        ' RefreshEdit makes a cell that is still in edit mode show the new value.
        MyDataGridView.RefreshEdit()

        If Not MyHeaderCheckBox.Name.Contains("Filter") Then
            isHeaderCheckBoxClicked = False
        Else
            isHeaderCheckBoxClickedFilter = False
        End If
        Me.Cursor = Cursors.Arrow
    End Sub


#End Region


#Region "--- PANNELLO SELEZIONA CLIENTI e LETTERA ---"


    ''' <summary>
    ''' The three menu buttons share this handler. A Stretch background marks the active button and
    ''' Tile an inactive one, so clicking the active button does nothing.
    ''' </summary>
    Private Sub BtnSelezioni_Click(sender As Object, e As EventArgs) Handles BtnMenuSelectCustomer.Click, BtnMenuWriteMail.Click, BtnMenuSendMail.Click
        Dim bTn As Button = CType(sender, Button)
        If bTn.BackgroundImageLayout <> ImageLayout.Stretch Then
            If bTn.BackgroundImageLayout = ImageLayout.Tile Then
                bTn.BackgroundImageLayout = ImageLayout.Stretch
                Dim SelectCase As Boolean = True

                ' Select Case True runs the first Case whose comparison holds, that is, the first
                ' name fragment found. For example, "BtnMenuWriteMail" lowered contains "write"
                ' but not "customer", so the write panel is shown.
                Select Case True
                    Case SelectCase = bTn.Name.ToLower.Contains("customer")
                        PanelSelectCustomer.Visible = True
                        PanelWriteMail.Visible = False
                        PanelSendMail.Visible = False

                    Case SelectCase = bTn.Name.ToLower.Contains("write")
                        PanelSelectCustomer.Visible = False
                        PanelWriteMail.Visible = True
                        PanelSendMail.Visible = False

                    Case SelectCase = bTn.Name.ToLower.Contains("send")
                        PanelSendMail.Visible = True
                        PanelSelectCustomer.Visible = False
                        PanelWriteMail.Visible = False

                        Dim templateName As String = "<... nessun Template selezionato ...>"
                        ' Custom fields only have a data source after a template preview, so the
                        ' send button is enabled only then, and the template name then comes from
                        ' the selected combo item.
                        If DGVCustomFields.DataSource IsNot Nothing Then
                            templateName = CmbTemplate.SelectedItem.Value.ToString
                            BtnSendMail.Enabled = True
                        Else
                            BtnSendMail.Enabled = False
                        End If

                        ' RiepilogoDatiMail returns three strings in a fixed order: recipient
                        ' count, destination mail and template name.
                        Dim Risultati As List(Of String) = RiepilogoDatiMail(TabControl1.SelectedIndex, DGVCustomer, DGVFiltriSpeciali, DGVSelectedMail, templateName)

                        LblNumeroDestinatari.Text = Risultati(0)                                                                   'NumeroDestinatari
                        LblNumeroMailDestinazione.Text = Risultati(1)                                                             'Mail Destinazione
                        LblNomeTemplate.Text = Risultati(2)       'Template
                End Select
            End If

            ' Every control in PanelMenu is cast to Button. All other buttons whose names contain
            ' "menu" are reset to Tile, which leaves only the clicked one marked as active.
            For Each menuBtn As Button In PanelMenu.Controls
                If menuBtn.Name <> bTn.Name And menuBtn.Name.ToLower.Contains("menu") Then
                    menuBtn.BackgroundImageLayout = ImageLayout.Tile
                End If
            Next

            PanelWriteMail.Location = PanelSelectCustomer.Location
            PanelSelectCustomer.Location = PanelWriteMail.Location
            PanelSendMail.Location = PanelSelectCustomer.Location

            ' The send and write panels take the customer panel's size so the three panels overlap
            ' exactly. The public link controls are hidden and cleared on every panel switch.
            PanelWriteMail.Size = PanelSelectCustomer.Size
            PanelSendMail.Size = PanelSelectCustomer.Size
            LblPublicLink.Visible = False
            TxtPublicLink.Visible = False
            TxtPublicLink.Text = ""
            BtnShareLink.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' This handler has no Handles clause, so it must be attached wherever the link is created. A
    ''' link with empty LinkData is ignored; otherwise its text is shown in a non-modal FrmError
    ''' window.
    ''' </summary>
    Private Sub LinkError_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        If e.Link.LinkData.ToString.Length = 0 Then Exit Sub

        Dim dest As LinkLabel = CType(sender, LinkLabel)
        dest.LinkVisited = True
        Dim MyFrm As New FrmError(e.Link.LinkData.ToString)
        MyFrm.StartPosition = FormStartPosition.CenterScreen
        MyFrm.Show()
    End Sub


    Private Sub BtnCreateNewGroup_Click(sender As Object, e As EventArgs) Handles BtnCreateNewGroup.Click
        CreateNewGroup()
    End Sub


#End Region


#Region "--- PANNELLO INVIO MAILING ---"


    Private Sub BtnSignIn_Click(sender As Object, e As EventArgs) Handles BtnSignIn.Click
        ' The string returned by LogOnMailUp is shown as the token.
        LblToken.Text = LogOnMailUp(TxtUser.Text.Trim(), TxtPassword.Text.Trim())
    End Sub


    ''' <summary>
    ''' Reloads the user's lists from the API into globalListNews; the templates are refreshed only
    ''' when a positive list id is selected.
    ''' </summary>
    Private Sub BtnEmailTemplate_Click(sender As Object, e As EventArgs) Handles BtnEmailTemplate.Click
        mailUpInstance = APIClient
        globalListNews = MailUpMethod.LoadUserList(mailUpInstance)
        If globalIdList > 0 Then
            LoadTemplate(CmbTemplate, globalIdList)
        End If
    End Sub


    Private Sub BtnPreviewTemplate_Click(sender As Object, e As EventArgs) Handles BtnPreviewTemplate.Click
        LoadingInProgress()

        mailUpInstance = APIClient

        Dim codeTemplate As String = ""
        If CmbTemplate.SelectedIndex >= 0 Then
            ' The untouched template HTML is kept in old_PreviewHtmlCode. Later substitutions
            ' start from it instead of the already substituted preview, so pressing update twice
            ' does not stack replacements.
            old_PreviewHtmlCode = ""
            codeTemplate = MailUpMethod.PreviewTemplate(mailUpInstance, globalIdList, Convert.ToInt32(CmbTemplate.SelectedValue))
            old_PreviewHtmlCode = codeTemplate
            Dim eName As String = ""
            eName = CmbTemplate.SelectedItem.ToString()
            ' An empty template leaves the previous preview on screen, but the custom fields are
            ' reloaded anyway.
            If codeTemplate.Length > 0 Then
                WBPreview.DocumentText = codeTemplate
                RTBPreview.Text = codeTemplate
            End If

            LoadCustomField(DGVCustomFields)
        End If
        LoadingComplete()
    End Sub


    Private Sub BtnLoadCustomField_Click(sender As Object, e As EventArgs) Handles BtnLoadCustomField.Click
        LoadCustomField(DGVCustomFields)
    End Sub


    ''' <summary>
    ''' Without loaded custom fields there is nothing to substitute. Otherwise the grid's values are
    ''' applied to the original template HTML, and the result replaces both the browser and the text
    ''' preview.
    ''' </summary>
    Private Sub BtnUpdatePreview_Click(sender As Object, e As EventArgs) Handles BtnUpdatePreview.Click
        If DGVCustomFields.DataSource Is Nothing Then Exit Sub

        Dim htmlCode As String = WBPreview.DocumentText
        Dim htmlCodeNew As String = ""
        htmlCodeNew = ReplaceStringHtml(old_PreviewHtmlCode, DGVCustomFields.DataSource)
        WBPreview.DocumentText = htmlCodeNew
        RTBPreview.Text = htmlCodeNew
    End Sub


    Private Sub BtnSendMail_Click(sender As Object, e As EventArgs) Handles BtnSendMail.Click
        LblPublicLink.Visible = False
        TxtPublicLink.Visible = False
        TxtPublicLink.Text = ""

        ' An empty or blank subject stops the send before any remote call.
        If TxtSubjectMail.Text.Trim.Length = 0 Then
            MessageBox.Show("OGGETTO MAIL non compilato.", "Mail Marketing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        startSendMailProcess = True
        Dim ListBottoni As New List(Of Button)
        ListBottoni.Add(BtnMenuClose) : ListBottoni.Add(BtnMenuSelectCustomer)
        ListBottoni.Add(BtnMenuSendMail) : ListBottoni.Add(BtnMenuWriteMail)
        ListBottoni.Add(BtnSendMail) : ListBottoni.Add(BtnMenuConsole)
        ListBottoni.Add(BtnShareLink)

        ' The listed buttons are disabled for the whole sequence. Every exit path calls
        ' EnableDisableButton again with startSendMailProcess False so they come back.
        EnableDisableButton(startSendMailProcess, ListBottoni)
        DisposePictureLabel(GroupBoxResultInvio)                                                        'RESET PictureBox se esiste (simulazione richiesta)

        Me.Cursor = Cursors.WaitCursor
        ' The step label in bold marks the step in progress; it returns to regular once its
        ' picture is added.
        LblPassaggio1.Font = New Font(LblPassaggio1.Font, FontStyle.Bold)
        Me.Refresh()

        Dim ListOut As New List(Of String)
        mailUpInstance = APIClient

        Dim KOmsg As String = ""
        '1step
        If isSelectCustomer(DGVFiltriSpeciali, DGVCustomer, DGVSelectedMail) = False Then
            KOmsg = "Nessun nominativo e mail valida selezionati."
            AddOK_KOPicture(GroupBoxResultInvio, "ko", PictureOK, LinkDetail, 1, LblPassaggio1, KOmsg)
            startSendMailProcess = False : EnableDisableButton(startSendMailProcess, ListBottoni) : Me.Cursor = Cursors.Arrow
            Exit Sub
        Else
            AddOK_KOPicture(GroupBoxResultInvio, "ok", PictureOK, LinkDetail, 1, LblPassaggio1, KOmsg)
            LblPassaggio1.Font = New Font(LblPassaggio1.Font, FontStyle.Regular)
            LblPassaggio2.Font = New Font(LblPassaggio2.Font, FontStyle.Bold)
            Me.Refresh()
            ' The sent HTML is whatever the preview currently shows, including any field
            ' substitutions. The "&sect;|" and "|&sect;" delimiters are removed, keeping the text
            ' between them.
            ' Mono has no browser engine here, so DocumentText reads back "": RTBPreview then holds the
            ' same HTML, set with the preview.
            Dim HtmlMytext As String = If(WBPreview.DocumentText.Length > 0, WBPreview.DocumentText, RTBPreview.Text)
            HtmlMytext = HtmlMytext.Replace("&sect;|", "")
            HtmlMytext = HtmlMytext.Replace("|&sect;", "")
            Dim TabName As String = TabControl1.SelectedTab.Text

            '2step
            KOmsg = CreateNewGroup()
            ' Group creation counts as failed only when its message is non-empty and contains
            ' "error" in any case. For example, "Error: group exists" is ko, while "" is ok.
            If KOmsg.Length > 0 And KOmsg.ToLower.Contains("error") Then
                AddOK_KOPicture(GroupBoxResultInvio, "ko", PictureOK, LinkDetail, 2, LblPassaggio2, KOmsg)
            Else
                AddOK_KOPicture(GroupBoxResultInvio, "ok", PictureOK, LinkDetail, 2, LblPassaggio2, KOmsg)
            End If
            LblPassaggio2.Font = New Font(LblPassaggio2.Font, FontStyle.Regular)
            LblPassaggio3.Font = New Font(LblPassaggio3.Font, FontStyle.Bold)
            LblPassaggio4.Font = New Font(LblPassaggio4.Font, FontStyle.Bold)
            Me.Refresh()

            '3step and 4step
            ListOut = MailUpMethod.CreateNewMail(mailUpInstance, globalIdList, CmbTemplate.SelectedValue, CmbGroups.SelectedValue, TxtSubjectMail.Text, HtmlMytext, CmbTemplate.SelectedItem.Value.ToString, TabName)

            For idx As Integer = 0 To ListOut.Count
                Select Case idx
                    Case 0
                        If ListOut(idx).Contains("ok") Then
                            AddOK_KOPicture(GroupBoxResultInvio, "ok", PictureOK, LinkDetail, idx + 3, LblPassaggio3, KOmsg)
                        Else
                            AddOK_KOPicture(GroupBoxResultInvio, "ko", PictureOK, LinkDetail, idx + 3, LblPassaggio3, KOmsg)
                        End If

                    Case 1
                        If ListOut(idx).Contains("ok") Then
                            AddOK_KOPicture(GroupBoxResultInvio, "ok", PictureOK, LinkDetail, idx + 3, LblPassaggio4, KOmsg)
                        Else
                            AddOK_KOPicture(GroupBoxResultInvio, "ko", PictureOK, LinkDetail, idx + 3, LblPassaggio4, KOmsg)
                        End If

                    Case 3
                        Dim position = clsData.accessMailUp(2).IndexOf("/console")
                        Dim link As String = clsData.accessMailUp(2).Substring(0, position)
                        TxtPublicLink.Text = link & "/frontend/nl_preview_window.aspx?idNL=" & ListOut(idx).ToString
                        LblPublicLink.Visible = False
                        TxtPublicLink.Visible = False
                        TxtPublicLink.Text = ""
                        BtnShareLink.Visible = False
                End Select
                LblPassaggio3.Font = New Font(LblPassaggio3.Font, FontStyle.Regular)
                LblPassaggio4.Font = New Font(LblPassaggio4.Font, FontStyle.Regular)
            Next
        End If
        Me.Refresh()

        startSendMailProcess = False
        EnableDisableButton(startSendMailProcess, ListBottoni)
        Me.Refresh()
        Me.Cursor = Cursors.Arrow
    End Sub


#End Region


#Region "--- PANNELLO GESTIONE LISTE MAIL ---"


    ''' <summary>
    ''' Closing here raises the form's normal closing events.
    ''' </summary>
    Private Sub BtnMenuClose_Click(sender As Object, e As EventArgs) Handles BtnMenuClose.Click
        Close()
    End Sub


#End Region


#Region "--- PANNELLO - Gruppi - Filtro Speciale ---"


    Private Sub CmbGroups_Click(sender As Object, e As EventArgs) Handles CmbGroups.Click

    End Sub


    ''' <summary>
    ''' The chosen group's recipients come back keyed by integer id. The list box binds the pairs,
    ''' showing Value and returning Key as its value.
    ''' </summary>
    Private Sub CmbGroups_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CmbGroups.SelectionChangeCommitted
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()
        mailUpInstance = APIClient

        Dim listaCliente As New Dictionary(Of Integer, String)()
        If CmbGroups.SelectedIndex >= 0 Then
            Dim idGroup As Integer = CmbGroups.SelectedValue
            listaCliente = MailUpMethod.LoadRecipientGroup(mailUpInstance, idGroup)
            LstBoxMailGroup.DataSource = listaCliente.ToList()
            LstBoxMailGroup.DisplayMember = "Value"
            LstBoxMailGroup.ValueMember = "Key"
        End If
        Me.Cursor = Cursors.Arrow
    End Sub


    Private Sub LstBoxMailGroup_ItemCheck(sender As Object, e As ItemCheckEventArgs)
        ' Item 0 works as a select-all. During ItemCheck the new state exists only in e.NewValue,
        ' so that value is copied to every other item. Those items fire ItemCheck with a non-zero
        ' index, so the copying does not recurse.
        If e.Index = 0 Then
            ' Get the check state of the top checkbox item.
            Dim NewCheckValue As CheckState = e.NewValue

            ' Loop through all remaining ites and apply the check state of the top item.
            For i As Integer = 1 To LstBoxMailGroup.Items.Count - 1
                LstBoxMailGroup.SetItemCheckState(i, NewCheckValue)
            Next
        End If
    End Sub


    Private Sub CmbFiltriSpeciali_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CmbFiltriSpeciali.SelectionChangeCommitted
        LoadItemSpecialFilter()
    End Sub


    ''' <summary>
    ''' A blank entry is ignored. A valid address is appended to the free-mail grid and the warning
    ''' hidden; an invalid one shows the warning and returns focus to the box.
    ''' </summary>
    Private Sub BtnAddMail_Click(sender As Object, e As EventArgs) Handles BtnAddMail.Click
        Dim EmailValidator As New StringExtensionMethods
        Dim rowFree As String = ""

        If String.IsNullOrEmpty(TxtMailLibero.Text.Trim()) = True Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(TxtMailLibero.Text.Trim()) = True OrElse EmailValidator.EmailAddressChecker(TxtMailLibero.Text.Trim()) Then
            AddFreeMailInGrid(DGVSelectedMail, TxtNomeLibero, TxtMailLibero, False)
            LblWarningMail.Visible = False
        Else
            LblWarningMail.Visible = True
            TxtMailLibero.Focus()
        End If
    End Sub


    Private Sub BtnImpostazioni_Click(sender As Object, e As EventArgs) Handles BtnImpostazioni.Click
        ' Each click toggles the settings panel.
        PanelImpostazioni.Visible = Not PanelImpostazioni.Visible
    End Sub


    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Dim rowCount As Integer = TabControl1.SelectedIndex
    End Sub


#End Region

End Class
