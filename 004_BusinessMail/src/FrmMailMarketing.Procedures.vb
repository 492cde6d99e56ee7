' Drives a marketing-mail form: it fills combos with filters, recipient lists, templates and
' groups, tracks checkbox selections in the customer grid and the special-filter grid, and keeps a
' free-entry address grid. CreateNewGroup and RiepilogoDatiMail both read whichever of the three
' sources the current tab uses. CreateNewGroup then rebuilds a temporary group named "PRIMO
' Marketing" on the mail service. The methods share form state: mailUpInstance, globalIdList,
' indSelectRow, TotalCheckedBoxes/TotalCheckBoxes and the header-click flags that silence the
' per-row handler. globalIdList is set by BtnReloadTemplate_Click, and the group methods read it.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web.Script.Serialization
Imports BusinessMail.MailUp

Partial Public Class FrmMailMarketing
    Inherits System.Windows.Forms.Form

#Region "PRIVATE FUNCTIONS"

    ''' <summary>
    ''' Adds a result icon to mGroupBox, sized like mMainPicture and placed in its column on the row
    ''' of mLabel. "ok" shows button_ok. "ko" shows button_alert plus a LinkLabel that copies
    ''' mLinkDetail, is tagged with mPosition and carries mLinkString. Any other value adds a
    ''' picture with no image. Every call adds new controls with the same names, so repeated calls
    ''' stack controls unless DisposePictureLabel runs first.
    ''' </summary>
    Private Sub AddOK_KOPicture(ByVal mGroupBox As GroupBox, mIsOk As String, mMainPicture As PictureBox, mLinkDetail As LinkLabel, mPosition As Integer, mLabel As Label, mLinkString As String)
        'painto la box di colore verde radio button_ok
        Dim MyNewPicture As New PictureBox
        MyNewPicture.Size = New Size(mMainPicture.Width, mMainPicture.Height)
        MyNewPicture.BackgroundImageLayout = ImageLayout.Zoom
        ' The icon's top sits 5 px above the label's top, so it lines up with the text; a label at
        ' Y=40 gives the icon Y=35.
        MyNewPicture.Location = New Point(mMainPicture.Location.X, mLabel.Location.Y - 5)
        MyNewPicture.BackColor = mMainPicture.BackColor
        MyNewPicture.Parent = mGroupBox
        MyNewPicture.Name = "picOK_KO"
        If mIsOk = "ok" Then
            Dim Dflt As System.Drawing.Bitmap = My.Resources.button_ok
            MyNewPicture.BackgroundImage = Dflt
        ElseIf mIsOk = "ko" Then
            Dim Dflt As System.Drawing.Bitmap = My.Resources.button_alert
            MyNewPicture.BackgroundImage = Dflt

            Dim MyNewLink As New LinkLabel
            MyNewLink.Size = New Size(mLinkDetail.Width, mLinkDetail.Height)
            ' The link starts 6 px to the right of the template picture's right edge and shares
            ' the label's Y.
            MyNewLink.Location = New Point(mMainPicture.Location.X + mMainPicture.Width + 6, mLabel.Location.Y)
            MyNewLink.Parent = mGroupBox
            MyNewLink.Text = mLinkDetail.Text
            MyNewLink.Font = mLinkDetail.Font
            MyNewLink.Visible = True
            MyNewLink.Tag = mPosition
            ' Only characters 0 to 8 of the text are clickable, and mLinkString travels as that
            ' link's LinkData to the LinkClicked handler.
            MyNewLink.Links.Add(0, 9, mLinkString)
            MyNewLink.Name = "lblOK_KO"
            mGroupBox.Controls.Add(MyNewLink)
            ' The handler is attached to each new link, so LinkError_LinkClicked can use the Tag
            ' (step position) to tell the links apart.
            AddHandler MyNewLink.LinkClicked, AddressOf LinkError_LinkClicked
        End If
        mGroupBox.Controls.Add(MyNewPicture)
    End Sub

    ''' <summary>
    ''' Runs every row of mDT_allString over the HTML in order, replacing each occurrence of column
    ''' 3's text with column 2's text. Later rows act on the output of earlier ones, so one
    ''' replacement can feed the next. A row whose column 3 is an empty string makes String.Replace
    ''' throw ArgumentException.
    ''' </summary>
    Public Function ReplaceStringHtml(ByVal m_HtmlOld As String, ByVal mDT_allString As DataTable) As String
        Dim AppoHtml As String = m_HtmlOld
        'ciclo il DT che contiene tutti i possibili TAG che Mailup inserisce nell'HTML
        For Each mRow As DataRow In mDT_allString.Rows
            AppoHtml = AppoHtml.Replace(mRow.Item(3).ToString, mRow.Item(2).ToString)
        Next
        Return AppoHtml
    End Function

    ''' <summary>
    ''' Binds the special-filter fields from the OleDb connection to the combo (shows
    ''' DESCRICOMPLETA, stores FLCODICE). It then returns the filter name passed on the command
    ''' line. With "/NUMERI" it returns "NUMERI". With several slash arguments the last one wins,
    ''' and with none it returns "".
    ''' </summary>
    Private Function LoadSpecialFilter(ByVal mComboFilter As ComboBox, ByVal mConn As OleDbConnection, mAzienda As String) As String
        Dim dt As DataTable = clsData.SpecialFilterFields(mConn, mAzienda)

        mComboFilter.DataSource = dt
        mComboFilter.DisplayMember = "DESCRICOMPLETA"
        mComboFilter.ValueMember = "FLCODICE"
        mComboFilter.DropDownStyle = ComboBoxStyle.DropDownList

        'Extract Parameter from System.Environment.CommandLine  BusinessMail.exe  /NUMERI
        'if exists,get filter's value
        Dim appoParam As String = "/"
        Dim appoFilter As String = ""
        For Each Str As String In My.Application.CommandLineArgs
            If Str.ToLower.StartsWith(appoParam) Then
                appoFilter = Str.Remove(0, 1)
            End If
        Next

        ' Binding a DataSource selects the first item, so the index is reset to leave the combo
        ' empty; the returned filter is not applied here.
        mComboFilter.SelectedIndex = -1
        Return appoFilter
    End Function

    ''' <summary>
    ''' Same as LoadSpecialFilter but reads the filter fields through the SqlClient connection; the
    ''' command-line parsing and the cleared selection behave identically.
    ''' </summary>
    Private Function LoadSpecialFilter_SQL(ByVal mComboFilter As ComboBox, ByVal mConnSql As SqlClient.SqlConnection, mAzienda As String) As String
        Dim dt As DataTable = clsData.SpecialFilterFields_SQL(mConnSql, mAzienda)
        mComboFilter.DataSource = dt
        mComboFilter.DisplayMember = "DESCRICOMPLETA"
        mComboFilter.ValueMember = "FLCODICE"
        mComboFilter.DropDownStyle = ComboBoxStyle.DropDownList

        'Extract Parameter from System.Environment.CommandLine  BusinessMail.exe  /NUMERI
        'if exists,get filter's value
        Dim appoParam As String = "/"
        Dim appoFilter As String = ""
        For Each Str As String In My.Application.CommandLineArgs
            If Str.ToLower.StartsWith(appoParam) Then
                appoFilter = Str.Remove(0, 1)
            End If
        Next

        mComboFilter.SelectedIndex = -1
        Return appoFilter
    End Function

    ''' <summary>
    ''' Does nothing until a filter is selected. It then refills DGVFiltriSpeciali through
    ''' FormattaGriglia, passing the selected FLCODICE, lastAzienda and TypeDBConn, and recounts
    ''' column 0 for the label and alert.
    ''' </summary>
    Private Sub LoadItemSpecialFilter()
        If CmbFiltriSpeciali.SelectedIndex >= 0 Then
            Dim flCodice As String = CmbFiltriSpeciali.SelectedValue.ToString
            loginMailUp.FormattaGriglia(DGVFiltriSpeciali, lastAzienda, HeaderCheckBoxFilter, flCodice, TypeDBConn)

            HeaderCheckBoxFilter.CheckState = CheckState.Checked
            ' contaNONSelezionati is a single field shared with the customer grid, so it always
            ' holds the count of whichever grid was refreshed last.
            contaNONSelezionati = CheckBoxCount(DGVFiltriSpeciali, 0, False)
            LblSelectFilter.Text = "Selezionati: " & CheckBoxCount(DGVFiltriSpeciali, 0, True) & " - NON selezionati: " & contaNONSelezionati
            LblAlertFiltri.Visible = If(contaNONSelezionati > 0, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Points mailUpInstance at APIClient, then binds the templates of list mIdList as Key (id) /
    ''' Value (name) pairs.
    ''' </summary>
    Private Sub LoadTemplate(ByVal mComboTemplate As ComboBox, mIdList As Integer)
        mailUpInstance = APIClient
        'Load Recipient Groups
        MailUpMethod.LoadUserList(mailUpInstance)

        'Load Template Newsletter
        Dim dicLists As Dictionary(Of Integer, String) = MailUpMethod.LoadTemplateMail(mailUpInstance, mIdList, "#|")
        ' A Dictionary cannot be a DataSource directly, so ToList turns it into a list of
        ' KeyValuePair whose Key and Value properties the combo can bind to.
        mComboTemplate.DataSource = dicLists.ToList()
        mComboTemplate.DisplayMember = "Value"
        mComboTemplate.ValueMember = "Key"
        mComboTemplate.DropDownStyle = ComboBoxStyle.DropDownList
        mComboTemplate.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Fills the grid with the fields that ExtractCustomFields finds in old_PreviewHtmlCode between
    ''' the "§|" and "|§" delimiters. Only columns 1 and 2 are shown, with column 2 fixed at 320 px.
    ''' The table must have at least four columns, or the Columns(3) access throws.
    ''' </summary>
    Private Sub LoadCustomField(ByVal mDataGridFiels As DataGridView)
        mDataGridFiels.Font = New Font("Verdana", 8.25F)

        mDataGridFiels.DataSource = MailUpMethod.ExtractCustomFields(old_PreviewHtmlCode, "§|", "|§")
        mDataGridFiels.Refresh()

        mDataGridFiels.Columns(0).Visible = False
        mDataGridFiels.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        mDataGridFiels.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        mDataGridFiels.Columns(2).Width = 320
        mDataGridFiels.Columns(3).Visible = False
    End Sub

    ''' <summary>
    ''' Pairs with LoadingComplete around slow work on the UI thread. The explicit Refresh calls
    ''' repaint the wait cursor and the "loading" label before the thread blocks.
    ''' </summary>
    Private Sub LoadingInProgress()
        Me.Cursor = Cursors.WaitCursor : Me.Refresh()
        WBPreview.Visible = False
        LblLoadInProgress.Visible = True : Me.Refresh()

        DGVCustomFields.Visible = False
        ' The custom-field grid is unbound here, and LoadingComplete does not rebind it, so the
        ' caller must fill it again in between.
        DGVCustomFields.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Undoes LoadingInProgress's visibility and cursor changes.
    ''' </summary>
    Private Sub LoadingComplete()
        LblLoadInProgress.Visible = False
        WBPreview.Visible = True
        DGVCustomFields.Visible = True
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Builds the recipient list from the source of the active tab: checked customers, checked
    ''' filter rows, or free addresses. It then deletes and recreates the "PRIMO Marketing" group in
    ''' list globalIdList and adds the recipients. It returns the service's message, or an error
    ''' text.
    ''' </summary>
    Private Function CreateNewGroup() As String
        'CREA UN GRUPPO TEMPORANEO E CI AGGIUNGE I DESTINATARI SELEZIONATI

        Dim mInfoGroup As String = ""
        Dim SelAnag As Integer = 0
        Dim selSpecialFilter As Integer = 0
        Dim selEmailFree As Integer = 0

        ' Only the count for the current tab is filled, so at most one of the three counts is
        ' non-zero and the If chain below picks that source.
        Select Case TabControl1.SelectedIndex
            Case Is = 0
                SelAnag = CheckBoxCount(DGVCustomer, 0, True)
            Case Is = 1
                selSpecialFilter = CheckBoxCount(DGVFiltriSpeciali, 0, True)
            Case Is = 2
                selEmailFree = DGVSelectedMail.RowCount
        End Select

        'svuoto la griglia di appoggio x la creazione del gruppo
        DGVAppoMailForGroup.DataBindings.Clear()
        ' The grid is unbound before Rows.Clear and Columns.Clear, because clearing rows of a
        ' data-bound DataGridView throws.
        DGVAppoMailForGroup.DataSource = Nothing
        DGVAppoMailForGroup.DataMember = Nothing
        DGVAppoMailForGroup.Rows.Clear()
        DGVAppoMailForGroup.Columns.Clear()

        Dim dtMail As DataTable = Nothing
        If SelAnag > 0 And selSpecialFilter = 0 And selEmailFree = 0 Then
            dtMail = GetChecked(CType(DGVCustomer.DataSource, DataTable), "ANSELECT")
        ElseIf SelAnag = 0 And selSpecialFilter > 0 And selEmailFree = 0 Then
            dtMail = GetChecked(CType(DGVFiltriSpeciali.DataSource, DataTable), "ANSELECT")
        ElseIf SelAnag = 0 And selSpecialFilter = 0 And selEmailFree > 0 Then
            dtMail = loginMailUp.CreateTableFromGrid(DGVSelectedMail)
        End If

        ' Reached when the active source has nothing selected; this early return comes before the
        ' Try, so the group combo is not reloaded.
        If dtMail Is Nothing Then
            mInfoGroup = "Selezionare i nominativi in Anagrafica oppure nei Filtri Speciali."
            Return mInfoGroup
        End If

        'compongono la griglia temporanea DGVAppoMailForGroup da usare poi per il gruppo
        DGVAppoMailForGroup.DataSource = dtMail
        DGVAppoMailForGroup.Refresh()
        Try
            Dim mMailRecipientInfo As New EmailRecipientInfo.EmailInfo
            Dim listdest As New List(Of EmailRecipientInfo.EmailInfo)
            Dim mExtensionString As New StringExtensionMethods
            Dim listString As New List(Of String)

            'carico dest 
            For Each row As DataRow In dtMail.Rows
                ' Column positions follow the grid tables: 1 = ID, 2 = name, 3 = description, 4 =
                ' e-mail.
                mMailRecipientInfo.ID = row.Item(1).ToString
                mMailRecipientInfo.Name = row.Item(2).ToString
                mMailRecipientInfo.DescriName = row.Item(3).ToString
                mMailRecipientInfo.EmailAddress = row.Item(4).ToString
                ' Every recipient gets the same Azienda, taken from the fourth entry of
                ' clsData.accessMailUp.
                mMailRecipientInfo.Azienda = clsData.accessMailUp(3).ToString.Trim
                listdest.Add(mMailRecipientInfo)

                'carico lista dynamic con dest e campo NOME che viene valorizzato nei destinatari dal Ragsocr dell'Anagr clienti
                MailUpMethod.mDynamicFields.Id = row.Item(1).ToString
                MailUpMethod.mDynamicFields.Description = "Nome"
                MailUpMethod.mDynamicFields.Value = row.Item(2).ToString
                ' Each recipient also gets a "Nome" dynamic field valued from column 2. This
                ' method only appends to mListDynamicField and never empties it.
                MailUpMethod.mListDynamicField.Add(MailUpMethod.mDynamicFields)
            Next

            'Create and Populating a group
            mailUpInstance = APIClient

            'verifico se esiste già il gruppo e lo elimino
            Dim dicGroups As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
            ' LoadGroups is filtered by the group name. If a match exists, only the first key
            ' found is deleted before a fresh group is created, so each send starts with an empty
            ' temporary group.
            dicGroups = MailUpMethod.LoadGroups(mailUpInstance, globalIdList, "PRIMO Marketing")
            'creo il gruppo e aggiungo.....
            Dim idTempGroup As Integer = -1
            'se non esiste gruppo allora lo creo
            If dicGroups.Count = 0 Then
                idTempGroup = MailUpMethod.CreateNewGroup(mailUpInstance, globalIdList, "PRIMO Marketing")
            Else
                MailUpMethod.DeleteNewGroup(mailUpInstance, globalIdList, dicGroups.Keys.ElementAtOrDefault(0)) 'cancello il gruppo temp esistente
                idTempGroup = MailUpMethod.CreateNewGroup(mailUpInstance, globalIdList, "PRIMO Marketing")  'ricreo il gruppo temp
            End If

            'recupero le mail e le inserico nel gruppo
            mInfoGroup = MailUpMethod.AddRecipientsToGroup(mailUpInstance, globalIdList, idTempGroup, listdest)
        Catch ex As Exception
            mInfoGroup = "Errore in Creazione Gruppo: " & ex.Message
        Finally
            'Load and Populating combo Groups
            LoadAllGroups(CmbGroups)
            CmbGroups.SelectedIndex = CmbGroups.FindStringExact("PRIMO Marketing")
        End Try

        Return mInfoGroup
    End Function

    ''' <summary>
    ''' Enables every button in the list when mIsDisable is False, and disables every button when it
    ''' is True.
    ''' </summary>
    Private Sub EnableDisableButton(ByVal mIsDisable As Boolean, ByVal mButton As List(Of Button))
        For Each tBtn As Button In mButton
            tBtn.Enabled = Not mIsDisable
        Next
    End Sub

    ''' <summary>
    ''' Binds the groups of list globalIdList that LoadGroups returns for the filter "primo". Unlike
    ''' LoadAllLists, it leaves DropDownStyle unchanged.
    ''' </summary>
    Private Sub LoadAllGroups(ByVal mCmbGroups As ComboBox)
        ' Load Recipient Groups to Combobx
        mailUpInstance = APIClient
        Dim dicGroups As Dictionary(Of Integer, String) = MailUpMethod.LoadGroups(mailUpInstance, globalIdList, "primo")
        mCmbGroups.DataSource = dicGroups.ToList
        mCmbGroups.DisplayMember = "Value"
        mCmbGroups.ValueMember = "Key"
    End Sub

    ''' <summary>
    ''' Binds every recipient list as Key (list id) / Value (name) and makes the combo pick-only.
    ''' </summary>
    Private Sub LoadAllLists(ByVal mCmbLists As ComboBox)
        ' Load Recipient Lists to Combobox
        mailUpInstance = APIClient
        Dim dicLists As Dictionary(Of Integer, String) = MailUpMethod.LoadUserList(mailUpInstance)
        mCmbLists.DataSource = dicLists.ToList
        mCmbLists.DisplayMember = "Value"
        mCmbLists.ValueMember = "Key"
        mCmbLists.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    ''' <summary>
    ''' Logs in with the given credentials and returns "Token: " followed by the access token. A
    ''' missing client, or a login that leaves AccessToken unset, yields "Accesso non effettuato"
    ''' instead.
    ''' </summary>
    Private Function LogOnMailUp(ByVal mUser As String, mPsw As String) As String
        Dim client As MailUpClient = APIClient
        If client IsNot Nothing Then client.LogOnWithUsernamePassword(mUser, mPsw)
        Dim mString As String = ""
        If client IsNot Nothing AndAlso client.AccessToken IsNot Nothing Then
            mString = "Token: " & client.AccessToken
        Else
            mString = "Accesso non effettuato"
        End If
        Return mString
    End Function

    ''' <summary>
    ''' Returns three strings in fixed order: the selected-recipient count with its source, the
    ''' total number of addresses, and mTemplateName. The per-tab count comes from the grid
    ''' arguments, but the rows for the address total come from the form's own grids.
    ''' </summary>
    Private Function RiepilogoDatiMail(ByVal mSelTab As Integer, ByVal mGridCustomer As DataGridView, mGridFiltri As DataGridView, ByVal mGridFreeMail As DataGridView, ByVal mTemplateName As String) As List(Of String)
        Dim mListStringInfo As New List(Of String)

        'Recupero i destinatari dalla funz comune in LOGIN con pagina sel destinatari
        'recupero anche il totale delle mail selezionate
        Dim SelAnag As Integer = 0
        Dim selSpecialFilter As Integer = 0
        Dim selEmailFree As Integer = 0
        Dim mInfoDestinatari As String = ""

        Select Case mSelTab
            Case 0 'da Anagrafica
                ' On tab 0 the customer count is held in selSpecialFilter, and on tab 1 the filter
                ' count in SelAnag; the If chain below uses the same pairing, so tab 0 still reads
                ' DGVCustomer.
                selSpecialFilter = CheckBoxCount(mGridCustomer, 0, True)
                mInfoDestinatari = selSpecialFilter.ToString & " --> (Selezione da Anagrafica Clienti)"
            Case 1  'da Filtri Speciali
                SelAnag = CheckBoxCount(mGridFiltri, 0, True)
                mInfoDestinatari = SelAnag & " --> (Selezione da Filtri Speciali)"
            Case 2  'da Mail Libera
                selEmailFree = mGridFreeMail.RowCount
                mInfoDestinatari = selEmailFree & " --> (Invio libero)"
        End Select

        'conto tutte le mail di tutti i nominativi
        Dim dtMail As DataTable = Nothing
        If selSpecialFilter > 0 And SelAnag = 0 And selEmailFree = 0 Then
            dtMail = GetChecked(CType(DGVCustomer.DataSource, DataTable), "ANSELECT")
        ElseIf selSpecialFilter = 0 And SelAnag > 0 And selEmailFree = 0 Then
            dtMail = GetChecked(CType(DGVFiltriSpeciali.DataSource, DataTable), "ANSELECT")
        ElseIf selSpecialFilter = 0 And SelAnag = 0 And selEmailFree > 0 Then
            dtMail = loginMailUp.CreateTableFromGrid(DGVSelectedMail)
        End If

        'cerco nella stringa (Ragsocr + e-mail) la presenza di più mail (separate da ;) e le conto
        Dim totMail As Integer = 0
        ' Column 4 may hold several addresses separated by ';'. "a@x;b@y;" counts 2 because
        ' RemoveEmptyEntries drops the trailing empty piece. A value without ';', even an empty
        ' one, counts 1.
        If Not dtMail Is Nothing Then
            For Each tRow As DataRow In dtMail.Rows
                If tRow.Item(4).ToString.Contains(";") Then
                    For Each SubStr As String In tRow.Item(4).ToString.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                        totMail += 1
                    Next
                Else
                    totMail += 1
                End If
            Next
            dtMail.Dispose()
            dtMail = Nothing
        End If


        'carico la lista con le info selezionate
        mListStringInfo.Add(mInfoDestinatari)
        mListStringInfo.Add(totMail.ToString)
        mListStringInfo.Add(mTemplateName)

        Return mListStringInfo
    End Function

    ''' <summary>
    ''' Applies the header checkbox's state to every row's ANSELECT cell. The matching flag stays
    ''' raised during the loop so DGVCustomer_CellValueChanged does not count each change one by
    ''' one. A checkbox whose name contains "Filter" uses the filter grid's flag, and any other uses
    ''' the customer flag.
    ''' </summary>
    Private Sub HeaderCheckBoxClick(ByVal mDataGrid As DataGridView, ByVal mHCheckBox As CheckBox)
        Dim mExtensionString As New StringExtensionMethods

        'setto il flg che indica se l'evento è scattato in automatico 
        'oppure cliccato sulla checkbox nell'header
        If mHCheckBox.Name.Contains("Filter") = False Then
            isHeaderCheckBoxClicked = True
        Else
            isHeaderCheckBoxClickedFilter = True
        End If

        'aggiorno le celle dele CHK delle righe figlie (rowcheckbox) in base allo stato della CHK di intestazione
        For Each tRow As DataGridViewRow In mDataGrid.Rows
            Dim mRowCheckBox As DataGridViewCheckBoxCell = CType(tRow.Cells("ANSELECT"), DataGridViewCheckBoxCell)
            If mHCheckBox.Checked Then
                ' When checking all rows, only rows whose AN_EMAIL passes EmailAddressChecker are
                ' checked. The rest stay unchecked and turn red, and unchecking all does not clear
                ' that colour.
                If mExtensionString.EmailAddressChecker(tRow.Cells("AN_EMAIL").Value.ToString.Trim) Then
                    mRowCheckBox.Value = mHCheckBox.Checked
                Else
                    mRowCheckBox.Value = Not mHCheckBox.Checked
                    tRow.DefaultCellStyle.BackColor = Color.Red
                End If

            Else
                mRowCheckBox.Value = mHCheckBox.Checked
            End If
            ' RefreshEdit pushes the new value into a cell that may be in edit mode, so the grid
            ' shows it at once.
            mDataGrid.RefreshEdit()
        Next

        If mHCheckBox.Checked Then
            ' The counter becomes the full total even when some rows with invalid addresses were
            ' left unchecked.
            TotalCheckedBoxes = TotalCheckBoxes
        Else
            TotalCheckedBoxes = 0
        End If

        'setto il flg che indica se l'evento è scattato in automatico 
        'oppure cliccato sulla checkbox nell'header
        If mHCheckBox.Name.Contains("Filter") = False Then
            isHeaderCheckBoxClicked = False
        Else
            isHeaderCheckBoxClickedFilter = False
        End If

    End Sub

    ''' <summary>
    ''' Keeps TotalCheckedBoxes within 0..TotalCheckBoxes as single rows change. It then checks the
    ''' header only when the counter reaches the total. With a total of 5 and 4 checked, checking
    ''' one more gives 5 and ticks the header. An empty mType targets the customer header, and any
    ''' other value targets the filter header.
    ''' </summary>
    Private Sub RowCheckBoxClick(ByVal mRowCheckBox As DataGridViewCheckBoxCell, ByVal mType As String)
        If mRowCheckBox IsNot Nothing Then
            If CBool(mRowCheckBox.Value) Then
                If TotalCheckedBoxes < TotalCheckBoxes Then TotalCheckedBoxes += 1
            ElseIf TotalCheckedBoxes > 0 Then
                TotalCheckedBoxes -= 1
            End If

            'se almeno una casella delle Rowcheck non è selezionata allora
            'Header checkbox NON selezionato
            If TotalCheckedBoxes < TotalCheckBoxes Then
                If mType = "" Then
                    HeaderCheckBox.Checked = False
                Else
                    HeaderCheckBoxFilter.Checked = False
                End If
            Else
                If mType = "" Then
                    HeaderCheckBox.Checked = True
                Else
                    HeaderCheckBoxFilter.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Serves both grids, told apart by "Filtri" in the sender's name. Changes made by
    ''' HeaderCheckBoxClick are ignored while its flag is set, and negative indexes (header cells)
    ''' are skipped.
    ''' </summary>
    Private Sub DGVCustomer_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If CType(sender, DataGridView).Name.Contains("Filtri") = False Then
            If Not isHeaderCheckBoxClicked AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                'allora il mouse ha cliccato sulla cella della rowCheckBox
                'aggiorno lo stato della check di intestazione in base se tutte le CHK figlie
                RowCheckBoxClick(TryCast(DGVCustomer.Item(e.ColumnIndex, e.RowIndex), DataGridViewCheckBoxCell), "")

            End If
        Else
            If Not isHeaderCheckBoxClickedFilter Then
                If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
                    'allora il mouse ha cliccato sulla cella della rowCheckBox
                    'aggiorno lo stato della check di intestazione in base se tutte le CHK figlie
                    RowCheckBoxClick(CType(DGVFiltriSpeciali.Item(e.ColumnIndex, e.RowIndex), DataGridViewCheckBoxCell), "Filter")

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A checkbox click only marks the cell dirty, so EndEdit commits it at once. That makes
    ''' CellValueChanged fire on the click itself, and the label counts are redone straight after.
    ''' </summary>
    Private Sub DGVCustomer_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        Dim mGrid As DataGridView = CType(sender, DataGridView)
        If TypeOf mGrid.CurrentCell Is DataGridViewCheckBoxCell Then
            mGrid.EndEdit()
            If mGrid.Name.Contains("Filtri") = False Then
                contaNONSelezionati = CheckBoxCount(DGVCustomer, 0, False)
                LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVCustomer, 0, True) & " - NON selezionati: " & contaNONSelezionati
                LblAlert.Visible = If(contaNONSelezionati > 0, True, False)
            Else
                contaNONSelezionati = CheckBoxCount(DGVFiltriSpeciali, 0, False)
                LblSelectFilter.Text = "Selezionati: " & CheckBoxCount(DGVFiltriSpeciali, 0, True) & " - NON selezionati: " & contaNONSelezionati
                LblAlertFiltri.Visible = If(contaNONSelezionati > 0, True, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the double-clicked free-address row into the two text boxes. It remembers the row in
    ''' indSelectRow so the next AddFreeMailInGrid overwrites that row instead of appending. A
    ''' header double-click (RowIndex -1) matches no row and leaves -1.
    ''' </summary>
    Private Sub DGVSelectedMail_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVSelectedMail.CellContentDoubleClick
        indSelectRow = -1
        For i As Integer = 0 To DGVSelectedMail.Rows.Count - 1
            If e.RowIndex = i Then
                TxtNomeLibero.Text = CStr(DGVSelectedMail.Rows(i).Cells(0).Value)
                TxtMailLibero.Text = CStr(DGVSelectedMail.Rows(i).Cells(1).Value)
                indSelectRow = i
            End If
        Next
    End Sub

    Private Sub DGVSelectedMail_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVSelectedMail.CellContentClick
        ' Only a click in column 2 deletes the row; clicks in other columns are ignored.
        If e.ColumnIndex = 2 Then
            DeleteFreeMailInGrid(DGVSelectedMail, e.RowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Appends a name/address row when no row is being edited. Otherwise it overwrites the
    ''' remembered row and ends edit mode. Either way the boxes are cleared and the cursor returns
    ''' to the name field.
    ''' </summary>
    Private Sub AddFreeMailInGrid(ByVal mGridFreeMail As DataGridView, ByVal mNome As TextBox, mMail As TextBox, mCtrlMail As Boolean)
        If indSelectRow = -1 Then
            Dim array() As String = New String() {mNome.Text, mMail.Text}
            mGridFreeMail.Rows.Add(array)
        Else
            mGridFreeMail(0, indSelectRow).Value = mNome.Text
            mGridFreeMail(1, indSelectRow).Value = mMail.Text
            indSelectRow = -1
        End If
        mNome.Text = "" : mMail.Text = ""
        mNome.Focus()
    End Sub

    Private Sub DeleteFreeMailInGrid(ByVal mGridFreeMail As DataGridView, ByVal mIndexRow As Integer)
        mGridFreeMail.Rows.RemoveAt(mIndexRow)
        ' Keeps indSelectRow on the same logical row after removal. Editing row 3 and deleting row
        ' 1 moves it to 2, while deleting row 3 itself drops edit mode.
        If indSelectRow = mIndexRow Then
            indSelectRow = -1
        ElseIf indSelectRow > mIndexRow Then
            indSelectRow -= 1
        End If
        mGridFreeMail.Refresh()
    End Sub

    ''' <summary>
    ''' Returns a new DataTable with the rows whose ColumnName is True. Field(Of Boolean) throws on
    ''' a DBNull value, and CopyToDataTable throws InvalidOperationException when no row is checked,
    ''' so callers must make sure at least one row is selected.
    ''' </summary>
    Public Function GetChecked(ByVal dtGridView As DataTable, ByVal ColumnName As String) As DataTable
        'Get Checked Records from GridView and 
        'Return result in New DataTable
        Dim table = (From Rows In dtGridView Where Rows.Field(Of Boolean)(ColumnName) = True Select Rows).CopyToDataTable()
        Return table
    End Function

    Public Function CheckBoxCount(ByVal GridView As DataGridView, ByVal ColumnIndex As Integer,
          ByVal Checked As Boolean) As Integer
        'uso la LINQ per contare il valore restituito della propriet Checked della gridview
        Dim cnt As Integer = (From row As DataGridViewRow In GridView.Rows.Cast(Of DataGridViewRow)() Where Convert.ToBoolean(row.Cells(ColumnIndex).Value) = Checked).Count()
        Return cnt
    End Function

    ''' <summary>
    ''' True when any of the three sources has something selected: a checked filter row, a checked
    ''' customer, or at least one free-address row.
    ''' </summary>
    Private Function isSelectCustomer(mGridFiltriSpeciali As DataGridView, mGridCustomer As DataGridView, mGridFreeMail As DataGridView) As Boolean
        Dim SelAnag As Integer = CheckBoxCount(mGridFiltriSpeciali, 0, True)
        If CheckBoxCount(mGridCustomer, 0, True) = 0 And SelAnag = 0 And mGridFreeMail.RowCount = 0 Then
            isSelectCustomer = False
        Else
            isSelectCustomer = True
        End If
        Return isSelectCustomer
    End Function

    'elimina le picturebox ed i linklabel di errore esito invio mail
    Private Sub DisposePictureLabel(ByVal mGroupB As GroupBox)

        ' Walks backwards because Dispose removes the control from the collection and shifts the
        ' later indexes. Every PictureBox and LinkLabel in the group is removed, not just the ones
        ' named picOK_KO or lblOK_KO.
        For i As Integer = mGroupB.Controls.Count - 1 To 0 Step -1
            If TypeOf mGroupB.Controls(i) Is PictureBox Or TypeOf mGroupB.Controls(i) Is LinkLabel Then
                mGroupB.Controls(i).Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws sample result icons for steps 1 to 4 in the order ko, ok, ko, ok. The ko steps get a
    ''' detail link and the ok steps none.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'aggiungo le eventuali pictureBox di ok o alert come test invio
        AddOK_KOPicture(GroupBoxResultInvio, "ko", PictureOK, LinkDetail, 1, LblPassaggio1, "HTTP://www.supporto-vendor.example")
        AddOK_KOPicture(GroupBoxResultInvio, "ok", PictureOK, LinkDetail, 2, LblPassaggio2, "")
        AddOK_KOPicture(GroupBoxResultInvio, "ko", PictureOK, LinkDetail, 3, LblPassaggio3, "HTTP://www.supporto-vendor.example")
        AddOK_KOPicture(GroupBoxResultInvio, "ok", PictureOK, LinkDetail, 4, LblPassaggio4, "")
    End Sub

    ''' <summary>
    ''' Loads the "PRIMO Marketing" groups, then makes three GET calls to the console endpoints for
    ''' authentication info, lists and e-mails. Each JSON reply is deserialized into
    ''' dictionaryResult, replacing the previous one.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        mailUpInstance = APIClient

        Dim dicGroups As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        dicGroups = MailUpMethod.LoadGroups(mailUpInstance, globalIdList, "PRIMO Marketing")

        Dim urlget As String = "", result As String = ""
        Dim dictionaryResult As New Dictionary(Of String, Object)
        urlget = mailUpInstance.ConsoleEndpoint & "/Console/Authentication/Info"
        result = mailUpInstance.CallMethod(urlget, "GET", Nothing, MailUp.ContentType.Json)
        dictionaryResult = New JavaScriptSerializer().DeserializeObject(result)

        'Return all Recipient Lists
        urlget = mailUpInstance.ConsoleEndpoint & "/Console/User/Lists"
        result = mailUpInstance.CallMethod(urlget, "GET", Nothing, MailUp.ContentType.Json)
        dictionaryResult = New JavaScriptSerializer().DeserializeObject(result)

        urlget = mailUpInstance.ConsoleEndpoint & "/Console/User/Emails"
        result = mailUpInstance.CallMethod(urlget, "GET", Nothing, MailUp.ContentType.Json)
        dictionaryResult = New JavaScriptSerializer().DeserializeObject(result)

    End Sub

    Private Sub BtnMenuConsole_Click(sender As Object, e As EventArgs) Handles BtnMenuConsole.Click
        Dim urlget As String = "", result As String = ""
        Dim dictionaryResult As New Dictionary(Of String, Object)

        ' Runs only when the first two entries of clsData.accessMailUp are non-blank. Otherwise
        ' urlConsole keeps whatever value it already had, and that value decides below whether a
        ' page opens.
        If clsData.accessMailUp(0).ToString.Trim.Length > 0 And clsData.accessMailUp(1).ToString.Trim.Length > 0 Then
            _tokenConsole = (LogOnMailUp(clsData.accessMailUp(0).ToString.Trim, clsData.accessMailUp(1).ToString.Trim))
            ' This overwrites the string returned by LogOnMailUp, so _tokenConsole ends up holding
            ' the value from RetreiveAccessToken.
            _tokenConsole = APIClient.RetreiveAccessToken(clsData.accessMailUp(0).ToString.Trim, clsData.accessMailUp(1).ToString.Trim)

            urlget = "" : result = ""
            dictionaryResult = New Dictionary(Of String, Object)
            ' A missing SingleSignOn address becomes "". The POST reply is then searched for a
            ' "Link" entry whose "href" becomes the console URL.
            urlget = If(mailUpInstance.SingleSignOn, "")
            result = mailUpInstance.CallMethod(urlget, "POST", Nothing, MailUp.ContentType.Json)
            dictionaryResult = New JavaScriptSerializer().DeserializeObject(result)
            For Each Kvp As KeyValuePair(Of String, Object) In dictionaryResult
                If Kvp.Key = "Link" Then urlConsole = Kvp.Value("href").ToString
            Next
        End If

        ' A non-empty URL is opened with the default handler; an empty one produces a warning
        ' about missing settings in DatiAzienda.
        If urlConsole.Length > 0 Then
            System.Diagnostics.Process.Start(urlConsole)
        Else
            MessageBox.Show("Parametri di accesso non configurati in ''DatiAzienda''.", "Parametri", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Clears the preview and custom fields, then stores the chosen list id in globalIdList, which
    ''' the group methods read. CInt of a missing selection gives 0, so templates reload only when a
    ''' real list id above zero is selected.
    ''' </summary>
    Private Sub BtnReloadTemplate_Click(sender As Object, e As EventArgs) Handles BtnReloadTemplate.Click
        Me.Cursor = Cursors.WaitCursor : Me.Refresh()
        WBPreview.DocumentText = ""
        DGVCustomFields.DataSource = Nothing
        Me.Refresh()

        globalIdList = CInt(CmbListNews.SelectedValue)
        If globalIdList > 0 Then LoadTemplate(CmbTemplate, globalIdList)
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub BtnShareLink_Click(sender As Object, e As EventArgs) Handles BtnShareLink.Click

        ' Appends TxtPublicLink's text to the Facebook share address as typed and opens it with
        ' the default browser.
        Dim mStr As String = "https://www.facebook.com/sharer/sharer.php?u=" & TxtPublicLink.Text
        Process.Start(mStr)

    End Sub

#End Region
End Class
