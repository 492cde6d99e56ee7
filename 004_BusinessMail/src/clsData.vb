' Loads customer e-mail lists and per-company account settings from either a Jet database file
' through OLE DB or SQL Server, and each query has an _SQL twin that takes a SqlConnection. A
' constructor creates the connection without opening it; each query method opens it if it is
' closed and closes it again before returning. FormattaGriglia ties the pieces together: it picks
' the plain or special-filter query by filter code and database type, binds the result to a
' DataGridView, swaps in a Boolean check box column and pre-ticks rows whose address passes the
' checker. CreateTableFromGrid turns a free-address grid into the same five-column customer
' layout.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class clsData
    ''' <summary>
    ''' Path of the Jet database file, set only by the one-argument constructor and used as the Data
    ''' Source of m_ConnectionLocal.
    ''' </summary>
    Private m_nomeFileDbLocal As String
    Private m_nomeFileDbRemote As String

    'Oggetti di connessione Locale e remota
    Public m_ConnectionRemote As OleDbConnection
    ''' <summary>
    ''' Jet connection used by FormattaGriglia when mTypeDB is "0"; it stays Nothing unless the
    ''' one-argument constructor ran.
    ''' </summary>
    Public m_ConnectionLocal As OleDbConnection
    ''' <summary>
    ''' SQL Server connection used by FormattaGriglia on the SQL paths; it stays Nothing unless the
    ''' three-argument constructor ran.
    ''' </summary>
    Public m_ConnectionLocalSQL As SqlConnection
    Public Shared accessMailUp As New List(Of String)
    ''' <summary>
    ''' Checker that FormattaGriglia calls on each row's trimmed AN_EMAIL to decide whether the row
    ''' is pre-ticked or marked red.
    ''' </summary>
    Public ctrlEmailAddress As New StringExtensionMethods


    'avvio oggetto Dati passando nome
    Public Sub New()

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////
    Public Sub New(ByVal nomeFileDb As String)

        m_nomeFileDbLocal = nomeFileDb
        ' The connection is only created here; each query method opens it when its State is Closed
        ' and closes it afterwards.
        m_ConnectionLocal = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_nomeFileDbLocal & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;")

    End Sub

    '/////////////////////////////////////////////////////
    '   COSTRUTTORE OGGETTO DATA PER SQl
    '/////////////////////////////////////////////////////
    Public Sub New(ByVal pServerName As String, ByVal pDbName As String, ByVal pPsw As String)
        Dim mStringConnectionSQL As String
        ' Builds a SQL-authentication connection string (Integrated Security=false) from the
        ' server, database and password; nothing is opened until a query method runs.
        mStringConnectionSQL = "Data Source=" & pServerName & ";Initial Catalog=" & pDbName & ";User ID=sa;Password=" & pPsw & ";Integrated Security=false;Persist Security Info=False;"
        m_ConnectionLocalSQL = New SqlClient.SqlConnection(mStringConnectionSQL)
    End Sub

    ' FUNZIONI PER UTENZA UP
    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE UTENZA MAIL UP DA ACCESSO
    '/////////////////////////////////////////////////////////////////////////
    Public Shared Function UserMailUp(ByVal mConnLocal As OleDbConnection, ByVal mCodAzienda As String) As List(Of String)

        Dim m_SelStr As String = ""

        ' Gets four strings per matching row, in column order AZMAILUPUSR, AZMAILUPPSW,
        ' AZMAILUPURL, AZCODWEB. One matching company gives four entries, two give eight, and none
        ' gives an empty list.
        Dim mListRet As New List(Of String)

        Try

            Dim mCmd As New OleDbCommand

            'apro
            If mConnLocal.State = ConnectionState.Closed Then
                mConnLocal.Open()
            End If

            ' Seven columns are selected, but only the first four are read below.
            m_SelStr = "Select AZMAILUPUSR, AZMAILUPPSW, AZMAILUPURL, AZCODWEB, AZMAILMITTEN, AZMAILINDMITT, AZMAILSMTP FROM ANA_AZIENDE Where AZCODAZI=?"

            mCmd = New OleDbCommand(m_SelStr, mConnLocal)
            ' The OLE DB provider binds ? placeholders by position, so the parameter name has no
            ' effect; a Nothing company code is sent as "".
            mCmd.Parameters.AddWithValue("?", If(mCodAzienda, ""))

            Dim DatRead As OleDbDataReader

            DatRead = mCmd.ExecuteReader()


            If DatRead.HasRows Then
                While DatRead.Read()
                    ' A NULL becomes "", so each row always adds exactly four strings. A non-text
                    ' column would make GetString throw, and the general Catch turns that into a
                    ' Nothing return.
                    mListRet.Add(If(DatRead.IsDBNull(0), "", DatRead.GetString(0)))
                    mListRet.Add(If(DatRead.IsDBNull(1), "", DatRead.GetString(1)))
                    mListRet.Add(If(DatRead.IsDBNull(2), "", DatRead.GetString(2)))
                    mListRet.Add(If(DatRead.IsDBNull(3), "", DatRead.GetString(3)))

                End While

            End If

            ' Reader and command are closed here only when no exception occurred; the Finally
            ' still closes the connection on every path.
            DatRead.Close()
            mCmd.Dispose()
            mCmd = Nothing

            Return mListRet

        Catch ex As OleDbException
            ' Database errors reach the caller, while any other failure returns Nothing instead of
            ' a list, for example a Nothing connection failing on .State. Callers must therefore
            ' handle both an exception and Nothing.
            Throw ex
        Catch ex As Exception
            Return Nothing
        Finally
            ' Runs after the Return as well, so the connection ends up closed even if the caller
            ' had opened it beforehand.
            If mConnLocal IsNot Nothing Then mConnLocal.Close()
        End Try

    End Function

    ''' <summary>
    ''' Same contract as UserMailUp, against SQL Server: four strings per matching row, SqlException
    ''' rethrown, any other error returned as Nothing, and the connection closed on every path.
    ''' </summary>
    Public Shared Function UserMailUp_SQL(ByVal mConnLocalSql As SqlConnection, ByVal mCodAzienda As String) As List(Of String)

        Dim m_SelStr As String = ""

        Dim mListRet As New List(Of String)

        Try

            Dim mCmd As New SqlCommand

            'apro
            If mConnLocalSql.State = ConnectionState.Closed Then
                mConnLocalSql.Open()
            End If

            m_SelStr = "Select AZMAILUPUSR, AZMAILUPPSW, AZMAILUPURL, AZCODWEB, AZMAILMITTEN, AZMAILINDMITT, AZMAILSMTP FROM ANA_AZIENDE Where AZCODAZI=@CodAzienda"

            mCmd = New SqlCommand(m_SelStr, mConnLocalSql)
            mCmd.Parameters.AddWithValue("@CodAzienda", If(mCodAzienda, ""))

            Dim DatRead As SqlDataReader

            DatRead = mCmd.ExecuteReader()


            If DatRead.HasRows Then
                While DatRead.Read()
                    mListRet.Add(If(DatRead.IsDBNull(0), "", DatRead.GetString(0)))
                    mListRet.Add(If(DatRead.IsDBNull(1), "", DatRead.GetString(1)))
                    mListRet.Add(If(DatRead.IsDBNull(2), "", DatRead.GetString(2)))
                    mListRet.Add(If(DatRead.IsDBNull(3), "", DatRead.GetString(3)))

                End While

            End If

            DatRead.Close()
            mCmd.Dispose()
            mCmd = Nothing

            Return mListRet

        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Return Nothing
        Finally
            If mConnLocalSql IsNot Nothing Then mConnLocalSql.Close()
        End Try

    End Function

    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE ELENCO CLIENTI CON EMAIL
    '/////////////////////////////////////////////////////////////////////////
    Public Function CustomerMail(ByVal mConnLocal As OleDbConnection, ByVal mCodAzienda As String) As DataTable

        Dim mDtMailCustomers As New DataTable("CustomerMail")

        ' The company code is a prefix of the table name, so code "ABC" reads [ABCCONTI]; doubling
        ' ] keeps a code like "A]B" inside the brackets as [A]]BCONTI]. Only rows with ANTIPCON
        ' 'C', an '@' in AN_EMAIL and more than five characters after trimming are kept. The empty
        ' ANSELECT column is the placeholder that FormattaGriglia later turns into the check box
        ' column.
        Dim m_SelStr As String = "SELECT '' as ANSELECT,ANCODICE,ANDESCRI,ANDESCR2,AN_EMAIL " & _
                                                "FROM    [" & Replace(mCodAzienda, "]", "]]") & "CONTI] " & _
                                                "WHERE   ANTIPCON = 'C' " & _
                                                "AND (InStr(AN_EMAIL,'@')) " & _
                                                "AND (Len(Trim(AN_EMAIL)) > 5 ) " & _
                                                "ORDER BY ANDESCRI"

        If mConnLocal.State = ConnectionState.Closed Then
            mConnLocal.Open()
        End If

        Dim dataAdapter As New OleDbDataAdapter(m_SelStr, mConnLocal)
        ' Fill leaves an already open connection open, so it stays open until the explicit Close
        ' below.
        dataAdapter.Fill(mDtMailCustomers)
        dataAdapter.Dispose()

        mConnLocal.Close()

        Return mDtMailCustomers

    End Function

    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE ELENCO CLIENTI CON EMAIL       VERSIONE SQL SERVER
    '/////////////////////////////////////////////////////////////////////////

    Public Function CustomerMail_SQL(ByVal mConnLocalSql As SqlConnection, ByVal mCodAzienda As String) As DataTable

        Dim mDtMailCustomers As New DataTable("CustomerMail")

        ' Same five columns and filters as the Jet query; CHARINDEX > 0 takes the place of InStr,
        ' and Len is applied without Trim because SQL Server LEN ignores trailing spaces.
        Dim m_SelStr As String = "SELECT '' as ANSELECT,ANCODICE,ANDESCRI,ANDESCR2,AN_EMAIL " & _
                                                "FROM    [" & Replace(mCodAzienda, "]", "]]") & "CONTI] " & _
                                                "WHERE   ANTIPCON = 'C' " & _
                                                "AND (CHARINDEX('@',AN_EMAIL) > 0) " & _
                                                "AND (Len(AN_EMAIL) > 5 ) " & _
                                                "ORDER BY ANDESCRI"

        If mConnLocalSql.State = ConnectionState.Closed Then
            mConnLocalSql.Open()
        End If

        Dim dataAdapter As New SqlClient.SqlDataAdapter(m_SelStr, mConnLocalSql)
        dataAdapter.Fill(mDtMailCustomers)
        dataAdapter.Dispose()

        mConnLocalSql.Close()

        Return mDtMailCustomers

    End Function

    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE ELENCO CLIENTI CON EMAIL FILTRATI PER FILTRO SPECIALE
    '/////////////////////////////////////////////////////////////////////////
    Public Function CustomerFromSpecialFilter(ByVal mConnLocal As OleDbConnection, ByVal mTabFilter As String, ByVal mCodFilter As String) As DataTable

        Dim mDtMailCustomers As New DataTable("SpecialFilterCustomer")

        Dim mFrasePerDataView As String = ""

        ' mTabFilter is a complete table name, which FormattaGriglia builds as company code +
        ' "FILSPE_CLI". FLFRASQL holds a stored SELECT statement that becomes the customer query
        ' below.
        Dim m_SelStr As String = "Select FLFRASQL FROM [" & Replace(mTabFilter, "]", "]]") & "]  WHERE FLCODICE = ?"

        If mConnLocal.State = ConnectionState.Closed Then
            mConnLocal.Open()
        End If

        '-------------------------------
        Dim mCmd As New OleDbCommand

        mCmd = New OleDbCommand(m_SelStr, mConnLocal)
        mCmd.Parameters.AddWithValue("?", If(mCodFilter, ""))

        Dim DatRead As OleDbDataReader

        DatRead = mCmd.ExecuteReader()


        If DatRead.HasRows Then
            While DatRead.Read()

                ' If several rows share the code, the statement from the last row read wins.
                mFrasePerDataView = DatRead(0).ToString
                ' Inserts the placeholder after the first eight characters, so "SELECT  X FROM T"
                ' (two spaces) becomes "SELECT  '' as ANSELECT,X FROM T". Stored text shorter than
                ' eight characters makes Insert throw.
                mFrasePerDataView = mFrasePerDataView.Insert(8, "'' as ANSELECT,")

            End While

        End If

        DatRead.Close()
        mCmd.Dispose()
        mCmd = Nothing
        '-------------------------------


        If mFrasePerDataView.Length > 0 Then

            Dim dataAdapter As New OleDbDataAdapter(mFrasePerDataView, mConnLocal)

            'CONTROLLO SE ESISTE ANSELECT
            If (mDtMailCustomers.Columns.Count < 2) Then

                Dim mFromText As String = ""
                Dim mFrase As String = ""

                ' The table is still empty here, so the column-count test above passes every time
                ' it is reached. The stored column list is then dropped: everything from the first
                ' "from" onward (found case-insensitively) is kept, and the fixed STARTCONTI
                ' column list is put in front of it.
                Dim mPosFrom As Integer = mFrasePerDataView.ToLower.IndexOf("from")

                ' A position of -1 (no "from") or 0 leaves mFrase empty, and the adapter keeps
                ' running the stored text with the inserted placeholder.
                If mPosFrom > 0 Then
                    mFromText = mFrasePerDataView.Substring(mPosFrom)
                    ' For example, a stored "SELECT  * FROM STARTCONTI WHERE ANTIPCON='C'" runs as
                    ' the fixed ANSELECT, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL list followed by
                    ' "FROM STARTCONTI WHERE ANTIPCON='C'". This gives the five columns that
                    ' FormattaGriglia addresses by index.
                    mFrase = "SELECT  '' as ANSELECT,[STARTCONTI].ANCODICE, [STARTCONTI].ANDESCRI, [STARTCONTI].ANDESCR2, [STARTCONTI].AN_EMAIL   " & _
                            mFromText
                End If

                If mFrase.Length > 0 Then
                    dataAdapter.Dispose()
                    dataAdapter = New OleDbDataAdapter(mFrase, mConnLocal)

                End If


            End If

            dataAdapter.Fill(mDtMailCustomers)
            dataAdapter.Dispose()
        End If

        mConnLocal.Close()

        ' When no statement exists for the code, the table comes back with no columns and no rows.
        Return mDtMailCustomers

    End Function

    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE ELENCO CLIENTI CON EMAIL FILTRATI PER FILTRO SPECIALE
    '                   VERSIONE    SQL SERVER
    '/////////////////////////////////////////////////////////////////////////

    Public Function CustomerFromSpecialFilter_SQL(ByVal mConnLocalSql As SqlConnection, ByVal mTabFilter As String, ByVal mCodFilter As String) As DataTable

        Dim mDtMailCustomers As New DataTable("SpecialFilterCustomer")

        Dim mFrasePerDataView As String = ""

        Dim m_SelStr As String = "Select FLFRASQL FROM [" & Replace(mTabFilter, "]", "]]") & "]  WHERE FLCODICE = @CodFilter"

        If mConnLocalSql.State = ConnectionState.Closed Then
            mConnLocalSql.Open()
        End If

        '-------------------------------
        Dim mCmd As New SqlCommand

        mCmd = New SqlCommand(m_SelStr, mConnLocalSql)
        mCmd.Parameters.AddWithValue("@CodFilter", If(mCodFilter, ""))

        Dim DatRead As SqlDataReader

        DatRead = mCmd.ExecuteReader()


        If DatRead.HasRows Then
            While DatRead.Read()

                ' Stored statements use Jet #...# delimiters; replacing every # with ' turns, for
                ' example, "X >= #v#" into the SQL Server string literal "X >= 'v'".
                mFrasePerDataView = DatRead(0).ToString.Replace("#", "'")
                mFrasePerDataView = mFrasePerDataView.Insert(8, "'' as ANSELECT,")

            End While

        End If

        DatRead.Close()
        mCmd.Dispose()
        mCmd = Nothing
        '-------------------------------


        If mFrasePerDataView.Length > 0 Then

            '///////////////
            Dim newString As String = "SET dateformat YMD " & mFrasePerDataView
            '//////////////

            Dim dataAdapter As New SqlDataAdapter(newString, mConnLocalSql)

            'CONTROLLO SE ESISTE ANSELECT
            If (mDtMailCustomers.Columns.Count < 2) Then

                Dim mFromText As String = ""
                Dim mFrase As String = ""

                ' As in the Jet version, the empty table always passes the column-count test. When
                ' a "from" is found, the adapter is replaced by the fixed STARTCONTI column list
                ' plus the stored FROM clause, and that query runs without the SET dateformat
                ' prefix.
                Dim mPosFrom As Integer = mFrasePerDataView.ToLower.IndexOf("from")

                If mPosFrom > 0 Then
                    mFromText = mFrasePerDataView.Substring(mPosFrom)
                    mFrase = "SELECT  '' as ANSELECT,[STARTCONTI].ANCODICE, [STARTCONTI].ANDESCRI, [STARTCONTI].ANDESCR2, [STARTCONTI].AN_EMAIL   " & _
                            mFromText
                End If

                If mFrase.Length > 0 Then
                    dataAdapter.Dispose()
                    dataAdapter = New SqlDataAdapter(mFrase, mConnLocalSql)

                End If


            End If

            dataAdapter.Fill(mDtMailCustomers)
            dataAdapter.Dispose()
        End If

        mConnLocalSql.Close()

        Return mDtMailCustomers

    End Function


    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE FILTRI SPECIALI PER MAIL
    '/////////////////////////////////////////////////////////////////////////
    Public Shared Function SpecialFilterFields(ByVal mConnLocal As OleDbConnection, ByVal mCodAzienda As String) As DataTable

        Dim mDtSpecialFilter As New DataTable("SpecialFilterMail")

        ' Today's date in month-day-year order with literal dashes. It is embedded below as a Jet
        ' #...# literal, which Jet reads month first.
        Dim mDate As String = DateTime.Now.ToString("MM-dd-yyyy")

        ' Keeps filters whose FLDAT_DA..FLDAT_AL range includes today and whose stored statement
        ' is not empty. DESCRICOMPLETA joins code and description, so code "F1" with "Vip" gives
        ' "(F1) Vip". The table is company code + "FILSPE_CLI", the same name FormattaGriglia
        ' passes to CustomerFromSpecialFilter.
        Dim m_SelStr As String = "SELECT FLCODICE,FLDESCRI,FLFRASQL, '('+FLCODICE+') '+FLDESCRI as DESCRICOMPLETA FROM    [" & Replace(mCodAzienda, "]", "]]") & "FILSPE_CLI] " & _
                                                    "WHERE  FLDAT_DA <= #" & mDate & "# " & _
                                                    "AND FLDAT_AL >= #" & mDate & "# " & _
                                                    "AND   FLFRASQL <>'' " & _
                                                    "ORDER BY FLDESCRI"

        If mConnLocal.State = ConnectionState.Closed Then
            mConnLocal.Open()
        End If

        Dim dataAdapter As New OleDbDataAdapter(m_SelStr, mConnLocal)

        dataAdapter.Fill(mDtSpecialFilter)
        dataAdapter.Dispose()

        mConnLocal.Close()

        Return mDtSpecialFilter

    End Function

    '/////////////////////////////////////////////////////////////////////////
    '   RESTITUISCE FILTRI SPECIALI PER MAIL  VERSIONE SQL
    '/////////////////////////////////////////////////////////////////////////

    Public Shared Function SpecialFilterFields_SQL(ByVal mConnLocal As SqlConnection, ByVal mCodAzienda As String) As DataTable

        Dim mDtSpecialFilter As New DataTable("SpecialFilterMail")

        Dim mDate As String = DateTime.Now.ToString("MM-dd-yyyy")

        ' Same filter for SQL Server: the date is a quoted string, and SET dateformat YMD runs in
        ' the same batch just before the SELECT that fills the table.
        Dim m_SelStr As String = "SET dateformat YMD " & _
                                            " SELECT FLCODICE,FLDESCRI,FLFRASQL, '('+FLCODICE+') '+FLDESCRI as DESCRICOMPLETA FROM    [" & Replace(mCodAzienda, "]", "]]") & "FILSPE_CLI] " & _
                                                    "WHERE  FLDAT_DA <= '" & mDate & "' " & _
                                                    "AND FLDAT_AL >= '" & mDate & "' " & _
                                                    "AND   FLFRASQL <>'' " & _
                                                    "ORDER BY FLDESCRI"

        If mConnLocal.State = ConnectionState.Closed Then
            mConnLocal.Open()
        End If

        Dim dataAdapter As New SqlClient.SqlDataAdapter(m_SelStr, mConnLocal)

        dataAdapter.Fill(mDtSpecialFilter)
        dataAdapter.Dispose()

        mConnLocal.Close()

        Return mDtSpecialFilter

    End Function

    '/////////////////////////////////////////////////////////////////////////////////////////////////
    '   FORMATTA GRIGLIA PER MAIL MAIL
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub FormattaGriglia(ByVal mGridView As DataGridView, ByVal mCodAzienda As String, ByVal mTopCheckBox As CheckBox, ByVal mCodFilter As String, ByVal mTypeDB As String)

        ' Unbinds the grid and removes its rows and columns first, so nothing from a previous list
        ' mixes with the new one.
        With mGridView
            .DataBindings.Clear()
            .DataSource = Nothing
            .DataMember = Nothing
            .Rows.Clear()
            .Columns.Clear()
            .RowHeadersVisible = False
            .Refresh()
        End With

        'Se mCodFilter e vuoto =0 non ha scelto filtro speciale
        If mCodFilter.Length = 0 Then

            ' mTypeDB "0" means Jet and "1" means SQL Server. With no filter, any other value
            ' leaves DataSource Nothing, while in the filter branch every value except "0" takes
            ' the SQL path.
            If mTypeDB = "0" Then
                mGridView.DataSource = CustomerMail(m_ConnectionLocal, mCodAzienda)
            ElseIf mTypeDB = "1" Then
                mGridView.DataSource = CustomerMail_SQL(m_ConnectionLocalSQL, mCodAzienda)
            End If

        Else

            ' Same table name pattern SpecialFilterFields reads the filter list from; for example,
            ' "ABC" gives "ABCFILSPE_CLI".
            Dim mTabFilter As String = mCodAzienda & "FILSPE_CLI"

            If mTypeDB = "0" Then
                mGridView.DataSource = CustomerFromSpecialFilter(m_ConnectionLocal, mTabFilter, mCodFilter)
            Else
                mGridView.DataSource = CustomerFromSpecialFilter_SQL(m_ConnectionLocalSQL, mTabFilter, mCodFilter)
            End If

        End If

        ' The queries give ANSELECT as text ('' as ANSELECT), but the check box column below stores
        ' True/False in it and GetChecked reads it as Boolean: it becomes a Boolean column at 0.
        Dim mTabella As DataTable = CType(mGridView.DataSource, DataTable)
        ' Each existing row gets DBNull in the new Boolean column until the pre-selection pass
        ' below sets a value.
        mTabella.Columns.Remove("ANSELECT") : mTabella.Columns.Add("ANSELECT", GetType(Boolean)).SetOrdinal(0)

        mGridView.VirtualMode = True
        mGridView.AutoGenerateColumns = True
        mGridView.DefaultCellStyle.WrapMode = DataGridViewTriState.True

        '    (ANSELECT,ANCODICE,ANDESCRI,ANDESCR2,AN_EMAIL) 
        mGridView.Columns(0).Visible = True
        ' Indexes 0 to 4 assume the five-column layout every customer query returns; the settings
        ' made on column 0 are lost when that column is removed and replaced by the check box
        ' column below.
        mGridView.Columns(0).HeaderText = ""
        mGridView.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        mGridView.Columns(1).Visible = True
        mGridView.Columns(1).HeaderText = "Cod."   'ANCODICE
        mGridView.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        mGridView.Columns(1).Resizable = DataGridViewTriState.True

        mGridView.Columns(2).Visible = True
        mGridView.Columns(2).HeaderText = "Cliente"    'ANDESCRI
        mGridView.Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.NotSet
        mGridView.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        mGridView.Columns(2).Resizable = DataGridViewTriState.True

        mGridView.Columns(3).Visible = True
        mGridView.Columns(3).HeaderText = "Alias"      'ANDESCR2
        mGridView.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        mGridView.Columns(3).Resizable = DataGridViewTriState.True

        mGridView.Columns(4).Visible = True
        mGridView.Columns(4).HeaderText = "EMail"    'AN_EMAIL
        mGridView.Columns(4).Resizable = DataGridViewTriState.True


        '//////////////////////////////////////////////////////////////////////////////////////////

        With mGridView


            .MultiSelect = True

            'bianco e blu
            .DefaultCellStyle.BackColor = Color.White
            .DefaultCellStyle.ForeColor = Color.DarkBlue

            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False

            '//////////////////////////////////////////////////////////////////////////////////////////

            .Columns.Remove("ANSELECT")

            '///////////////////////// CHECK BOX /////////////////////////////////////////
            'aggiungo la colonna checkbox

            AddColumnsCheckBox(mGridView, 0, "ANSELECT")
            ' Must come after the insertion, because the header check box is placed over the
            ' header cell of column 0, which is now the check box column.
            AddHeaderCheckBox(mGridView, mTopCheckBox)

            '/////////////////////////////////////////////////////////////////////////////
            For mcolCont As Integer = 1 To .Columns.Count - 1
                .Columns(mcolCont).AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
                .Columns(mcolCont).Resizable = DataGridViewTriState.True
                ' Every column except the check box is read-only, so ticking is the only edit the
                ' grid allows.
                .Columns(mcolCont).ReadOnly = True
            Next

            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells

            ' These two settings must follow the loop, which resets every data column to NotSet:
            ' the code column fits its displayed cells and the e-mail column fills the remaining
            ' width.
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

            .Columns(4).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            '///////////////////////////////////////////////////////
            '   scorro per verificare se Email è sbagliata
            '   e imposto le righe relative in rosso bold
            Dim mFirstShow As Integer = -1
            ' Pre-selection pass. A valid address ticks the row. An invalid one unticks it, paints
            ' it red and makes it read-only so it cannot be ticked. An empty address, including a
            ' DBNull that reads as "", is simply unticked.
            For mContRow As Integer = 0 To .RowCount - 1 Step 1

                Dim mCbSel As DataGridViewCheckBoxCell

                mCbSel = .Rows(mContRow).Cells("ANSELECT")
                'se email non vuota
                If .Rows(mContRow).Cells("AN_EMAIL").Value.ToString.Trim.Length > 0 Then
                    'controllo se email corretta    
                    If ctrlEmailAddress.EmailAddressChecker(.Rows(mContRow).Cells("AN_EMAIL").Value.ToString.Trim) Then
                        mCbSel.Value = mCbSel.TrueValue

                    Else
                        mCbSel.Value = mCbSel.FalseValue

                        .Rows(mContRow).DefaultCellStyle.BackColor = Color.Red
                        .Rows(mContRow).ReadOnly = True



                        ' Only the first invalid row is scrolled into view; mFirstShow records it
                        ' so later invalid rows leave the scroll position alone.
                        If mFirstShow = -1 Then
                            'scrollo alla prima email sbagliata
                            .FirstDisplayedScrollingRowIndex = mContRow
                            mFirstShow = mContRow
                        End If

                    End If
                Else
                    mCbSel.Value = mCbSel.FalseValue

                End If


            Next

            .Refresh()

            '///////////////////////////////////////////////////////

            .EndEdit()

        End With

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////
    '   FORMATTA GRIGLIA PER MAIL MAIL
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub FormattaGrigliaFreeMail(ByVal mGridView As DataGridView)

        ' Columns are not cleared here, so the grid must already hold at least two columns; they
        ' are renamed "nome" and "mail", and CreateTableFromGrid later reads them as cells 0 and
        ' 1.
        With mGridView
            .DataBindings.Clear()
            .DataSource = Nothing
            .DataMember = Nothing
            .Rows.Clear()
            .RowHeadersVisible = False
            .Refresh()


            .ReadOnly = True

            .VirtualMode = False
            .AutoGenerateColumns = True

            .DefaultCellStyle.WrapMode = DataGridViewTriState.True

            '    setta le colonne
            .Columns(0).Visible = True
            .Columns(0).Name = "nome"
            .Columns(0).HeaderText = "Nome"
            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .Columns(0).Resizable = DataGridViewTriState.True

            .Columns(1).Visible = True
            .Columns(1).Name = "mail"
            .Columns(1).HeaderText = "Indirizzo Mail"
            .Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.NotSet
            .Columns(1).Resizable = DataGridViewTriState.True
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            Dim mImageColumn As New DataGridViewImageColumn

            ' The image from My.Resources.delete is shown in every cell of the added column.
            Dim item As Image = My.Resources.delete

            mImageColumn.Image = item

            ' Appended after the existing columns, so it never shifts the name and address cells
            ' away from indexes 0 and 1.
            .Columns.Add(mImageColumn)

            mImageColumn.HeaderText = "Rimuovi"
            mImageColumn.Name = "delete"


            .DefaultCellStyle.BackColor = Color.White
            .DefaultCellStyle.ForeColor = Color.DarkBlue

            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False

            .ScrollBars = ScrollBars.Both

            .Refresh()

            .EndEdit()


        End With
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////
    '   AGGIUNGE CHECK BOX IN GRIGLIA
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub AddColumnsCheckBox(ByVal custDataGridView As DataGridView, ByVal mPosizione As Integer, ByVal mNomeColonna As String)
        Try

            'creo controllo checkbox
            Dim checkBoxColumn As New DataGridViewCheckBoxColumn

            ' Binding by DataPropertyName writes each tick into the Boolean ANSELECT column of the
            ' bound DataTable.
            checkBoxColumn.DataPropertyName = mNomeColonna
            checkBoxColumn.Name = mNomeColonna
            checkBoxColumn.HeaderText = ""

            With checkBoxColumn
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .ReadOnly = False 'abilita click su cella
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Resizable = DataGridViewTriState.False
                ' AutoSizeMode None and Resizable False together keep this 30-pixel width fixed.
                .Width = 30
                .FalseValue = False
                .TrueValue = True
                .IndeterminateValue = False
                ' A new column is not selected; mono throws when Selected is set before the column is in a grid.
                .Frozen = True

                ' Any failure here, including an out-of-range position, is swallowed, and the grid
                ' is then left without the check box column.
                custDataGridView.Columns.Insert(mPosizione, checkBoxColumn)

            End With

        Catch ex As Exception

        End Try
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////
    '   INSERISCE PULSANTE PER TUTTI NELLA GRIGLIA
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub AddHeaderCheckBox(ByVal custDataGridView As DataGridView, ByVal mHCheckBox As CheckBox)
        Dim rect As Rectangle
        ' Row index -1 gives the header cell of column 0; passing True limits the rectangle to its
        ' visible part.
        rect = custDataGridView.GetCellDisplayRectangle(0, -1, True)
        'sposta la posizione del checkbox nella cella header
        rect.X = rect.Location.X + (rect.Width / 4)
        ' X moves a quarter of the header width to the right: width 30 at X 0 gives 7.5, which
        ' becomes 8 when stored as an Integer. Y is fixed at 5 pixels from the top of the grid.
        rect.Y = 5
        'Aggancia il controllo alla cella header
        mHCheckBox.Size = New Size(15, 15)
        mHCheckBox.Location = rect.Location
        ' Adding the check box to the grid's own Controls makes it float above the header cell
        ' instead of inside a cell.
        custDataGridView.Controls.Add(mHCheckBox)
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////
    '   AGGIUNGE CHECK BOX IN GRIGLIA
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub AddCheckBoxColumn(ByVal m_dgv As DataGridView, ByVal m_indexCol As Integer, ByVal m_HeaderText As String)
        Dim CheckBoxColumn As New DataGridViewCheckBoxColumn With _
             {.DataPropertyName = m_HeaderText, _
             .HeaderText = "Sel.", _
              .Selected = False, _
           .Name = m_HeaderText, _
           .FlatStyle = FlatStyle.Standard, _
           .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells, _
           .ThreeState = False, _
           .Width = 200, _
           .CellTemplate = New DataGridViewCheckBoxCell}

        With CheckBoxColumn
            .CellTemplate.Style.BackColor = Color.Red

            .TrueValue = True
            .FalseValue = False
            .DisplayIndex = m_indexCol
            m_dgv.Columns.Insert(m_indexCol, CheckBoxColumn)

        End With
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////
    '   CONVERTE DA GRIGLIA A Tabella
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function CreateTableFromGrid(ByVal mGrid As DataGridView) As DataTable

        ' Every column is text, including ANSELECT, unlike the Boolean column FormattaGriglia
        ' binds.
        Dim dbTabMail As New DataTable
        dbTabMail.Columns.Add("ANSELECT", Type.GetType("System.String"))
        dbTabMail.Columns("ANSELECT").Caption = "ANSELECT"

        dbTabMail.Columns.Add("ANCODICE", Type.GetType("System.String"))
        dbTabMail.Columns("ANCODICE").Caption = "ANCODICE"

        dbTabMail.Columns.Add("ANDESCRI", Type.GetType("System.String"))
        dbTabMail.Columns("ANDESCRI").Caption = "ANDESCRI"

        dbTabMail.Columns.Add("ANDESCR2", Type.GetType("System.String"))
        dbTabMail.Columns("ANDESCR2").Caption = "ANDESCR2"

        dbTabMail.Columns.Add("AN_EMAIL", Type.GetType("System.String"))
        dbTabMail.Columns("AN_EMAIL").Caption = "AN_EMAIL"

        For Each mRowGrid As DataGridViewRow In mGrid.Rows
            Dim mNewRow As DataRow = dbTabMail.NewRow()
            '(ANSELECT,ANCODICE,ANDESCRI,ANDESCR2,AN_EMAIL) 
            For mCol As Integer = 0 To 4
                Select Case mCol

                    Case 0
                        mNewRow(mCol) = ""

                    Case 1
                        mNewRow(mCol) = "99999"

                    Case 2

                        ' mCol - 2 = 0, which is the name cell.
                        mNewRow(mCol) = mRowGrid.Cells(mCol - 2).Value
                    Case 3
                        mNewRow(mCol) = ""

                    Case 4

                        ' mCol - 3 = 1, which is the address cell.
                        mNewRow(mCol) = mRowGrid.Cells(mCol - 3).Value
                End Select
            Next

            dbTabMail.Rows.Add(mNewRow)
        Next

        Return dbTabMail

    End Function

End Class
