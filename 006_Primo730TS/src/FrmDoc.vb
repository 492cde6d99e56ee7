' Lists documents for a company and date range in a grid whose first, checkbox column marks rows
' for export, and writes the ticked rows to a timestamped CSV file. On load the settings file
' supplies the database path and company code, InizializzaForm fills the dates, company data and
' grid, and then the selection handlers are attached. A header checkbox selects or clears rows in
' bulk, while per-row edits update two counters that keep the header in step. Edits on rows with
' an empty ANCODFIS value are cancelled and such rows are painted coral. After an export the rows
' are recorded through clsData and the grid is extracted again.
Imports System.Data.SqlClient
Imports System.Runtime.Remoting
Imports System.ServiceModel
Imports Primo_730TS.FrmDoc
Imports System.IO

Public Class FrmDoc

    ''' <summary>
    ''' Settings file reader; its [CONN_SQL] and [Azienda] groups give the database path and the
    ''' company code.
    ''' </summary>
    Dim INI As clsFileIni
    Dim nomeFileDatabaseLocale As String = ""
    ''' <summary>
    ''' Company code read from the settings file at load; the data calls and the export record are
    ''' all scoped by it.
    ''' </summary>
    Dim lastAzienda As String = ""

    ''' <summary>
    ''' Data-access object; this instance is replaced in InizializzaForm by one bound to the
    ''' configured database path.
    ''' </summary>
    Dim loginTS As New clsData
    ''' <summary>
    ''' Company data from clsData.CompanyInfo: item 0 fills TxtAZPIVAZI and item 1 fills
    ''' TxtAZCODFISAZI, so the list needs at least two items or Item throws.
    ''' </summary>
    Dim accessTS730 As New List(Of String)

    Private HeaderCheckBox As CheckBox
    ''' <summary>
    ''' Set while a bulk select or clear writes cell values, so DGVDocument_CellValueChanged skips
    ''' the per-row counting that each write would otherwise trigger.
    ''' </summary>
    Private isHeaderCheckBoxClicked As Boolean = False

    ''' <summary>
    ''' TotalCheckBoxes is the row count at the last fill and TotalCheckedBoxes the running count of
    ''' ticked rows; the header shows ticked only when the two are equal.
    ''' </summary>
    Dim TotalCheckBoxes As Integer = 0
    Dim TotalCheckedBoxes As Integer = 0
    Dim isStart As Boolean = False
    Dim ToolTipAlert = New ToolTip()

    ''' <summary>
    ''' Rows whose first-column box is clear, recounted after each selection change; any value above
    ''' zero shows LblAlert.
    ''' </summary>
    Dim contaNONSelezionati As Integer = 0



    ''' <summary>
    ''' Refills the grid for the chosen dates, company fiscal code and export-state option, then
    ''' resets the header and counters.
    ''' </summary>
    Private Sub BtnExtract_Click(sender As System.Object, e As System.EventArgs) Handles BtnExtract.Click
        loginTS.FormattaGriglia(DGVDocument, lastAzienda, HeaderCheckBox, "", DTPFromDate.Value, DTPToDate.Value, TxtAZCODFISAZI.Text.Trim, RBDaEsportare.Checked, RBEsportati.Checked)

        ' Setting CheckState raises no Click or MouseClick, so this changes only the header box
        ' and runs no bulk row update.
        HeaderCheckBox.CheckState = CheckState.Checked
        ' After a new extraction both counters restart at the row count, as at load time.
        TotalCheckBoxes = DGVDocument.RowCount
        TotalCheckedBoxes = DGVDocument.RowCount
        contaNONSelezionati = CheckBoxCount(DGVDocument, 0, False)

        ' Both counts read the first grid column, e.g. 12 rows with 2 boxes clear show 10 selected
        ' and 2 not selected, and LblAlert becomes visible.
        LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVDocument, 0, True) & " - NON selezionati: " & contaNONSelezionati
        LblAlert.Visible = If(contaNONSelezionati > 0, True, False)
    End Sub

    Private Sub BtnReadDatiAzienda_Click(sender As System.Object, e As System.EventArgs) Handles BtnReadDatiAzienda.Click
        ' Re-reads the company data from the local connection so the fiscal-code check works on
        ' current database values.
        accessTS730 = clsData.CompanyInfo(loginTS.m_ConnectionLocal, lastAzienda)

        TxtAZPIVAZI.Text = accessTS730.Item(0).ToString()
        TxtAZCODFISAZI.Text = accessTS730.Item(1).ToString()

        LblAlertAzienda.Visible = If(TxtAZCODFISAZI.Text.Length = 0, True, False)

    End Sub

    ''' <summary>
    ''' Export needs a company fiscal code, at least one ticked row and a confirmation; it then
    ''' writes the CSV, shows it in Explorer and, on a non-empty result message, records the export
    ''' and re-extracts.
    ''' </summary>
    Private Sub BtnMenuWriteCSV_Click(sender As Object, e As EventArgs) Handles BtnMenuWriteCSV.Click
        ' Runs BtnReadDatiAzienda_Click so TxtAZCODFISAZI is refreshed before it is tested below.
        BtnReadDatiAzienda.PerformClick()

        Try
            'Controllo campo CodiceFiscale Ditta popolato
            If TxtAZCODFISAZI.Text.Length = 0 Then
                MessageBox.Show("ATTENZIONE! C.F. Azienda mancante!" & Environment.NewLine &
                                     "Aggiornare nei <Dati Azienda> in PRIMO e riprovare.", "Export-CSV",
                                     MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub

            Else
                If DGVDocument.RowCount > 0 Then
                    ' With no ticked row the user is told to fix the holder's fiscal code on the
                    ' highlighted rows.
                    If CheckBoxCount(DGVDocument, 0, True) > 0 Then
                        If (MessageBox.Show("Procedere con la creazione del file CSV delle righe selezionate?", "Export-CSV",
                                         MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then

                            Dim Exp As New ExportData
                            Dim csvMessage As String = String.Empty
                            Dim folderName As String = String.Empty
                            Dim nameFile As String = String.Empty
                            Dim stringActualDateTime As String = String.Empty
                            Dim actualDateTime As DateTime

                            ' The DataTable built from the grid is what gets written; an empty
                            ' table ends the export without a message.
                            Dim dt = loginTS.CreateTableFromGrid(DGVDocument)

                            If dt.Rows.Count > 0 Then

                                ' Output goes to Export\Export_TesseraSanitaria under MainPathApp;
                                ' CreateDirectory also builds any missing parent folders.
                                folderName = MainPathApp & "\Export\Export_TesseraSanitaria"
                                If Not System.IO.Directory.Exists(folderName) Then
                                    System.IO.Directory.CreateDirectory(folderName)
                                End If

                                folderName &= "\"

                                actualDateTime = DateTime.Now

                                ' The yyyyMMddHHmmss stamp has 14 digits, so names are unique only
                                ' to the second; the same stamp goes to AddExportRow so the stored
                                ' record matches the file name.
                                stringActualDateTime = actualDateTime.ToString("yyyyMMddHHmmss").ToString
                                nameFile = "ExportTS_" & stringActualDateTime & ".csv"

                                csvMessage = Exp.ExportCSV(dt, folderName & nameFile)

                                ' Explorer opens with the new file selected before the result
                                ' message is checked.
                                Call Process.Start("explorer.exe", "/select," & folderName & nameFile)

                                ' Only a non-empty message from ExportCSV records the export and
                                ' re-extracts the grid; an empty message leaves nothing recorded.
                                If csvMessage.Length > 0 Then
                                    loginTS.AddExportRow(loginTS.m_ConnectionLocal, DGVDocument, lastAzienda, stringActualDateTime, nameFile)
                                    BtnExtract.PerformClick()


                                End If
                            End If
                        End If
                    Else
                        MessageBox.Show("Nessun documento selezionato." & Environment.NewLine &
                                              "Per le righe evidenziate, aggiornare il Cod.Fiscale dell'intestatario del documento.", "Export-CSV",
                                              MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure in the flow, including the data and file calls, is shown as a plain
            ' message and the form stays open.
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    Private Sub BtnExit_Click(sender As System.Object, e As System.EventArgs) Handles BtnExit.Click
        Me.Close()

    End Sub


    ''' <summary>
    ''' Sets the period to the current month, connects to the database at mPathDb, loads company
    ''' data and fills the grid; HeaderCheckBox must already exist.
    ''' </summary>
    Private Sub InizializzaForm(mPathDb As String)

        DTPFromDate.CustomFormat = "dd/MM/yyyy"
        DTPFromDate.Value = DateSerial(Today.Year, Today.Month, "01")
        DTPToDate.CustomFormat = "dd/MM/yyyy"
        ' DaysInMonth gives the last day, e.g. 30 for a 30-day month, so the range covers the
        ' whole month from day 1.
        DTPToDate.Value = DateSerial(Today.Year, Today.Month, DateTime.DaysInMonth(Today.Year, Today.Month))

        Me.Text = "Primo - 730 Tessera Sanitaria" & "    " & "(" & mPathDb.ToString() & ")"

        loginTS = New clsData(mPathDb)
        accessTS730 = clsData.CompanyInfo(loginTS.m_ConnectionLocal, lastAzienda)

        TxtAZPIVAZI.Text = accessTS730.Item(0).ToString()
        TxtAZCODFISAZI.Text = accessTS730.Item(1).ToString()

        ' Here the dates go in as the pickers' dd/MM/yyyy text, while BtnExtract_Click passes
        ' their DateTime values.
        loginTS.FormattaGriglia(DGVDocument, lastAzienda, HeaderCheckBox, "", DTPFromDate.Text, DTPToDate.Text, TxtAZCODFISAZI.Text.Trim, RBDaEsportare.Checked, RBEsportati.Checked)

        HeaderCheckBox.CheckState = CheckState.Checked

        contaNONSelezionati = CheckBoxCount(DGVDocument, 0, False)

        LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVDocument, 0, True) & " - NON selezionati: " & contaNONSelezionati
        LblAlert.Visible = If(contaNONSelezionati > 0, True, False)

        LblAlertAzienda.Visible = If(TxtAZCODFISAZI.Text.Length = 0, True, False)

        Me.Width = 1300
        Me.Height = 750


    End Sub

    ''' <summary>
    ''' Runs only when the settings file exists; otherwise a message names the missing path and the
    ''' grid stays empty.
    ''' </summary>
    Private Sub FrmDoc_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If File.Exists(myParGenConfig) Then
            Dim dbFile As String

            INI = New clsFileIni(myParGenConfig)
            INI.Carica()
            ' The group and key lookups are used directly, so [CONN_SQL] and PATH_DB must exist in
            ' the file.
            dbFile = INI.GetGruppoByName("[CONN_SQL]").GetChiaveByNome("PATH_DB").Valore
            nomeFileDatabaseLocale = System.IO.Path.GetFileNameWithoutExtension(dbFile)

            lastAzienda = INI.GetGruppoByName("[Azienda]").GetChiaveByNome("CODICE_ULTIMA_USATA").Valore

            ' Created before InizializzaForm because the grid fill receives it and its CheckState
            ' is set right after.
            HeaderCheckBox = New CheckBox()
            HeaderCheckBox.Name = "SelectAll"

            InizializzaForm(dbFile)

            'intercetta l'evento su ogni header checkbox trovato
            AddHandler HeaderCheckBox.KeyUp, AddressOf HeaderCheckBox_KeyUp
            ' Both MouseClick and Click are attached, so a mouse click on the header runs both
            ' bulk routines; these handlers are attached after the first fill, so populating the
            ' grid runs none of them.
            AddHandler HeaderCheckBox.MouseClick, AddressOf HeaderCheckBox_MouseClick
            AddHandler HeaderCheckBox.Click, AddressOf HeaderCheckBox_Click
            AddHandler DGVDocument.CellValueChanged, AddressOf DGVDocument_CellValueChanged
            AddHandler DGVDocument.CurrentCellDirtyStateChanged, AddressOf DGVDocument_CurrentCellDirtyStateChanged
            ' Mono's grid never raises CurrentCellDirtyStateChanged: a click on a box reaches the same handler.
            AddHandler DGVDocument.CellContentClick, AddressOf DGVDocument_CurrentCellDirtyStateChanged

            Call ToolTipAlert.SetToolTip(LblAlert, "ATTENZIONE! Codici Fiscali mancanti!")
            Call ToolTipAlert.SetToolTip(LblAlertAzienda, "ATTENZIONE! Codice Fiscale Azienda mancante!")

            ' Counters start at the row count, as if every row were ticked; the header is ticked
            ' only when rows exist.
            TotalCheckBoxes = DGVDocument.RowCount
            TotalCheckedBoxes = DGVDocument.RowCount

            '----------------------------------------------------
            'verifica se sono presenti Righe da esportare
            '-----------------------------------------------------
            If TotalCheckBoxes > 0 Then
                HeaderCheckBox.CheckState = CheckState.Checked
            Else
                HeaderCheckBox.CheckState = CheckState.Unchecked
            End If

            contaNONSelezionati = CheckBoxCount(DGVDocument, 0, False)

            LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVDocument, 0, True) & " - NON selezionati: " & contaNONSelezionati
            LblAlert.Visible = If(contaNONSelezionati > 0, True, False)

        Else
            MessageBox.Show("ParGen non trovato: " & myParGenConfig.ToString)
        End If

        Me.Refresh()
    End Sub


    #Region " Funzione di controllo selezione righe "
    ''' <summary>
    ''' Space runs the same bulk routine as a mouse click, but the selection labels are not
    ''' recounted on this path.
    ''' </summary>
    Private Sub HeaderCheckBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.Cursor = Cursors.WaitCursor : Me.Refresh()
        If e.KeyCode = Keys.Space Then
            Dim chkHeader As CheckBox = DirectCast(sender, CheckBox)
            HeaderCheckBoxClick(DGVDocument, chkHeader)
        End If
        Me.Cursor = Cursors.Arrow
    End Sub
    Private Sub HeaderCheckBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.Cursor = Cursors.WaitCursor : Me.Refresh()
        Dim chkHeader As CheckBox = DirectCast(sender, CheckBox)

        HeaderCheckBoxClick(DGVDocument, chkHeader)

        contaNONSelezionati = CheckBoxCount(DGVDocument, 0, False)

        LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVDocument, 0, True) & " - NON selezionati: " & contaNONSelezionati
        LblAlert.Visible = If(contaNONSelezionati > 0, True, False)

        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub HeaderCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Evento sul clic della riga d'intestazione
    ''' </summary>
    Private Sub HeaderCheckBox_Click(sender As Object, e As EventArgs)
        Me.Cursor = Cursors.WaitCursor : Me.Refresh()
        Dim chkHeader As CheckBox = DirectCast(sender, CheckBox)
        ' The parent is cast to DataGridView, so the header box must sit inside the grid when
        ' clicked or the cast throws.
        Dim gridView = DirectCast(chkHeader.Parent, DataGridView)
        isHeaderCheckBoxClicked = True

        ' Rows with a fiscal code take the header state; rows without one take the opposite state
        ' and turn coral.
        For Each dataGridViewRow As DataGridViewRow In gridView.Rows
            If (dataGridViewRow.Cells("ANCODFIS").Value.ToString.Trim.Length > 0) Then
                dataGridViewRow.Cells("TSRIMB").Value = chkHeader.Checked
            Else
                dataGridViewRow.Cells("TSRIMB").Value = Not chkHeader.Checked
                dataGridViewRow.DefaultCellStyle.BackColor = Color.Coral
            End If

        Next dataGridViewRow

        gridView.RefreshEdit()

        isHeaderCheckBoxClicked = False
        Me.Cursor = Cursors.Arrow

    End Sub

