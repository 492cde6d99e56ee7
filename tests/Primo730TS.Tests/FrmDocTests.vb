Imports Primo_730TS

' The jobs of the 730 / Tessera Sanitaria window, run through FrmDoc on a Primo root of the test's own.
<Collection("Primo730TS")>
Public Class FrmDocTests

    ''' <summary>
    ''' Reads the TSRIMB box of every grid row in display order, so a test can compare the whole
    ''' selection with one array; it reads the value the cell holds, not what the box draws.
    ''' </summary>
    Private Shared Function Checked(root As PrimoRoot) As List(Of Boolean)
        Return root.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CBool(r.Cells("TSRIMB").Value)).ToList()
    End Function

    <Fact>
    Public Sub Load_ShowsCompanyAndTheMonthDocuments()
        Using root As New PrimoRoot()
            Dim form = root.Open()
            ' The path in the title is the PATH_DB that PrimoRoot writes into ParGen.cnf, so it
            ' shows the form took its database from that file.
            Assert.Equal("Primo - 730 Tessera Sanitaria    (" & root.Root & "\DB\Primo.mdb)", form.Text)
            ' Company fields come from the ANA_AZIENDE row whose code matches
            ' CODICE_ULTIMA_USATA=START in ParGen.cnf.
            Assert.Equal("01234567890", root.Ctl(Of TextBox)("TxtAZPIVAZI").Text)
            Assert.Equal("STDSTR80A01F205X", root.Ctl(Of TextBox)("TxtAZCODFISAZI").Text)
            ' the document type not sent to the Tessera Sanitaria (DDT) is left out
            Assert.Equal({"1", "1", "1", "2", "3"}, root.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("MVNUMDOC").Value.ToString()).ToArray())
            ' The grid has one row per document detail row: document 1 gives three, documents 2
            ' and 3 one each. Four are checked and one is not: the row of the customer with an
            ' empty tax code.
            Assert.Equal("Selezionati: 4 - NON selezionati: 1", root.Ctl(Of Label)("LblSelect").Text)
            ' Loading shows no message box when the configuration and company data are complete.
            Assert.Empty(root.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Extract_SelectsPrivateCustomersInBothModesAndDateRange()
        Using root As New PrimoRoot()
            root.Open()
            ' Row 3 is document 2, whose customer has no tax code, so it alone starts unchecked.
            Assert.Equal({True, True, True, False, True}, Checked(root))
            Assert.Equal(Color.Coral, root.Grid.Rows(3).DefaultCellStyle.BackColor)
            Assert.True(root.Ctl(Of Label)("LblAlert").Visible)

            ' An export log row for document serial 3, detail row 1, makes that row count as
            ' already sent.
            root.Exec("INSERT INTO STARTEXP_TS (MVSERIAL, CPROWNUM, EXPDATHOUR, LASTFILENAME, TIPOOPERAZIONE, TIPOSPESA) VALUES (3, 1, '20240105103000', 'x.csv', 'I', 'SR')")
            ' In the default "to export" mode, the logged row drops out and four rows remain.
            root.Click("BtnExtract")
            Assert.Equal(4, root.Grid.RowCount)
            root.Ctl(Of RadioButton)("RBEsportati").Checked = True
            root.Click("BtnExtract")
            ' The "exported" mode lists only rows present in STARTEXP_TS.
            Assert.Equal(1, root.Grid.RowCount)
            ' The 14-digit EXPDATHOUR stamp is shown as "yyyy-MM-dd HH.mm.ss".
            Assert.Equal("2024-01-05 10.30.00", root.Grid.Rows(0).Cells("LAST_EXPORT").Value)
            ' The grid shows V for a row already in the log, although the log row holds I.
            Assert.Equal("V", root.Grid.Rows(0).Cells("OPERAZIONE").Value)

            root.Ctl(Of RadioButton)("RBDaEsportare").Checked = True
            ' The range now ends on the first of the month. The four rows left are those dated
            ' that day; document 3 is already out as exported.
            root.Ctl(Of DateTimePicker)("DTPToDate").Value = New Date(Today.Year, Today.Month, 1)
            root.Click("BtnExtract")
            Assert.Equal({"1", "1", "1", "2"}, root.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("MVNUMDOC").Value.ToString()).ToArray())
            Assert.Equal("Selezionati: 3 - NON selezionati: 1", root.Ctl(Of Label)("LblSelect").Text)
        End Using
    End Sub

    ' A click on a row's box, as the grid's mouse handling passes it on.
    Private Shared Sub ToggleRow(grid As DataGridView, row As Integer)
        ' The current cell is moved to the row's box first, as a real click would, because the
        ' handler works on the current cell.
        grid.CurrentCell = grid.Rows(row).Cells("TSRIMB")
        ' OnCellContentClick is protected, so it is reached by reflection to raise
        ' CellContentClick as the grid's own mouse code does.
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(grid, {New DataGridViewCellEventArgs(0, row)})
        ' Lets work queued by the handler run before the test reads the grid.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Selection_RowsAndHeaderChangeTheCounts_RowsWithoutTaxCodeStayUnchecked()
        Using root As New PrimoRoot()
            root.Open()
            Dim label = root.Ctl(Of Label)("LblSelect")
            ' Unchecking one of document 1's rows moves one row from the selected count to the
            ' unselected count.
            ToggleRow(root.Grid, 1)
            Assert.Equal({True, False, True, False, True}, Checked(root))
            Assert.Equal("Selezionati: 3 - NON selezionati: 2", label.Text)
            ' Row 3 has no tax code, so the handler must refuse to check it.
            ToggleRow(root.Grid, 3)
            ' its box is drawn from its value (False) again
            Assert.False(DirectCast(root.Grid.Rows(3).Cells("TSRIMB"), DataGridViewCheckBoxCell).EditingCellValueChanged)
            ' Leaving the cell ends any pending edit; the values read afterwards show row 3 stayed
            ' unchecked.
            root.Grid.CurrentCell = root.Grid.Rows(0).Cells("ANDESCRI")
            Assert.Equal({True, False, True, False, True}, Checked(root))

            ' the header box, with no current row: unchecked clears every row, checked selects the rows with a tax code
            root.Grid.CurrentCell = Nothing
            ' The select-all box is a CheckBox placed among the grid's own child controls, found
            ' by its name.
            Dim header = root.Grid.Controls.OfType(Of CheckBox).Single(Function(c) c.Name = "SelectAll")
            ' OnMouseClick is protected on Control and is called by reflection. Checked is set
            ' before each call, so the handler sees the state the click would have left.
            Dim mouseClick = GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            header.Checked = False
            mouseClick.Invoke(header, {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
            ' Unchecking the header clears every row, including rows with a tax code: 0 selected,
            ' 5 not.
            Assert.Equal("Selezionati: 0 - NON selezionati: 5", label.Text)
            header.Checked = True
            mouseClick.Invoke(header, {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
            ' Checking the header selects only the rows whose customer has a tax code.
            Assert.Equal({True, True, True, False, True}, Checked(root))
            Assert.Equal("Selezionati: 4 - NON selezionati: 1", label.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CompanyData_ReloadedAndAnEmptyTaxCodeBlocksTheExport()
        Using root As New PrimoRoot()
            root.Open()
            ' The alert stays hidden while the company has a tax code.
            Assert.False(root.Ctl(Of Label)("LblAlertAzienda").Visible)
            ' The change is made straight in the database; the form sees it only after
            ' BtnReadDatiAzienda reloads the company.
            root.Exec("UPDATE ANA_AZIENDE SET AZPIVAZI = '99988877766', AZCODFISAZI = ''")
            root.Click("BtnReadDatiAzienda")
            Assert.Equal("99988877766", root.Ctl(Of TextBox)("TxtAZPIVAZI").Text)
            Assert.True(root.Ctl(Of Label)("LblAlertAzienda").Visible)

            root.Click("BtnMenuWriteCSV")
            ' A single message means the export stops before asking for confirmation.
            Assert.StartsWith("ATTENZIONE! C.F. Azienda mancante!", Assert.Single(root.Messages))
            ' Nothing is written: no Export folder and no log rows.
            Assert.False(Directory.Exists(Path.Combine(root.Root, "Export")))
            Assert.Empty(root.Rows("SELECT * FROM STARTEXP_TS"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportCsv_WritesCheckedRowsPerDocumentAndExpenseType_AndLogsThem()
        Using root As New PrimoRoot()
            root.Open()
            root.Click("BtnMenuWriteCSV")
            ' The default Yes answer from Open confirms this question, and the export then shows
            ' no further box.
            Assert.Equal({"Procedere con la creazione del file CSV delle righe selezionate?"}, root.Messages)

            Dim csv = Assert.Single(Directory.GetFiles(Path.Combine(root.Root, "Export", "Export_TesseraSanitaria"), "ExportTS_*.csv"))
            ' The text after "ExportTS_" is the stamp that the log stores in EXPDATHOUR.
            Dim stamp = Path.GetFileNameWithoutExtension(csv).Substring("ExportTS_".Length)
            Dim day1 = New Date(Today.Year, Today.Month, 1).ToString("dd/MM/yyyy")
            Dim day2 = New Date(Today.Year, Today.Month, 2).ToString("dd/MM/yyyy")
            ' Lines are grouped per document and expense type. Document 1's two SR rows add up, 80
            ' + 10 = 90,00, with flag 2; its TK row gives 20,50 with flag 1. Document 2 is
            ' unchecked and absent. Amounts use a comma and two decimals.
            Assert.Equal({"CFPROPRIETARIO;DATAEMISSIONE;DISPOSITIVO;NRDOCUMENTO;DATAPAGAMENTO;PAGAMENTOANTICIPATO;OPERAZIONE;CFCITTADINO;SPESA;FLAGTIPOSPESA;IMPORTO;RIMBORSODATAEMISSIONE;RIMBORSONRDISPOSITIVO;RIMBORSONRDOCUMENTO;RIMBORSODISPOSITIVO",
                          "STDSTR80A01F205X;" & day1 & ";1;1;" & day1 & ";;I;VRDNNA75B41F205X;SR;2;90,00;;;;",
                          "STDSTR80A01F205X;" & day1 & ";1;1;" & day1 & ";;I;VRDNNA75B41F205X;TK;1;20,50;;;;",
                          "STDSTR80A01F205X;" & day2 & ";1;3;" & day2 & ";;I;VRDNNA75B41F205X;SR;2;50,00;;;;"}, File.ReadAllLines(csv))
            ' The log keeps one row per detail row sent, so the two SR rows of document 1 that
            ' share a CSV line are logged separately.
            Assert.Equal({"1|1|I|SR", "1|2|I|TK", "1|3|I|SR", "3|1|I|SR"}, root.Rows("SELECT MVSERIAL, CPROWNUM, TIPOOPERAZIONE, TIPOSPESA FROM STARTEXP_TS ORDER BY MVSERIAL, CPROWNUM").ToArray())
            ' Every logged row carries the same stamp and file name.
            Assert.Equal({stamp & "|" & Path.GetFileName(csv)}, root.Rows("SELECT DISTINCT EXPDATHOUR, LASTFILENAME FROM STARTEXP_TS").ToArray())
            ' extracted again: only the row that could not be exported is left to export
            Assert.Equal(1, root.Grid.RowCount)
            ' After the export the grid is extracted again. Only document 2's row remains, since
            ' it was not checked.
            Assert.Equal("Poliambulatorio Srl", root.Grid.Rows(0).Cells("ANDESCRI").Value)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutParGen_TellsItAndStillOpens()
        ' No ParGen.cnf is written for this root.
        Using root As New PrimoRoot(withParGen:=False)
            Dim form = root.Open()
            ' The missing-file message names the full path the program looked for.
            Assert.Equal({"ParGen non trovato: " & root.Root & "\ParGen.cnf"}, root.Messages)
            Assert.True(form.Visible)
            ' With no configuration, the form opens with an empty grid.
            Assert.Equal(0, root.Grid.RowCount)
        End Using
    End Sub

End Class
