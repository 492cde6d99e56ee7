Imports System.ServiceModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Xml.Serialization
Imports System.Globalization

''' <summary>
''' Reads company settings and document lines from a Jet 4.0 database through OLE DB, and fills the
''' DataGridView used to pick lines for export. DocumentExportTS builds one SELECT over tables whose
''' names start with the company code, and the position of each column in it is a contract.
''' FormattaGriglia binds that table and sets up grid columns 0 to 33 by index. CreateTableFromGrid
''' copies grid columns 16 to 30 of checked rows into a summed table. AddExportRow writes checked
''' rows to EXP_TS, and the next DocumentExportTS call reads them back through its latest-export
''' subquery, which turns OPERAZIONE from 'I' into 'V'. Each query method opens the given connection
''' if it is closed and closes it before returning normally.
''' </summary>
Public Class clsData


    'CLASSE DI UTILIZZO DEI DATI
    'TUTTE LE FUNZIONI CHE UTILIZZANO DATI DEL SOFTWARE E MENU
    Private m_nomeFileDbLocal As String      'dati azienda
    Private m_nomeFileDbRemote As String
    Public m_ConnectionRemote As OleDbConnection
    ''' <summary>
    ''' Created only by the one-argument constructor, and the connection FormattaGriglia passes to
    ''' DocumentExportTS. The query methods open it on demand and close it again, so its State is
    ''' normally Closed between calls.
    ''' </summary>
    Public m_ConnectionLocal As OleDbConnection
    Public ctrlEmailAddress As New StringExtensionMethods

    ''' <summary>
    ''' Leaves m_ConnectionLocal as Nothing, so FormattaGriglia can only be used on an instance
    ''' built with the database file constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only builds the connection object; no connection is opened here, and the file path is not
    ''' checked until the first query calls Open.
    ''' </summary>
    Public Sub New(nomeFileDb As String)
        m_nomeFileDbLocal = nomeFileDb
        ' The path is concatenated into the connection string unquoted, so a path containing a
        ' semicolon would be read as an extra connection-string key.
        m_ConnectionLocal = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_nomeFileDbLocal & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;")
    End Sub


    ''' <summary>
    ''' Looks up one company by code in ANA_AZIENDE and flattens the result into a list of strings.
    ''' Of the six columns selected, only columns 0 to 2 are read. Each matching row therefore
    ''' appends three entries, so one company gives a list of length 3 and an unknown code gives an
    ''' empty list. A database error is rethrown, while any other exception makes the function
    ''' return Nothing.
    ''' </summary>
    Public Shared Function UserMailUp(mConnLocal As OleDbConnection, mCodAzienda As String) As List(Of String)
        Dim mSQLQuery As String = ""
        Dim mOleDbCmd As OleDbCommand
        Dim mDatareader As OleDbDataReader
        Dim result As New List(Of String)
        Try
            mOleDbCmd = New OleDbCommand
            If mConnLocal.State = ConnectionState.Closed Then mConnLocal.Open()
            mSQLQuery = "Select AZMAILUPUSR, AZMAILUPPSW, AZMAILUPURL, AZMAILMITTEN, AZMAILINDMITT, AZMAILSMTP FROM ANA_AZIENDE " & _
                              "Where AZCODAZI=?"
            mOleDbCmd = New OleDbCommand(mSQLQuery, mConnLocal)
            ' The OLE DB provider binds parameters by position to the '?' placeholder, so the name
            ' here is only a label. A Nothing code is sent as an empty string instead of DBNull.
            mOleDbCmd.Parameters.AddWithValue("@AZCODAZI", If(mCodAzienda, ""))
            mDatareader = mOleDbCmd.ExecuteReader
            If mDatareader.HasRows Then
                While mDatareader.Read
                    ' Null fields become empty strings, so callers can index the list without null
                    ' checks. GetString still requires the column to be a text type.
                    result.Add(If(mDatareader.IsDBNull(0), "", mDatareader.GetString(0)))
                    result.Add(If(mDatareader.IsDBNull(1), "", mDatareader.GetString(1)))
                    result.Add(If(mDatareader.IsDBNull(2), "", mDatareader.GetString(2)))
                End While
            End If
            mDatareader.Close()
            mOleDbCmd.Dispose()
            mOleDbCmd = Nothing
            mConnLocal.Close()
            Return result
        Catch ex As OleDbException
            Throw ex
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup pattern as UserMailUp, but it returns the two fiscal identifier columns. Each
    ''' matching row appends two entries, an unknown code gives an empty list, and a non-database
    ''' exception gives Nothing.
    ''' </summary>
    Public Shared Function CompanyInfo(mConnLocal As OleDbConnection, mCodAzienda As String) As List(Of String)
        Dim mSQLQuery As String = ""
        Dim mOleDbCmd As OleDbCommand
        Dim mDatareader As OleDbDataReader
        Dim result As New List(Of String)
        Try
            mOleDbCmd = New OleDbCommand
            If mConnLocal.State = ConnectionState.Closed Then mConnLocal.Open()
            mSQLQuery = "Select AZPIVAZI, AZCODFISAZI FROM ANA_AZIENDE " & _
                              "Where AZCODAZI=?"
            mOleDbCmd = New OleDbCommand(mSQLQuery, mConnLocal)
            mOleDbCmd.Parameters.AddWithValue("@AZCODAZI", If(mCodAzienda, ""))
            mDatareader = mOleDbCmd.ExecuteReader
            If mDatareader.HasRows Then
                While mDatareader.Read
                    result.Add(If(mDatareader.IsDBNull(0), "", mDatareader.GetString(0)))
                    result.Add(If(mDatareader.IsDBNull(1), "", mDatareader.GetString(1)))
                End While
            End If
            mDatareader.Close()
            mOleDbCmd.Dispose()
            mOleDbCmd = Nothing
            mConnLocal.Close()
            Return result
        Catch ex As OleDbException
            Throw ex
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'ESPORTAZIONI TS
    Public Function DocumentExportTS(mConnLocal As OleDbConnection, mCodAzienda As String, Optional mFromDta As String = "",
                                        Optional mToDta As String = "", Optional mCFProprietario As String = "",
                                        Optional mDocDaEsportare As Boolean = False, Optional mDocEsportati As Boolean = False) As DataTable
        Dim DsRecDocs As DataTable
        Dim SqlEsecute As String
        Dim mOleDbDataAdapt As OleDbDataAdapter

        DsRecDocs = New DataTable("DocumentTS730")
        ' The empty TSRIMB column only reserves ordinal 0 for the check box. Its text type is
        ' replaced after the fill.
        SqlEsecute = "SELECT DISTINCT '' as TSRIMB, " &
                "[" & mCodAzienda & "DOC_MAST].MVNUMDOC, " &
                "[" & mCodAzienda & "DOC_MAST].MVDATDOC, " &
                "[" & mCodAzienda & "CONTI].ANCODICE, " &
                "[" & mCodAzienda & "CONTI].ANDESCRI, " &
                "[" & mCodAzienda & "CONTI].ANCODFIS, " &
                "[" & mCodAzienda & "DOC_DETT].MVVALRIG, " &
                "[" & mCodAzienda & "DOC_MAST].MVTIPDOC, " &
                "[" & mCodAzienda & "DOC_MAST].MVSERIAL, " &
                "[" & mCodAzienda & "CONTI].ANPARIVA, " &
                "[" & mCodAzienda & "ART_ICOL].ARTIPSPE, " &
                "[" & mCodAzienda & "DOC_DETT].MVCODART, " &
                "[" & mCodAzienda & "DOC_DETT].MVDESART, " &
                "[" & mCodAzienda & "DOC_DETT].MVPESRIS, " &
                "[" & mCodAzienda & "DOC_DETT].MVPRZNET, " &
                "'' AS MVTSPROT, " &
                " '" & If(mCFProprietario, "").Replace("'", "''") & "' as CFPROPRIETARIO, " &
                "FORMAT ([" & mCodAzienda & "DOC_MAST].MVDATDOC, 'dd/mm/yyyy') as DATAEMISSIONE, " &
                "'1' AS DISPOSITIVO, " &
                " [" & mCodAzienda & "DOC_MAST].MVNUMDOC as NRDOCUMENTO, " &
                "Format([" & mCodAzienda & "DOC_MAST].MVDATDOC, 'dd/mm/yyyy') as DATAPAGAMENTO, " &
                "'' AS PAGAMENTOANTICIPATO, " &
                " IIF(TOP_EXPDATHOUR IS NULL,'I', 'V')  AS OPERAZIONE, " &
                " [" & mCodAzienda & "CONTI].ANCODFIS AS CFCITTADINO, " &
                " [" & mCodAzienda & "ART_ICOL].ARTIPSPE AS TIPOSPESA, " &
                "SWITCH([" & mCodAzienda & "ART_ICOL].ARTIPSPE = 'SR','2', " &
                "[" & mCodAzienda & "ART_ICOL].ARTIPSPE = 'TK','1', True, '') AS FLAGTIPOSPESA, " &
                " Format([" & mCodAzienda & "DOC_DETT].MVVALRIG, '####0.00') AS IMPORTO, " &
                "'' AS RIMBORSODATAEMISSIONE, " &
                " '' AS RIMBORSONRDISPOSITIVO, " &
                " '' AS RIMBORSONRDOCUMENTO, " &
                "'' AS RIMBORSODISPOSITIVO, " &
                "[" & mCodAzienda & "DOC_DETT].CPROWNUM, " &
                "(SELECT TOP 1 [" & mCodAzienda & "EXP_TS].EXPDATHOUR FROM [" & mCodAzienda & "EXP_TS]  " &
                "WHERE [" & mCodAzienda & "EXP_TS].MVSERIAL = [" & mCodAzienda & "DOC_DETT].MVSERIAL  AND " &
                "[" & mCodAzienda & "EXP_TS].CPROWNUM = [" & mCodAzienda & "DOC_DETT].CPROWNUM " &
                "Order by [" & mCodAzienda & "EXP_TS].EXPDATHOUR DESC) as TOP_EXPDATHOUR, " &
                "IIF(TOP_EXPDATHOUR IS NULL,'', " &
                "MID(TOP_EXPDATHOUR,1,4) & '-' &  " &
                "MID(TOP_EXPDATHOUR,5,2) & '-' & " &
                "MID(TOP_EXPDATHOUR,7,2) & ' ' & " &
                "MID(TOP_EXPDATHOUR,9,2) & '.' & " &
                "MID(TOP_EXPDATHOUR,11,2) & '.' & " &
                "MID(TOP_EXPDATHOUR,13,2)) " &
                " AS LAST_EXPORT " &
            " FROM " & mCodAzienda & "CONTI INNER JOIN " &
            "((" & mCodAzienda & "TIP_DOC INNER JOIN (" & mCodAzienda & "DOC_MAST INNER JOIN " & mCodAzienda & "DOC_DETT ON [" & mCodAzienda & "DOC_MAST].MVSERIAL = [" & mCodAzienda & "DOC_DETT].MVSERIAL) ON ([" & mCodAzienda & "TIP_DOC].TDFLVEAC = [" & mCodAzienda & "DOC_MAST].MVFLVEAC) AND ([" & mCodAzienda & "TIP_DOC].TDCATDOC = [" & mCodAzienda & "DOC_MAST].MVCATDOC) AND ([" & mCodAzienda & "TIP_DOC].TDTIPDOC = [" & mCodAzienda & "DOC_MAST].MVTIPDOC))  INNER JOIN " & mCodAzienda & "ART_ICOL ON [" & mCodAzienda & "DOC_DETT].MVCODART = [" & mCodAzienda & "ART_ICOL].ARCODICE) ON ([" & mCodAzienda & "CONTI].ANTIPCON = [" & mCodAzienda & "DOC_MAST].MVTIPCON) AND ([" & mCodAzienda & "CONTI].ANCODICE = [" & mCodAzienda & "DOC_MAST].MVCODCON) WHERE ([" & mCodAzienda & "TIP_DOC].TDFLRITS=1 AND [" & mCodAzienda & "ART_ICOL].ARTIPSPE<>'') "


        ' An empty string skips the bound. Otherwise the text is parsed with the current culture
        ' and written back month-first inside #...#, which is the form Jet expects for date
        ' literals.
        If (mFromDta.Length > 0) Then
            SqlEsecute += " AND [" & mCodAzienda & "DOC_MAST].MVDATDOC>=#" & Convert.ToDateTime(mFromDta).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "# "
        End If
        If (mToDta.Length > 0) Then
            SqlEsecute += " AND [" & mCodAzienda & "DOC_MAST].MVDATDOC<=#" & Convert.ToDateTime(mToDta).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "# "
        End If


        ' Adds a filter only when exactly one flag is set: this branch keeps lines with no EXP_TS
        ' record. When both flags are True or both are False, no export-state filter is added and
        ' all lines are returned.
        If (mDocDaEsportare = True And mDocEsportati = False) Then
            SqlEsecute += " AND " &
                " ((SELECT TOP 1 [" & mCodAzienda & "EXP_TS].EXPDATHOUR " &
                "FROM [" & mCodAzienda & "EXP_TS]  " &
                "WHERE [" & mCodAzienda & "EXP_TS].MVSERIAL = [" & mCodAzienda & "DOC_DETT].MVSERIAL  AND " &
                "[" & mCodAzienda & "EXP_TS].CPROWNUM = [" & mCodAzienda & "DOC_DETT].CPROWNUM " &
                "Order by [" & mCodAzienda & "EXP_TS].EXPDATHOUR DESC) " &
                " IS NULL) "
        End If
        ' The opposite filter: it keeps only lines that already have at least one EXP_TS record.
        If (mDocEsportati = True And mDocDaEsportare = False) Then
            SqlEsecute += " AND " &
                " ((SELECT TOP 1 [" & mCodAzienda & "EXP_TS].EXPDATHOUR " &
                "FROM [" & mCodAzienda & "EXP_TS]  " &
                "WHERE [" & mCodAzienda & "EXP_TS].MVSERIAL = [" & mCodAzienda & "DOC_DETT].MVSERIAL  AND " &
                "[" & mCodAzienda & "EXP_TS].CPROWNUM = [" & mCodAzienda & "DOC_DETT].CPROWNUM " &
                "Order by [" & mCodAzienda & "EXP_TS].EXPDATHOUR DESC) " &
                " IS NOT NULL)"
        End If

        ' Sorting by date, then type, serial, number and expense type keeps the lines of one
        ' document together in the grid.
        SqlEsecute += " ORDER BY [" & mCodAzienda & "DOC_MAST].MVDATDOC, [" & mCodAzienda & "DOC_MAST].MVTIPDOC, [" & mCodAzienda & "DOC_MAST].MVSERIAL, " &
                        " [" & mCodAzienda & "DOC_MAST].MVNUMDOC, [" & mCodAzienda & "ART_ICOL].ARTIPSPE"


        If (mConnLocal.State = ConnectionState.Closed) Then
            mConnLocal.Open()
        End If
        mOleDbDataAdapt = New OleDbDataAdapter(SqlEsecute, mConnLocal)
        mOleDbDataAdapt.Fill(DsRecDocs)
        ' TSRIMB comes as text (''): the grid's check box column bound to it needs Boolean values.
        DsRecDocs.Columns.Remove("TSRIMB")
        ' Every row starts with DBNull in the new Boolean column. FormattaGriglia later sets each
        ' cell to True or False from the customer's fiscal data.
        DsRecDocs.Columns.Add("TSRIMB", GetType(Boolean)).SetOrdinal(0)
        mOleDbDataAdapt.Dispose()
        mConnLocal.Close()
        Return DsRecDocs
    End Function

    ''' <summary>
    ''' Runs a customer filter whose SQL text is stored in the FLFRASQL column of the table named by
    ''' mTabFilter, for the row whose FLCODICE matches. If several rows match, the text from the
    ''' last one read is used. If none match, the result is an empty table with no columns.
    ''' </summary>
    Public Function CustomerFromSpecialFilter(mConnLocal As OleDbConnection, mTabFilter As String, mCodFilter As String) As DataTable
        Dim DsRecDocs As DataTable
        Dim SqlExec As String = ""
        Dim SqlExecute As String
        Dim cmd As OleDbCommand
        Dim reader As OleDbDataReader
        Dim SqlToExec As String
        Dim SqlReplace As String
        Dim mOleDbDataAdapt As OleDbDataAdapter
        DsRecDocs = New DataTable("SpecialFilterCustomer")
        'Estrazione Stringa sql del filtro
        SqlToExec = "Select FLFRASQL FROM " & mTabFilter & "  WHERE FLCODICE = ?"
        If (mConnLocal.State = ConnectionState.Closed) Then
            mConnLocal.Open()
        End If
        cmd = New OleDbCommand
        cmd = New OleDbCommand(SqlToExec, mConnLocal)
        cmd.Parameters.AddWithValue("@FLCODICE", If(mCodFilter, ""))
        reader = cmd.ExecuteReader
        If reader.HasRows Then
            While reader.Read()
                SqlExec = reader(0).ToString
                'Modifica stringa sql per visualizzare il codice cliente 
                SqlReplace = SqlExec.Insert(8, "'' as ANSELECT,")
                SqlExec = SqlReplace
            End While
        End If
        reader.Close()
        cmd.Dispose()
        cmd = Nothing

        ' The stored statement is run as is on the same connection, so the filter text decides
        ' which tables and columns come back.
        If (SqlExec.Length > 0) Then
            mOleDbDataAdapt = New OleDbDataAdapter(SqlExec, mConnLocal)
            mOleDbDataAdapt.Fill(DsRecDocs)
            mOleDbDataAdapt.Dispose()
        End If
        mConnLocal.Close()
        Return DsRecDocs
    End Function

    ''' <summary>
    ''' Lists the filters from the company's FILSPE_CLI table that are valid today (FLDAT_DA on or
    ''' before today and FLDAT_AL on or after), leaving out any with empty SQL text. The list is
    ''' sorted by description and includes a display column in the form "(code) description".
    ''' </summary>
    Public Shared Function SpecialFilterFields(mConnLocal As OleDbConnection, mCodAzienda As String) As DataTable
        Dim DsRecDocs As DataTable
        Dim SqlExecute As String
        Dim mOleDbDataAdapter As OleDbDataAdapter
        ' The format uses literal dashes and numeric fields only, so the month-first date literal
        ' is built the same way in every culture.
        Dim A As [String] = DateTime.Now.ToString("MM-dd-yyyy")
        DsRecDocs = New DataTable("SpecialFilterMail")
        SqlExecute = "SELECT FLCODICE,FLDESCRI,FLFRASQL, '('+FLCODICE+') '+FLDESCRI as DESCRICOMPLETA FROM    [" & mCodAzienda & "FILSPE_CLI]" &
                    " WHERE  FLDAT_DA <= #" & A & "# AND FLDAT_AL >= #" & A & "#" &
                    " AND   FLFRASQL <>'' ORDER BY FLDESCRI"
        If (mConnLocal.State = ConnectionState.Closed) Then
            mConnLocal.Open()
        End If
        mOleDbDataAdapter = New OleDbDataAdapter(SqlExecute, mConnLocal)
        mOleDbDataAdapter.Fill(DsRecDocs)
        mOleDbDataAdapter.Dispose()
        mConnLocal.Close()
        Return DsRecDocs
    End Function

    'FORMATTAZIONE GRIGLIA TS
    Public Sub FormattaGriglia(mGridView As DataGridView, mCodAzienda As String, mTopCheckBox As CheckBox,
                               mCodFilter As String, mFromData As String, mToData As String, Optional mCFProprietario As String = "",
                               Optional mDocDaEsportare As Boolean = False, Optional mDocEsportati As Boolean = False)

        With mGridView
            .DataBindings.Clear()
            .DataSource = Nothing
            .DataMember = Nothing

            .Rows.Clear()
            .Columns.Clear()
            .RowHeadersVisible = False
            .Refresh()
            ' With AutoGenerateColumns, each grid column is named after its data column (for
            ' example MVSERIAL or ANCODFIS). SumTotal_TipoSpesa and the row loop below look cells
            ' up by those names.
            .DataSource = Me.DocumentExportTS(m_ConnectionLocal, mCodAzienda, mFromData, mToData, mCFProprietario, mDocDaEsportare, mDocEsportati)
            .VirtualMode = True
            .AutoGenerateColumns = True
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True

            .Columns(0).Visible = True
            .Columns(0).Name = "TSRIMB"
            .Columns(0).HeaderText = "TS Rimb."
            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

            .Columns(1).Visible = True
            .Columns(1).HeaderText = "Nr. Doc"
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(1).Resizable = DataGridViewTriState.True

            .Columns(2).Visible = True
            .Columns(2).HeaderText = "Data Doc."
            .Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.NotSet
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(2).Resizable = DataGridViewTriState.True

            .Columns(3).Visible = True
            .Columns(3).HeaderText = "Cod.Cli."
            .Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .Columns(3).Resizable = DataGridViewTriState.True

            .Columns(4).Visible = True
            .Columns(4).HeaderText = "Cliente"
            .Columns(4).Resizable = DataGridViewTriState.True

            .Columns(5).Visible = True
            .Columns(5).HeaderText = "Cod. Fisc."
            .Columns(5).Resizable = DataGridViewTriState.True

            .Columns(6).Visible = True
            .Columns(6).HeaderText = "Importo"
            .Columns(6).DefaultCellStyle.Format = "n"
            .Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(6).Resizable = DataGridViewTriState.True

            .Columns(7).Visible = False
            .Columns(7).HeaderText = "MVTIPDOC"
            .Columns(7).Resizable = DataGridViewTriState.True

            .Columns(8).Visible = False
            .Columns(8).HeaderText = "MVSERIAL"
            .Columns(8).Resizable = DataGridViewTriState.True

            .Columns(9).Visible = False
            .Columns(9).HeaderText = "ANPARIVA"
            .Columns(9).Resizable = DataGridViewTriState.True

            .Columns(10).Visible = True
            .Columns(10).HeaderText = "Tipo Spesa"
            .Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(10).Resizable = DataGridViewTriState.True

            .Columns(11).Visible = True
            .Columns(11).HeaderText = "Articolo"
            .Columns(11).Resizable = DataGridViewTriState.True

            .Columns(12).Visible = True
            .Columns(12).HeaderText = "Descrizione"
            .Columns(12).Resizable = DataGridViewTriState.True

            .Columns(13).Visible = True
            .Columns(13).HeaderText = "Q.tà"
            .Columns(13).DefaultCellStyle.Format = "n"
            .Columns(13).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(13).Resizable = DataGridViewTriState.True

            .Columns(14).Visible = False
            .Columns(14).HeaderText = "MVPRZNET"
            .Columns(14).DefaultCellStyle.Format = "n"
            .Columns(14).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(14).Resizable = DataGridViewTriState.True

            .Columns(15).Visible = False
            .Columns(15).HeaderText = "MVTSPROT"
            .Columns(15).Resizable = DataGridViewTriState.True

            'Nel file xml_123456x
            .Columns(16).Visible = False
            .Columns(16).HeaderText = "CFPROPRIETARIO"
            .Columns(16).Resizable = DataGridViewTriState.True

            .Columns(17).Visible = False
            .Columns(17).HeaderText = "DATA EMISSIONE"
            .Columns(17).Resizable = DataGridViewTriState.True

            .Columns(18).Visible = False
            .Columns(18).HeaderText = "DISPOSITIVO"
            .Columns(18).Resizable = DataGridViewTriState.True

            .Columns(19).Visible = False
            .Columns(19).HeaderText = "NRDOCUMENTO"
            .Columns(19).Resizable = DataGridViewTriState.True

            .Columns(20).Visible = False
            .Columns(20).HeaderText = "DATA PAGAMENTO"
            .Columns(20).Resizable = DataGridViewTriState.True

            .Columns(21).Visible = False
            .Columns(21).HeaderText = "PAGAMENTO ANTICIPATO"
            .Columns(21).Resizable = DataGridViewTriState.True

            .Columns(22).Visible = False
            .Columns(22).HeaderText = "OPERAZIONE"
            .Columns(22).Resizable = DataGridViewTriState.True

            .Columns(23).Visible = False
            .Columns(23).HeaderText = "CF CITTADINO"
            .Columns(23).Resizable = DataGridViewTriState.True

            .Columns(24).Visible = False
            .Columns(24).HeaderText = "SPESA"
            .Columns(24).Resizable = DataGridViewTriState.True

            .Columns(25).Visible = False
            .Columns(25).HeaderText = "FLAG TIPO SPESA"
            .Columns(25).Resizable = DataGridViewTriState.True

            .Columns(26).Visible = False
            .Columns(26).HeaderText = "IMPORTO"
            .Columns(26).Resizable = DataGridViewTriState.True

            .Columns(27).Visible = False
            .Columns(27).HeaderText = "RIMBORSO DATA EMISSIONE"
            .Columns(27).Resizable = DataGridViewTriState.True

            .Columns(28).Visible = False
            .Columns(28).HeaderText = "RIMBORSO NR DISPOSITIVO"
            .Columns(28).Resizable = DataGridViewTriState.True

            .Columns(29).Visible = False
            .Columns(29).HeaderText = "RIMBORSO NR DOCUMENTO"
            .Columns(29).Resizable = DataGridViewTriState.True

            .Columns(30).Visible = False
            .Columns(30).HeaderText = "RIMBORSO DISPOSITIVO"
            .Columns(30).Resizable = DataGridViewTriState.True

            .Columns(31).Visible = False
            .Columns(31).HeaderText = "CPROWNUM"
            .Columns(31).Resizable = DataGridViewTriState.True

            .Columns(32).Visible = False
            .Columns(32).HeaderText = "TOP_EXPDATHOUR"
            .Columns(32).Resizable = DataGridViewTriState.True

            .Columns(33).Visible = True
            .Columns(33).HeaderText = "ULTIMA ESPORTAZIONE"
            .Columns(33).Resizable = DataGridViewTriState.True

            .MultiSelect = True
            .DefaultCellStyle.BackColor = Color.White
            .DefaultCellStyle.ForeColor = Color.DarkBlue
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False


            Dim BoolAuto As Integer = 0
            .Columns.Remove("TSRIMB")
            AddColumnsCheckBox(mGridView, 0, "TSRIMB")
            AddHeaderCheckBox(mGridView, mTopCheckBox)
            ' Column 0 is skipped, so the check box keeps its fixed width and stays editable.
            ' Every other column becomes read-only. Only columns 4 (customer name) and 12 (line
            ' description) stretch to fill the remaining width.
            For iL = 1 To .Columns.Count - 1
                Select Case iL
                    Case 4, 12
                        BoolAuto = 1
                    Case Else
                        BoolAuto = 0
                End Select
                ' BoolAuto is an Integer, and any non-zero value converts to True in this test.
                If BoolAuto Then
                    .Columns(iL).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Else
                    .Columns(iL).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                End If
                .Columns(iL).Resizable = DataGridViewTriState.True
                .Columns(iL).ReadOnly = True
            Next

            ' Seleziona le righe con codice fiscale e senza partita IVA
            Dim FirstRow As Integer = -1
            Dim CusCells As DataGridViewCheckBoxCell

            ' Calling ToString on a DBNull cell value gives "", so a null fiscal code counts as
            ' blank. A row is pre-checked only when it has a fiscal code and no VAT number. For
            ' example, a fiscal code with an empty VAT number is checked, and a row with both
            ' filled is left unchecked and colored.
            For II = 0 To (.RowCount - 1)
                CusCells = .Rows(II).Cells("TSRIMB")
                If .Rows(II).Cells("ANCODFIS").Value.ToString.Trim.Length > 0 And _
                    .Rows(II).Cells("ANPARIVA").Value.ToString.Trim.Length = 0 Then
                    CusCells.Value = CusCells.TrueValue
                Else
                    CusCells.Value = CusCells.FalseValue
                    .Rows(II).DefaultCellStyle.BackColor = Color.Coral
                    .Rows(II).ReadOnly = False
                    If FirstRow = -1 Then
                        ' Only the first unchecked row is scrolled to, so the user sees the first
                        ' row that needs attention.
                        .FirstDisplayedScrollingRowIndex = II
                        FirstRow = II
                    End If
                End If
            Next II
            .Refresh()
            ' Commits any pending cell edit, so the check box values set in the loop are in the
            ' bound table before the caller reads the grid.
            .EndEdit()
        End With

    End Sub

    ''' <summary>
    ''' Inserts a two-state check box column bound to mNomeColonna at mPosizione. Any exception
    ''' while building or inserting the column is swallowed, so a failure leaves the grid without
    ''' the column and gives no signal.
    ''' </summary>
    Private Sub AddColumnsCheckBox(custDataGridView As DataGridView, mPosizione As Integer, mNomeColonna As String)
        Try
            Dim checkBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()

            '' Set CheckBox Column Properties.
            With checkBoxColumn
                .DataPropertyName = mNomeColonna
                .Name = mNomeColonna
                .HeaderText = ""
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .ReadOnly = False
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ' A fixed 30-pixel width that cannot be resized keeps the header check box
                ' positioned by AddHeaderCheckBox lined up with this column.
                .Resizable = DataGridViewTriState.[False]
                .Width = 30
                .FalseValue = False
                .TrueValue = True
                .IndeterminateValue = False
                ' Freezing keeps the selection column visible while the grid is scrolled sideways.
                .Frozen = True
            End With

            custDataGridView.Columns.Insert(mPosizione, checkBoxColumn)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Places an external CheckBox over the header of the grid's first column by adding it as a
    ''' child control of the grid. Its position is calculated once, so it does not follow later
    ''' changes to column widths.
    ''' </summary>
    Private Sub AddHeaderCheckBox(custDataGridView As DataGridView, mHCheckBox As CheckBox)

        ' Get the column header cell bounds and 
        ' calculate the position of the CheckBox.
        Dim rect As Rectangle = custDataGridView.GetCellDisplayRectangle(0, -1, True)

        ' The box is moved a quarter of the column width to the right. With X = 0 and a width of
        ' 30, the result is CInt(7.5) = 8, because CInt rounds halves to the even integer.
        rect.X = CInt(rect.Location.X + (rect.Width / 4))
        rect.Y = 5

        ' Set CheckBox Properties.    
        mHCheckBox.Size = New Size(15, 15)
        mHCheckBox.Location = rect.Location

        custDataGridView.Controls.Add(mHCheckBox)
    End Sub

    ''' <summary>
    ''' Builds a check box column headed "Sel." with a red cell background, binds it to
    ''' m_HeaderText, and inserts it at m_indexCol. DisplayIndex is set before the insert, and the
    ''' grid adjusts it when the column is added.
    ''' </summary>
    Private Sub AddCheckBoxColumn(m_dgv As DataGridView, m_indexCol As Integer, m_HeaderText As String)

        Dim checkboxcolumn As New DataGridViewCheckBoxColumn
        With checkboxcolumn
            .DataPropertyName = m_HeaderText
            .HeaderText = "Sel."
            .Name = m_HeaderText
            .FlatStyle = FlatStyle.Standard
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .ThreeState = False
            .Width = 200
            .CellTemplate = New DataGridViewCheckBoxCell()
            .CellTemplate.Style.BackColor = Color.Red
            .TrueValue = True
            .FalseValue = False
            .DisplayIndex = m_indexCol
            m_dgv.Columns.Insert(m_indexCol, checkboxcolumn)
        End With
    End Sub

    ' Converte la grid in Datatable 
    Public Function CreateTableFromGrid(mGrid As DataGridView) As DataTable
        '### FALSO ALLARME ###
        'AVVISO: inserire controllo qualora l'eccezione dovesse essere sollevata nonostante le dovute verifiche.	'A53 - CWE-252: Unchecked Return Value
        Dim NewTable As New DataTable
        ' Columns are filled by position, not by name: grid column 16 goes to index 0 here, and so
        ' on up to grid column 30, which goes to index 14. The order of these Add calls must match
        ' the grid. SPESA here receives the grid column named TIPOSPESA.
        NewTable.Columns.Add("CFPROPRIETARIO", Type.GetType("System.String"))
        NewTable.Columns.Item("CFPROPRIETARIO").Caption = "CFPROPRIETARIO"
        NewTable.Columns.Add("DATAEMISSIONE", Type.GetType("System.String"))
        NewTable.Columns.Item("DATAEMISSIONE").Caption = "DATA EMISSIONE"
        NewTable.Columns.Add("DISPOSITIVO", Type.GetType("System.String"))
        NewTable.Columns.Item("DISPOSITIVO").Caption = "DISPOSITIVO"
        NewTable.Columns.Add("NRDOCUMENTO", Type.GetType("System.String"))
        NewTable.Columns.Item("NRDOCUMENTO").Caption = "NR DOCUMENTO"
        NewTable.Columns.Add("DATAPAGAMENTO", Type.GetType("System.String"))
        NewTable.Columns.Item("DATAPAGAMENTO").Caption = "DATA PAGAMENTO"
        NewTable.Columns.Add("PAGAMENTOANTICIPATO", Type.GetType("System.String"))
        NewTable.Columns.Item("PAGAMENTOANTICIPATO").Caption = "PAGAMENTO ANTICIPATO"
        NewTable.Columns.Add("OPERAZIONE", Type.GetType("System.String"))
        NewTable.Columns.Item("OPERAZIONE").Caption = "OPERAZIONE"
        NewTable.Columns.Add("CFCITTADINO", Type.GetType("System.String"))
        NewTable.Columns.Item("CFCITTADINO").Caption = "C.F.CITTADINO"
        NewTable.Columns.Add("SPESA", Type.GetType("System.String"))
        NewTable.Columns.Item("SPESA").Caption = "TIPO SPESA"
        NewTable.Columns.Add("FLAGTIPOSPESA", Type.GetType("System.String"))
        NewTable.Columns.Item("FLAGTIPOSPESA").Caption = "FLAG TIPO SPESA"
        ' IMPORTO is typed Double so that the LINQ grouping below can sum it with Field(Of
        ' Double).
        NewTable.Columns.Add("IMPORTO", Type.GetType("System.Double"))
        NewTable.Columns.Item("IMPORTO").Caption = "IMPORTO"
        NewTable.Columns.Add("RIMBORSODATAEMISSIONE", Type.GetType("System.String"))
        NewTable.Columns.Item("RIMBORSODATAEMISSIONE").Caption = "RIMBORSO DATA EMISSIONE"
        NewTable.Columns.Add("RIMBORSONRDISPOSITIVO", Type.GetType("System.String"))
        NewTable.Columns.Item("RIMBORSONRDISPOSITIVO").Caption = "RIMBORSO NR DISPOSITIVO"
        NewTable.Columns.Add("RIMBORSONRDOCUMENTO", Type.GetType("System.String"))
        NewTable.Columns.Item("RIMBORSONRDOCUMENTO").Caption = "RIMBORSO NR DOCUMENTO"
        NewTable.Columns.Add("RIMBORSODISPOSITIVO", Type.GetType("System.String"))
        NewTable.Columns.Item("RIMBORSODISPOSITIVO").Caption = "RIMBORSO DISPOSITIVO"

        Dim iCol As Integer = 0
        Dim iFlag As Boolean = False
        Dim iSort As Integer

        For Each row As DataGridViewRow In mGrid.Rows
            Dim drXML As DataRow = NewTable.NewRow()
            For Each cell As DataGridViewCell In row.Cells
                ' A row qualifies when its check box is True or still DBNull, since
                ' DBNull.ToString is "". The test depends only on column 0, so it gives the same
                ' answer for every cell in a row, and iCol only advances for rows that are kept.
                If (row.Cells(0).Value.ToString = "True" OrElse row.Cells(0).Value.ToString = "") Then
                    If (cell.ColumnIndex >= 16 And cell.ColumnIndex < 31) Then
                        iFlag = True
                        If (Not cell.Value Is DBNull.Value) Then
                            Select Case cell.Value.GetType
                                Case Type.GetType("System.DateTime")
                                    drXML(iCol) = Convert.ToDateTime(cell.Value)
                                Case Type.GetType("System.Double")
                                    drXML(iCol) = Convert.ToDouble(cell.Value)
                                Case Type.GetType("System.String")
                                    drXML(iCol) = Convert.ToString(cell.Value)
                                Case Type.GetType("System.Int32")
                                    drXML(iCol) = Convert.ToInt32(cell.Value)
                                Case Type.GetType("System.Decimal")
                                    drXML(iCol) = Convert.ToDecimal(cell.Value)
                                Case Else
                            End Select
                            If mGrid.Columns(cell.ColumnIndex).Name = "IMPORTO" Then
                                ' Composite formatting applies a numeric format only to values
                                ' that implement IFormattable. The String passed here is therefore
                                ' written out unchanged, and the Double column converts that text
                                ' when it is assigned.
                                drXML(iCol) = String.Format("{0:####0,##}", cell.Value.ToString())
                            End If
                            iCol += 1
                        Else
                            drXML(iCol) = Convert.DBNull
                            iCol += 1
                        End If
                    End If
                Else
                    iFlag = False
                End If
            Next
            If iFlag Then
                NewTable.Rows.Add(drXML)
                ' iCol is reset only after a row is added. Rows that are skipped never increment
                ' it, so the next kept row still starts at 0.
                iCol = 0
            End If
        Next

        Dim Dt As New DataTable

        If NewTable.Rows.Count > 0 Then

            Dt = NewTable.Clone()
            ' The type of the clone's amount column can still be changed because the clone has no
            ' rows yet. Dt can then store the formatted total text.
            Dt.Columns("IMPORTO").DataType = Type.GetType("System.String")

            ' Groups on every column except IMPORTO and sums IMPORTO within each group. For
            ' example, two lines of one document with the same expense type and amounts of 10.00
            ' and 5.50 become one row with 15.5. The ordering on NRDOCUMENTO is textual, so "10"
            ' sorts before "9".
            Dim q = From r In NewTable
                    Group By CFPROPRIETARIO = r.Field(Of String)("CFPROPRIETARIO"), DATAEMISSIONE = r.Field(Of String)("DATAEMISSIONE"), DISPOSITIVO = r.Field(Of String)("DISPOSITIVO"),
                             NRDOCUMENTO = r.Field(Of String)("NRDOCUMENTO"), DATAPAGAMENTO = r.Field(Of String)("DATAPAGAMENTO"), PAGAMENTOANTICIPATO = r.Field(Of String)("PAGAMENTOANTICIPATO"),
                            OPERAZIONE = r.Field(Of String)("OPERAZIONE"), CFCITTADINO = r.Field(Of String)("CFCITTADINO"), SPESA = r.Field(Of String)("SPESA"),
                             FLAGTIPOSPESA = r.Field(Of String)("FLAGTIPOSPESA"), RIMBORSODATAEMISSIONE = r.Field(Of String)("RIMBORSODATAEMISSIONE"), RIMBORSONRDISPOSITIVO = r.Field(Of String)("RIMBORSONRDISPOSITIVO"),
                             RIMBORSONRDOCUMENTO = r.Field(Of String)("RIMBORSONRDOCUMENTO"), RIMBORSODISPOSITIVO = r.Field(Of String)("RIMBORSODISPOSITIVO") Into g = Group
                    Select CFPROPRIETARIO, DATAEMISSIONE, DISPOSITIVO, NRDOCUMENTO, DATAPAGAMENTO, PAGAMENTOANTICIPATO,
                             OPERAZIONE, CFCITTADINO, SPESA,
                             FLAGTIPOSPESA, Amount = g.Sum(Function(r) r.Field(Of Double)("IMPORTO")),
                             RIMBORSODATAEMISSIONE, RIMBORSONRDISPOSITIVO, RIMBORSONRDOCUMENTO, RIMBORSODISPOSITIVO
                    Order By NRDOCUMENTO

            For Each r In q
                Dim dr As DataRow = Dt.NewRow
                dr("CFPROPRIETARIO") = r.CFPROPRIETARIO
                dr("DATAEMISSIONE") = r.DATAEMISSIONE
                dr("DISPOSITIVO") = r.DISPOSITIVO
                dr("NRDOCUMENTO") = r.NRDOCUMENTO
                dr("DATAPAGAMENTO") = r.DATAPAGAMENTO
                dr("DATAEMISSIONE") = r.DATAEMISSIONE
                dr("PAGAMENTOANTICIPATO") = r.PAGAMENTOANTICIPATO
                dr("OPERAZIONE") = r.OPERAZIONE
                dr("CFCITTADINO") = r.CFCITTADINO
                dr("SPESA") = r.SPESA
                dr("FLAGTIPOSPESA") = r.FLAGTIPOSPESA
                ' N2 formats with the current culture's separators and two decimals. In en-US,
                ' 1234.5 becomes "1,234.50".
                dr("IMPORTO") = r.Amount.ToString("N2")
                dr("RIMBORSODATAEMISSIONE") = r.RIMBORSODATAEMISSIONE
                dr("RIMBORSONRDISPOSITIVO") = r.RIMBORSONRDISPOSITIVO
                dr("RIMBORSONRDOCUMENTO") = r.RIMBORSONRDOCUMENTO
                dr("RIMBORSODISPOSITIVO") = r.RIMBORSODISPOSITIVO
                Dt.Rows.Add(dr)
            Next
        End If

        Return Dt

    End Function

    ''' <summary>
    ''' Sums MVVALRIG over every grid row except the rows whose MVSERIAL equals WhereColID and whose
    ''' ARTIPSPE equals WhereColTipoSpesa. Both conditions must hold for a row to be left out. For
    ''' example, rows (1,'SR',10), (1,'TK',5) and (2,'SR',3) with 1 and 'SR' give 5 + 3 = 8. An
    ''' empty grid returns 0.
    ''' </summary>
    Public Function SumTotal_TipoSpesa(mGrdView As DataGridView, WhereColID As Long, WhereColTipoSpesa As String) As Double


        Dim vr As IEnumerable(Of DataGridViewRow) = From row In mGrdView.Rows.Cast(Of Object)()
                                                    Select theRow = CType(row, DataGridViewRow)
                                                    Where Not (theRow.Cells("MVSERIAL").Value = WhereColID AndAlso
                                                               theRow.Cells("ARTIPSPE").Value = WhereColTipoSpesa)
                                                    Select theRow


        Dim sum As Double = vr.Sum(Function(row) CDbl(row.Cells("MVVALRIG").Value))


        Return sum

    End Function

    ''' <summary>
    ''' Inserts one EXP_TS record for each grid row that has a non-empty fiscal code (column 5) and
    ''' a checked box (column 0). All records share the same export timestamp and file name. The
    ''' inserts run one by one without a transaction, so rows written before an error stay in the
    ''' table. The function returns True even when no row qualifies. A database error is rethrown
    ''' after the Finally block closes the connection, and any other exception gives False.
    ''' </summary>
    Public Function AddExportRow(mConnLocal As OleDbConnection, mDgvRow As DataGridView, mCodAzienda As String, mExportDateHour As String, mLastFileName As String) As Boolean
        ' OLE DB binds these @ placeholders by position, so the AddWithValue calls below must stay
        ' in this column order.
        Dim SqlScript As String = "INSERT Into [" & mCodAzienda & "EXP_TS] (MVSERIAL, CPROWNUM, EXPDATHOUR, LASTFILENAME, TIPOOPERAZIONE,TIPOSPESA) " &
                "VALUES (@MVSERIAL, @CPROWNUM, @EXPDATHOUR, @LASTFILENAME,@TIPOOPERAZIONE,@TIPOSPESA)"
        Dim mOleCmd As New OleDbCommand
        Dim mOleResult As Integer
        Try
            mOleResult = 0
            If mConnLocal.State = ConnectionState.Closed Then mConnLocal.Open()
            mOleCmd.Connection = mConnLocal
            mOleCmd.CommandType = CommandType.Text
            For Each Row As DataGridViewRow In mDgvRow.Rows
                If Row.Cells(5).Value.ToString.Length > 0 Then
                    If Row.Cells(0).Value = True Then
                        mOleCmd.CommandText = SqlScript

                        mOleCmd.Parameters.Clear()
                        ' Source cells are read by index: 8 = MVSERIAL, 31 = CPROWNUM, 22 =
                        ' OPERAZIONE, 24 = TIPOSPESA. These indexes follow the SELECT order in
                        ' DocumentExportTS.
                        mOleCmd.Parameters.AddWithValue("@MVSERIAL", Row.Cells(8).Value)
                        mOleCmd.Parameters.AddWithValue("@CPROWNUM", Row.Cells(31).Value)
                        ' This value is what DocumentExportTS later slices into LAST_EXPORT, so it
                        ' must have the 4-2-2-2-2-2 character layout that slicing expects.
                        mOleCmd.Parameters.AddWithValue("@EXPDATHOUR", mExportDateHour)
                        mOleCmd.Parameters.AddWithValue("@LASTFILENAME", mLastFileName)
                        mOleCmd.Parameters.AddWithValue("@TIPOOPERAZIONE", Row.Cells(22).Value)
                        mOleCmd.Parameters.AddWithValue("@TIPOSPESA", Row.Cells(24).Value)
                        mOleResult = mOleCmd.ExecuteNonQuery()
                    End If
                End If
            Next
            Return True
        Catch ex As OleDbException
            Throw ex
        Catch ex As Exception
            Return False
        Finally
            ' Runs on every exit path, including the rethrow, so the connection is closed and the
            ' command disposed even after a failed insert.
            mOleCmd.Dispose()
            mOleCmd = Nothing
            mConnLocal.Close()
        End Try
    End Function

End Class