#End Region

    ''' <summary>
    ''' One handler serves both alert labels and picks the message by whether the label's name
    ''' contains AZIENDA.
    ''' </summary>
    Private Sub LblAlert_Click(sender As Object, e As EventArgs) Handles LblAlert.Click, LblAlertAzienda.Click
        Dim mLabel = DirectCast(sender, Label)

        If mLabel.Name.ToUpper.Contains("AZIENDA") Then
            MessageBox.Show("ATTENZIONE! Codice Fiscale Azienda mancante!" & Environment.NewLine &
                            "Nessuna esportazione consentita!" & Environment.NewLine &
                            "Aggiornare i <Dati Azienda> in PRIMO e riprovare!", "Avviso",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show("ATTENZIONE! Codici Fiscali mancanti!" & Environment.NewLine &
                            "Righe NON esportabili!", "Avviso",
                           MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


    End Sub


    '''<summary>
    ''' Evento sul clic della riga d'intestazione
    '''</summary>
    Private Sub HeaderCheckBoxClick(mDataGrid As DataGridView, mHCheckBox As CheckBox)
        ' Each cell write below still fires CellValueChanged, which ignores it while this flag is
        ' set; the counter is then set in one step.
        isHeaderCheckBoxClicked = True

        For Each dataGridViewRow As DataGridViewRow In mDataGrid.Rows
            Dim dataGridViewCheckBoxCell As DataGridViewCheckBoxCell = DirectCast(dataGridViewRow.Cells("TSRIMB"), DataGridViewCheckBoxCell)

            ' Ticking the header ticks rows with a fiscal code and clears and colours the rest;
            ' unticking clears every row.
            If (mHCheckBox.Checked) Then
                If (dataGridViewRow.Cells("ANCODFIS").Value.ToString.Trim.Length > 0) Then
                    dataGridViewCheckBoxCell.Value = mHCheckBox.Checked
                Else
                    dataGridViewCheckBoxCell.Value = Not mHCheckBox.Checked
                    dataGridViewRow.DefaultCellStyle.BackColor = Color.Coral

                End If

            Else
                dataGridViewCheckBoxCell.Value = mHCheckBox.Checked
            End If

            mDataGrid.RefreshEdit()

        Next dataGridViewRow

        ' Select-all sets the counter to TotalCheckBoxes and clear-all to 0, matching the rule
        ' RowCheckBoxClick uses for the header.
        TotalCheckedBoxes = If(mHCheckBox.Checked, TotalCheckBoxes, 0)

        isHeaderCheckBoxClicked = False

    End Sub



    ''' <summary>
    ''' Keeps TotalCheckedBoxes within 0 to TotalCheckBoxes: with 5 rows all ticked, clearing one
    ''' gives 4 and unticks the header, and ticking it again gives 5 and ticks it; setting Checked
    ''' raises no Click, so no bulk routine runs.
    ''' </summary>
    Private Sub RowCheckBoxClick(mRowCheckBox As DataGridViewCheckBoxCell, mType As String)
        If mRowCheckBox IsNot Nothing Then


            If CBool(mRowCheckBox.Value) Then
                If TotalCheckedBoxes < TotalCheckBoxes Then TotalCheckedBoxes += 1
            ElseIf (TotalCheckedBoxes > 0) Then
                TotalCheckedBoxes -= 1
            End If

            If (TotalCheckedBoxes < TotalCheckBoxes) Then
                HeaderCheckBox.Checked = False
            Else
                HeaderCheckBox.Checked = True
            End If

        End If
    End Sub

    Private Sub DGVDocument_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        Dim gridView = DirectCast(sender, DataGridView)

        If (e.RowIndex = -1) Then
            Return
        End If

        ' Rows without a fiscal code are not counted; a DBNull value gives an empty string, while
        ' Nothing would make ToString throw.
        If gridView.Rows(e.RowIndex).Cells("ANCODFIS").Value.ToString.Trim.Length > 0 Then
            If (isHeaderCheckBoxClicked) Then
                Return
            End If

            ' The changed cell is cast to a checkbox cell, so this path expects only the checkbox
            ' column to change.
            RowCheckBoxClick(DirectCast(DGVDocument(e.ColumnIndex, e.RowIndex), DataGridViewCheckBoxCell), "")

        End If
    End Sub

    Private Sub DGVDocument_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        ' Commits a checkbox click at once, so CellValueChanged fires immediately rather than when
        ' the cell loses focus; any exception here is swallowed and leaves the labels unchanged.
        Try
            Dim gridView = DirectCast(sender, DataGridView)

            If TypeOf (gridView.CurrentCell) Is DataGridViewCheckBoxCell Then

                If gridView.CurrentRow.Cells("ANCODFIS").Value.ToString.Trim.Length > 0 Then

                    gridView.EndEdit()
                    gridView.InvalidateRow(gridView.CurrentRow.Index)

                    contaNONSelezionati = CheckBoxCount(DGVDocument, 0, False)

                    LblSelect.Text = "Selezionati: " & CheckBoxCount(DGVDocument, 0, True) & " - NON selezionati: " & contaNONSelezionati
                    LblAlert.Visible = If(contaNONSelezionati > 0, True, False)
                Else
                    ' CancelEdit restores the old value and clearing EditingCellValueChanged drops
                    ' the dirty mark, so the box stays as it was.
                    gridView.CancelEdit()
                    DirectCast(gridView.CurrentCell, DataGridViewCheckBoxCell).EditingCellValueChanged = False

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DGVDocument_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DGVDocument.DataError
        Dim gridView = DirectCast(sender, DataGridView)
        ' Grid data errors are rethrown instead of being handled here.
        e.ThrowException = True
    End Sub

    ''' <summary>
    ''' Returns rows whose Boolean column ColumnName is True; CopyToDataTable throws when no row
    ''' matches, and Field(Of Boolean) throws on a null value.
    ''' </summary>
    Function GetChecked(ByVal dtGridView As DataTable, ByVal ColumnName As String) As DataTable
        Dim dt As DataTable = (From Rows In dtGridView
                               Where Rows.Field(Of Boolean)(ColumnName) = True
                               Select Rows).CopyToDataTable

        Return dt
    End Function


    'Using a function
    Function CheckBoxCount(ByVal GridView As DataGridView, ByVal ColumnIndex As Integer, ByVal Checked As Boolean) As Integer

        ' Counts rows whose cell in ColumnIndex equals Checked; callers pass 0, and a DBNull value
        ' there makes the cast throw.
        Dim result = From Rows In GridView.Rows.Cast(Of DataGridViewRow)() _
                     Where DirectCast(Rows.Cells(ColumnIndex).Value, Boolean) = Checked

        Return result.Count
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub
End Class
