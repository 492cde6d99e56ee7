Imports System.Web.Script.Serialization
Imports BusinessMail

' The jobs of the mail-marketing window, run through FrmMailMarketing on a Primo root and a MailUp
' stand-in of the test's own.
<Collection("BusinessMail")>
Public Class FrmMailMarketingTests

    ''' <summary>
    ''' Reads each row's ANSELECT cell as a Boolean, in grid order, so assertions can compare the
    ''' whole set of ticks at once.
    ''' </summary>
    Private Shared Function Ticked(grid As DataGridView) As List(Of Boolean)
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CBool(r.Cells("ANSELECT").Value)).ToList()
    End Function

    <Fact>
    Public Sub LoadRecipients_CustomersWithAddress_InvalidOnesRedAndReadOnly()
        Using root As New MailRoot()
            Dim form = root.Open()
            Dim grid = form.DGVCustomer
            ' customers only (no supplier), with an '@' in the address, by name
            Assert.Equal({"Alfa Srl", "Beta Spa", "Conti Laura", "Delta Snc"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ANDESCRI").Value)).ToArray())
            ' Delta Snc's address "delta@servizi" has an '@' but no dot after it; it is listed but
            ' left unticked, unlike the three with a full domain.
            Assert.Equal({True, True, True, False}, Ticked(grid))
            Assert.Equal(Color.Red, grid.Rows(3).DefaultCellStyle.BackColor)
            Assert.True(grid.Rows(3).ReadOnly)
            ' The counts cover only the four listed rows: Eco Sas and the supplier never reach the
            ' grid.
            Assert.Equal("Selezionati: 3 - NON selezionati: 1", form.LblSelect.Text)
            ' Messages is filled by MailRoot's timer as it closes message boxes, so loading must
            ' raise none.
            Assert.Empty(root.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SpecialFilter_OnlyFiltersValidToday_ChoiceLoadsItsRows()
        Using root As New MailRoot()
            Dim form = root.Open()
            ' Of the two filters in STARTFILSPE_CLI, OLD ended on 2001-12-31, so only MILANO is
            ' offered.
            Assert.Equal(1, form.CmbFiltriSpeciali.Items.Count)
            Assert.Equal(-1, form.CmbFiltriSpeciali.SelectedIndex)
            form.CmbFiltriSpeciali.SelectedIndex = 0
            Assert.Equal("(MILANO) Clienti di Milano", form.CmbFiltriSpeciali.Text)
            ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, which
            ' WinForms raises only for a user's choice, so the handler is run directly.
            root.Handle("CmbFiltriSpeciali_SelectionChangeCommitted", form.CmbFiltriSpeciali)
            Dim grid = form.DGVFiltriSpeciali
            ' The filter's own SQL picks customers in Milano by name; Beta (Torino) and the
            ' supplier drop out, while Eco Sas stays despite its empty address.
            Assert.Equal({"Alfa Srl", "Conti Laura", "Delta Snc", "Eco Sas"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ANDESCRI").Value)).ToArray())
            ' Delta's invalid address and Eco's empty one are both left unticked.
            Assert.Equal({True, True, False, False}, Ticked(grid))
            Assert.Equal("Selezionati: 2 - NON selezionati: 2", form.LblSelectFilter.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Selection_HeaderTicksAllOrNone_InvalidNeverTicked_RowClickClearsHeader()
        Using root As New MailRoot()
            Dim form = root.Open()
            Dim grid = form.DGVCustomer
            ' Single also checks that the grid holds exactly one header box.
            Dim header = grid.Controls.OfType(Of CheckBox).Single()
            ' The handler is run directly, so Checked is first set to the state a click would
            ' leave.
            header.Checked = False
            root.Handle("HeaderCheckBox_MouseClick", header, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Assert.Equal({False, False, False, False}, Ticked(grid))
            Assert.Equal("Selezionati: 0 - NON selezionati: 4", form.LblSelect.Text)
            header.Checked = True
            root.Handle("HeaderCheckBox_MouseClick", header, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            ' Ticking everything still skips row 3, Delta, because of its invalid address.
            Assert.Equal({True, True, True, False}, Ticked(grid))

            ' a click on one row's box, as the grid's mouse handling passes it on
            grid.CurrentCell = grid.Rows(1).Cells("ANSELECT")
            ' OnCellContentClick is protected; reflection raises CellContentClick for column 0,
            ' row 1 (Beta) as a real click would.
            GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(grid, {New DataGridViewCellEventArgs(0, 1)})
            ' DoEvents lets any work posted by the handler run before the checks.
            Application.DoEvents()
            Assert.Equal({True, False, True, False}, Ticked(grid))
            Assert.False(header.Checked)
            Assert.Equal("Selezionati: 2 - NON selezionati: 2", form.LblSelect.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FreeAddresses_InvalidRefused_AddEditDelete()
        Using root As New MailRoot()
            Dim form = root.Open()
            form.TabControl1.SelectedTab = form.TabPageElenco
            Dim grid = form.DGVSelectedMail
            ' "gino@nowhere" lacks a dotted domain, like Delta's address, so it is expected to be
            ' refused.
            form.TxtNomeLibero.Text = "Gino" : form.TxtMailLibero.Text = "gino@nowhere"
            root.Handle("BtnAddMail_Click")
            Assert.True(form.LblWarningMail.Visible)
            Assert.Equal(0, grid.RowCount)
            form.TxtMailLibero.Text = "gino@example.com"
            root.Handle("BtnAddMail_Click")
            form.TxtNomeLibero.Text = "Pia" : form.TxtMailLibero.Text = "pia@example.com"
            root.Handle("BtnAddMail_Click")
            Assert.False(form.LblWarningMail.Visible)
            ' A successful add empties the address box, ready for the next entry.
            Assert.Equal("", form.TxtMailLibero.Text)

            ' a double click on the first row, as the grid's mouse handling passes it on
            GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(grid, {New DataGridViewCellEventArgs(0, 0)})
            ' A double click loads that row's address back into the box for editing.
            Assert.Equal("gino@example.com", form.TxtMailLibero.Text)
            form.TxtMailLibero.Text = "gino.rossi@example.com"
            ' After the edit, this add updates row 0 in place: two rows remain, so deleting row 1
            ' (Pia) below leaves one.
            root.Handle("BtnAddMail_Click")
            ' Column 2 is the delete cell; its handler is run with column 2, row 1.
            root.Handle("DGVSelectedMail_CellContentClick", grid, New DataGridViewCellEventArgs(2, 1))
            Assert.Equal(1, grid.RowCount)
            ' The DataGridView indexer takes the column first, so grid(1, 0) is row 0's address.
            Assert.Equal({"Gino", "gino.rossi@example.com"}, {grid(0, 0).Value, grid(1, 0).Value})
        End Using
    End Sub

    ''' <summary>Chooses the first template of the first list, previews it and fills its fields.</summary>
    Private Shared Sub PreviewAndFill(root As MailRoot, ParamArray texts As String())
        root.Form.CmbTemplate.SelectedIndex = 0
        root.Handle("BtnPreviewTemplate_Click")
        ' Column 1 of the fields table holds each placeholder's label and column 2 the text typed
        ' for it (see the Titolo check below).
        Dim fields = CType(root.Form.DGVCustomFields.DataSource, DataTable)
        For i = 0 To texts.Length - 1
            ' Texts go to rows in order; passing more texts than there are fields throws
            ' IndexOutOfRangeException.
            fields.Rows(i)(2) = texts(i)
        Next
        root.Handle("BtnUpdatePreview_Click")
    End Sub

    <Fact>
    Public Sub ListsAndTemplates_PreviewListsPlaceholders_UpdateFillsThem()
        Using root As New MailRoot()
            Dim form = root.Open()
            ' The logon done at the first activation shows the token after the "Token: " prefix.
            Assert.Equal("Token: ", form.LblToken.Text.Substring(0, 7))
            ' The handler is shared by the menu buttons and takes its action from the sender.
            root.Handle("BtnSelezioni_Click", form.BtnMenuWriteMail)
            Assert.Equal({"Clienti Studio Start", "Newsletter pazienti"}, form.CmbListNews.Items.Cast(Of KeyValuePair(Of Integer, String)).Select(Function(i) i.Value).ToArray())
            Assert.True(form.CmbListNews.Visible)
            ' only the templates ("#|" subjects) of the chosen list
            Assert.Equal({"#|Comunicazione ai clienti", "#|Auguri di fine anno"}, form.CmbTemplate.Items.Cast(Of KeyValuePair(Of Integer, String)).Select(Function(i) i.Value).ToArray())

            PreviewAndFill(root, "Chiusura", "Lo studio resta chiuso il 24.")
            Dim fields = CType(form.DGVCustomFields.DataSource, DataTable)
            Assert.Equal({"Titolo", "Testo della comunicazione"}, fields.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(1))).ToArray())
            Assert.Contains("<h2>Chiusura</h2>", form.RTBPreview.Text)
            Assert.Contains("<p>Lo studio resta chiuso il 24.</p>", form.RTBPreview.Text)
            ' Once every field is filled, no '§' is left in the preview.
            Assert.DoesNotContain("§", form.RTBPreview.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the vertical positions of the step marks joined by commas, then " ko:" and the
    ''' number of red detail links: four good steps give something like "10,40,70,100 ko:0". The
    ''' text after the first space is the ko part.
    ''' </summary>
    Private Shared Function Steps(root As MailRoot) As String
        ' a green (ok) or red (ko, with its detail link) mark per step
        Dim box = root.Form.GroupBoxResultInvio
        Return String.Join(",", box.Controls.OfType(Of PictureBox).Where(Function(p) p.Name = "picOK_KO").Select(Function(p) p.Location.Y)) &
            " ko:" & box.Controls.OfType(Of LinkLabel).Count(Function(l) l.Name = "lblOK_KO")
    End Function

    <Fact>
    Public Sub Send_SummaryThenGroupRecreatedWithChosenRecipients_PreviewSent_EmptySubjectRefused()
        Using root As New MailRoot()
            Dim client = root.Client()
            ' A group with the same name already exists, so the send must replace it: one group
            ' remains afterwards, under a new id.
            Dim oldGroup = MailUpMethod.CreateNewGroup(client, 1, "PRIMO Marketing")
            ' a name in quotes goes into the recipients' JSON as text
            root.Exec("UPDATE STARTCONTI SET ANDESCRI = 'Alfa ""Studio"" Srl' WHERE ANCODICE = '1'")
            Dim form = root.Open()
            PreviewAndFill(root, "Chiusura", "Lo studio resta chiuso il 24.")
            ' Unticking Beta (row 1) leaves Alfa and Conti, the two recipients counted below.
            form.DGVCustomer.Rows(1).Cells("ANSELECT").Value = False
            root.Handle("BtnSelezioni_Click", form.BtnMenuSendMail)
            Assert.Equal({"2 --> (Selezione da Anagrafica Clienti)", "2", "#|Comunicazione ai clienti"}, {form.LblNumeroDestinatari.Text, form.LblNumeroMailDestinazione.Text, form.LblNomeTemplate.Text})
            Assert.True(form.BtnSendMail.Enabled)

            root.Handle("BtnSendMail_Click")
            ' The empty subject is refused with this message only.
            Assert.Equal({"OGGETTO MAIL non compilato."}, root.Messages)
            form.TxtSubjectMail.Text = "Chiusura natalizia"
            root.Handle("BtnSendMail_Click")
            Assert.Equal(" ko:0", Steps(root).Substring(Steps(root).IndexOf(" ")))
            Assert.Equal(4, Steps(root).Split(","c).Length)
            Assert.True(form.BtnMenuSendMail.Enabled)

            Dim groups = MailUpMethod.LoadGroups(client, 1, "PRIMO Marketing")
            Assert.Equal(1, groups.Count)
            Assert.NotEqual(oldGroup, groups.Keys(0))
            ' Besides the two chosen addresses, the group's listing starts with the
            ' "Select/Deselect All" entry.
            Assert.Equal({"Select/Deselect All", "info@alfa.example.com", "laura@example.com"}, MailUpMethod.LoadRecipientGroup(client, groups.Keys(0)).Values.ToArray())
            Dim sent = MailUpMethod.LoadTemplateMail(client, 1, "Chiusura natalizia").Keys.Single()
            Dim message As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(
                client.CallMethod(client.ConsoleEndpoint & "/Console/List/1/Email/" & sent, "GET", Nothing, MailUp.ContentType.Json))
            Assert.Contains("<p>Lo studio resta chiuso il 24.</p>", CStr(message("Content")))
            Assert.Equal(groups.Keys(0), message("Sendings")(0)("idGroup"))
            Assert.Equal({"info@alfa.example.com", "laura@example.com"}, CType(message("Sendings")(0)("Recipients"), Object()).Cast(Of String).ToArray())
            Assert.True(CBool(message("Visibility")))
        End Using
    End Sub

    ''' <summary>
    ''' With nothing ticked, step 1 must fail and leave every button usable again.
    ''' </summary>
    <Fact>
    Public Sub Send_NothingSelected_Step1KoAndButtonsBack()
        Using root As New MailRoot()
            Dim form = root.Open()
            For Each r As DataGridViewRow In form.DGVCustomer.Rows
                r.Cells("ANSELECT").Value = False
            Next
            form.TxtSubjectMail.Text = "Prova"
            root.Handle("BtnSendMail_Click")
            Assert.Equal(" ko:1", Steps(root).Substring(Steps(root).IndexOf(" ")))
            Assert.True(form.BtnMenuSendMail.Enabled AndAlso form.BtnSendMail.Enabled AndAlso form.BtnMenuClose.Enabled)
            ' No group may have been created in list 1.
            Assert.Empty(MailUpMethod.LoadGroups(root.Client(), 1, "PRIMO"))
        End Using
    End Sub

    <Fact>
    Public Sub Send_MessageNotCreated_StepsKoWithoutCrash()
        Using root As New MailRoot()
            Dim form = root.Open()
            PreviewAndFill(root, "A", "B")
            ' globalIdList is private; 99 names a list the test service does not know, so the
            ' later steps fail.
            GetType(FrmMailMarketing).GetField("globalIdList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, 99)
            form.TxtSubjectMail.Text = "Prova"
            root.Handle("BtnSendMail_Click")
            ' step 1 ok; no group (unknown list) and no message: steps 3 and 4 ko
            Assert.Equal(" ko:2", Steps(root).Substring(Steps(root).IndexOf(" ")))
            ' Those failures show as red marks, not message boxes.
            Assert.Empty(root.Messages)
            Assert.True(form.BtnMenuSendMail.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Console_OpensTheSingleSignOnLinkThroughTheBrowserStandIn()
        Using root As New MailRoot()
            Dim form = root.Open()
            Dim link = root.Url & "/console/sso"
            Dim bin = Path.Combine(root.Root, "bin")
            ' The stub script is run with --link and the root's bin folder; putting that folder
            ' first on PATH lets a program there be found before any system one of the same name.
            Process.Start("sh", """" & Path.Combine(MailRoot.Repo, "stubs", "bin", "xdg-open") & """ --link """ & bin & """ " & link).WaitForExit()
            Environment.SetEnvironmentVariable("PATH", bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
            Dim log = Path.Combine(root.Root, "opened.txt")
            Environment.SetEnvironmentVariable("OPENER_LOG", log)
            root.Handle("BtnMenuConsole_Click")
            ' The opener runs as another process, so the log is polled for up to 50 × 100 ms = 5
            ' s.
            For i = 1 To 50
                If File.Exists(log) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(link, File.ReadAllText(log).Trim())
            Assert.Empty(root.Messages)
        End Using
    End Sub
End Class

''' <summary>
''' The same xUnit collection runs these tests one after another with the window tests, since
''' MailRoot shares a static port, PATH and the settings file.
''' </summary>
<Collection("BusinessMail")>
Public Class MailUpClientTests
    <Fact>
    Public Sub WrongPasswordOrNoToken_RaiseMailUpExceptionWithStatus()
        Using root As New MailRoot()
            Dim client As New MailUp.MailUpClient("test", "secret", "") With {.ConsoleEndpoint = root.Url & "/API/v1.1/Rest/ConsoleService.svc", .TokenEndpoint = root.Url & "/Authorization/OAuth/Token"}
            ' The test service answers a wrong password with 400.
            Dim e = Assert.Throws(Of MailUp.MailUpException)(Sub() client.LogOnWithUsernamePassword("m12345", "wrong"))
            Assert.Equal(400, e.StatusCode)
            ' The token cleared at the start of the logon stays Nothing after the failure.
            Assert.Null(client.AccessToken)
            ' With no token, no Authorization header is sent and the call gets 401.
            e = Assert.Throws(Of MailUp.MailUpException)(Function() client.CallMethod(client.ConsoleEndpoint & "/Console/User/Lists", "GET", Nothing, MailUp.ContentType.Json))
            Assert.Equal(401, e.StatusCode)
            ' the lists then read as none, as the window shows them
            Assert.Empty(MailUpMethod.LoadUserList(client))
            ' A client logged on with the company's account gets its lists.
            Assert.NotEmpty(MailUpMethod.LoadUserList(root.Client()))
        End Using
    End Sub
End Class
