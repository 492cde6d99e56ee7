Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Slims down and backs up an Access (Jet) file and a SQL Server database, and copies data between
''' them. The constructors fill shared connection strings and shared SqlConnection objects, so any
''' method that uses ConnessioneDatabase or ConnessioneDatabaseRemota works only after the matching
''' constructor has run. The Access-side Shared methods take an OleDbConnection and open it if it is
''' closed. They read schema tables, then issue DROP TABLE, DROP INDEX, ALTER TABLE DROP COLUMN and
''' DELETE statements so that only a fixed set of tables, columns and rows remains, and some of them
''' pull SQL Server tables into the Access file through an ODBC source inside SELECT INTO. Other
''' members compact the Access file through JRO, back up a SQL database, read its last update time,
''' and push customer rows to a linked remote server, mostly reporting failure through a Boolean or
''' a message string instead of throwing.
''' </summary>
Public Class clsDataDB

    ''' <summary>
    ''' Path of the Access file, set only by the one-argument constructor; CompattaDatabase reads it
    ''' as the source and overwrites it with the compacted copy.
    ''' </summary>
    Private m_nomeFileDb As String

    ''' <summary>
    ''' These public string fields carry exactly the names, and follow the order, of the columns
    ''' listed in the SELECT statements of Table_ClientiModificati and RemoteTransferTable.
    ''' </summary>
    Public ANTIPCON As String
    Public ANCODICE As String
    Public ANDESCRI As String
    Public ANDESCR2 As String
    Public ANINDIRI As String
    Public AN___CAP As String
    Public ANLOCALI As String
    Public ANPROVIN As String
    Public ANTELEFO As String
    Public ANTELFAX As String
    Public ANNUMCEL As String
    Public ANCODFIS As String
    Public ANPARIVA As String
    Public ANCODPAG As String
    Public ANCODBAN As String
    Public ANCODLIS As String
    Public AN__NOTE As String
    Public ANINDWEB As String
    Public AN_EMAIL As String
    Public UTCC As String
    Public UTCV As String
    Public UTDC As String
    Public UTDV As String

    Public ANCODIVA As String
    Public ANCODSPE As String
    Public ANCAUTRA As String
    Public AN_PORTO As String
    Public ANSPEDIZ As String
    Public ANPRZIVA As String
    Public ANDATNAS As String
    Public AN_SESSO As String
    Public ANFIDCAR As String
    Public ANDTRIFC As String
    Public ANDTSCFC As String
    Public ANSMSCOM As String
    Public ANSMSPRO As String
    Public ANCONINC As String
    Public ANPROFES As String
    Public ANSOCNET As String
    Public ANORIGIN As String
    Public ANSMSCNZ As String
    Public ANSTMPRI As String
    Public ANFLOBSO As String
    Public ANFABOOK As String
    Public ANTWITTE As String
    Public AN_SKYPE As String
    Public ANSCOSER As String
    Public ANSCOART As String
    Public ANFLESPR As String

    Public ANPERS01 As String
    Public ANPERS02 As String
    Public ANPERS03 As String
    Public ANPERS04 As String
    Public ANPERS05 As String
    Public ANPERS06 As String
    Public ANPERS07 As String
    Public ANPERS08 As String
    Public ANPERS09 As String
    Public ANCONHOT As String
    Public ANFATT_A As String
    Public ANTELEF2 As String
    Public ANOPEPRE As String
    Public ANMSGAPP As String
    Public ANCODAPP As String

    Public ANDTSC_A As String
    Public ANDTSC_B As String
    Public ANRIFERI As String
    Public ANNOMEAN As String
    Public ANCOGNAN As String
    Public ANSCALIS As String
    Public ANDTSC_C As String
    Public ANOPZ_01 As String
    Public ANOPZ_02 As String

    ''' <summary>
    ''' Instance setting; the Shared methods ignore it and take the Access/SQL choice as their own
    ''' pConnType or pTipoDb argument.
    ''' </summary>
    Public connType As Byte = 0 '0 = Access - 1 SQL

    ''' <summary>
    ''' Shared across every instance: constructing a new object with the three-argument constructor
    ''' replaces the connection that all other instances and all Shared methods then use.
    ''' </summary>
    Private Shared mConnessioneDatabase As SqlConnection
    Private Shared mPublicStringaConnessione As String
    ''' <summary>
    ''' Remote counterpart of the shared local connection, filled only by the four-argument
    ''' constructor.
    ''' </summary>
    Private Shared mConnessioneRemota As SqlConnection
    Private Shared mPublicStringaConnessioneRemota As String

    ''' <summary>
    ''' Server names and TCP ports are Shared, so setting them through any instance changes them for
    ''' all instances.
    ''' </summary>
    Private Shared msqlServerName As String
    Private Shared msqlServerNameRemoto As String
    ''' <summary>
    ''' Database names and passwords are per instance, unlike the Shared server names and ports
    ''' declared next to them.
    ''' </summary>
    Private msqlDBName As String
    Private msqlDBNameRemoto As String
    Private msqlPSWDB As String
    Private msqlPSWDBRemoto As String
    Private Shared msqlTCPPort As String
    Private Shared msqlTCPPortRemoto As String

    ''' <summary>
    ''' Leaves the file path and the shared connections as they are, so CompattaDatabase on an
    ''' object from this constructor has no source file to compact.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only this constructor sets the Access file path that CompattaDatabase works on.
    ''' </summary>
    Public Sub New(ByVal nomeFileDb As String)
        m_nomeFileDb = nomeFileDb
    End Sub

    ''' <summary>
    ''' A call with exactly three arguments binds to this overload rather than the remote one,
    ''' because VB prefers the candidate that needs no optional defaults.
    ''' </summary>
    Public Sub New(mServer As String, mDbname As String, mPsw As String)

        ' Integrated Security=false makes the server check the sa user and password given here,
        ' and Persist Security Info=False stops the password from being returned through the
        ' ConnectionString property once the connection is open.
        GlobalStringaConnessione = "Data Source=" & mServer & ";Initial Catalog=" & mDbname & ";User ID=sa;Password=" & mPsw & ";Integrated Security=false;Persist Security Info=False;"
        ' The connection object is created but not opened; each method that uses it opens it when
        ' it finds it closed.
        ConnessioneDatabase = New System.Data.SqlClient.SqlConnection(GlobalStringaConnessione)

    End Sub

    ''' <summary>
    ''' Reached only when a fourth argument is passed, since a three-argument call resolves to the
    ''' local constructor.
    ''' </summary>
    Public Sub New(mServerRemoto As String, mDbnameRemoto As String, mPswRemoto As String, Optional mTCPPortRemoto As Long = 0)

        ' Network Library=DBMSSOCN selects TCP/IP. A port above zero is appended after the comma,
        ' otherwise 1433 is used: port 0 gives "server,1433", port 5000 gives "server,5000".
        GlobalStringaConnessioneRemota = "Data Source=" & mServerRemoto & "," & If(mTCPPortRemoto > 0, mTCPPortRemoto.ToString, "1433") & ";Network Library=DBMSSOCN;Initial Catalog=" & mDbnameRemoto &
                    ";User ID=saNS;Password=" & mPswRemoto & ";"
        ' Stored in the Shared remote slot, so the last remote constructor call decides the remote
        ' connection for every instance.
        ConnessioneDatabaseRemota = New System.Data.SqlClient.SqlConnection(GlobalStringaConnessioneRemota)

    End Sub

    ''' <summary>
    ''' Shared property over the shared local connection; the SQL branches of DelTablesDB,
    ''' DelTablesDB_APP and CreateTableValoriDB_APP, and the instance SQL methods, all go through
    ''' it.
    ''' </summary>
    Public Shared Property ConnessioneDatabase() As SqlConnection
        Get
            Return mConnessioneDatabase
        End Get
        Set(ByVal value As SqlConnection)
            mConnessioneDatabase = value
        End Set
    End Property

    ''' <summary>
    ''' Text of the last remote connection string built by the four-argument constructor.
    ''' </summary>
    Public Shared Property GlobalStringaConnessioneRemota() As String
        Get
            Return mPublicStringaConnessioneRemota
        End Get
        Set(ByVal value As String)
            mPublicStringaConnessioneRemota = value
        End Set
    End Property

    ''' <summary>
    ''' Shared property over the remote connection; replacing it here does not close the previous
    ''' object.
    ''' </summary>
    Public Shared Property ConnessioneDatabaseRemota() As SqlConnection
        Get
            Return mConnessioneRemota
        End Get
        Set(ByVal value As SqlConnection)
            mConnessioneRemota = value
        End Set
    End Property

    ''' <summary>
    ''' Text of the last local connection string built by the three-argument constructor, shared by
    ''' all instances.
    ''' </summary>
    Public Shared Property GlobalStringaConnessione() As String
        Get
            Return mPublicStringaConnessione
        End Get
        Set(ByVal value As String)
            mPublicStringaConnessione = value
        End Set
    End Property

    ''' <summary>
    ''' Instance property backed by a Shared field, so its value is common to every object of this
    ''' class.
    ''' </summary>
    Public Property SQLServerName() As String
        Get
            Return msqlServerName
        End Get
        Set(ByVal value As String)
            msqlServerName = value
        End Set
    End Property

    Public Property SQLServerNameRemoto() As String
        Get
            Return msqlServerNameRemoto
        End Get
        Set(ByVal value As String)
            msqlServerNameRemoto = value
        End Set
    End Property

    ''' <summary>
    ''' Per-instance value, not shared like the server name.
    ''' </summary>
    Public Property SQLDBName() As String
        Get
            Return msqlDBName
        End Get
        Set(ByVal value As String)
            msqlDBName = value
        End Set
    End Property

    Public Property SQLDBNameRemoto() As String
        Get
            Return msqlDBNameRemoto
        End Get
        Set(ByVal value As String)
            msqlDBNameRemoto = value
        End Set
    End Property

    ''' <summary>
    ''' Per-instance value, stored as given.
    ''' </summary>
    Public Property SQLPSWDB() As String
        Get
            Return msqlPSWDB
        End Get
        Set(ByVal value As String)
            msqlPSWDB = value
        End Set
    End Property

    Public Property SQLPSWDBRemoto() As String
        Get
            Return msqlPSWDBRemoto
        End Get
        Set(ByVal value As String)
            msqlPSWDBRemoto = value
        End Set
    End Property

    ''' <summary>
    ''' Instance property backed by a Shared field; the port stays a string and nothing in this
    ''' class converts it.
    ''' </summary>
    Public Property SQLTCPPort() As String
        Get
            Return msqlTCPPort
        End Get
        Set(ByVal value As String)
            msqlTCPPort = value
        End Set
    End Property
    Public Property SQLTCPPortRemoto() As String
        Get
            Return msqlTCPPortRemoto
        End Get
        Set(ByVal value As String)
            msqlTCPPortRemoto = value
        End Set
    End Property

    ''' <summary>
    ''' Compacts the Access file at m_nomeFileDb into nomeCompletoFileCopia, then swaps the
    ''' compacted copy in place of the original. Returns True when the compaction call succeeds and
    ''' False when it throws; the file swap happens afterwards in Finally.
    ''' </summary>
    Public Function CompattaDatabase(ByVal nomeCompletoFileCopia As String, ByVal pTipoDb As String) As Boolean
        Dim compattato As Boolean = False

        Try
            ' JRO is the COM Jet Replication Objects library; CompactDatabase writes a new
            ' compacted file and leaves the source untouched.
            Dim jetEngine As New JRO.JetEngine()

            ' pTipoDb is a string compared with a number, so "0" selects the password-bearing
            ' connection strings and any other numeric text selects the plain ones; text that
            ' cannot convert throws and ends in the Catch with False.
            If pTipoDb = 0 Then

                'BACKUPANDO (INSIEME AI DATI) IL VECCHIO MdB,.
                jetEngine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_nomeFileDb & ";Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER",
                                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & nomeCompletoFileCopia & ";" & _
                                    "Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER")
            Else
                ' Same compaction without a database password on either side, for files opened
                ' without one.
                jetEngine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_nomeFileDb & ";",
                                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & nomeCompletoFileCopia & ";" & _
                                    "Jet OLEDB:Engine Type=5;")
            End If

            ' Set only after CompactDatabase returns, so the Finally block swaps files only when a
            ' compacted copy was produced in this call.
            compattato = True
            Return True

        Catch ex As Exception
            ' Any failure, including a bad path or a wrong password, returns False; the original
            ' file is not touched because compattato is still False.
            Return False
        Finally

            ' Runs after the Return value is fixed: the original is deleted and the copy is
            ' renamed onto its path. An exception from Delete or Move is not caught here and
            ' reaches the caller instead of the Boolean.
            If compattato AndAlso File.Exists(nomeCompletoFileCopia) Then
                File.Delete(m_nomeFileDb)
                File.Move(nomeCompletoFileCopia, m_nomeFileDb)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Removes every ANA_AZIENDE row whose AZCODAZI begins with DEMO. The connection is taken ByRef
    ''' but only opened, never replaced, and it is left open for the caller.
    ''' </summary>
    Public Shared Function ManipulateDB(ByRef mConnString As OleDbConnection) As Boolean
        Dim mSql As String = ""
        Try
            Dim oleDbCommand1 As New OleDbCommand

            ' Opens only when closed, so a caller that already opened the connection keeps control
            ' of it.
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()

            ' LIKE 'DEMO%' is a prefix match: DEMO01 is removed, XDEMO is kept.
            mSql = "DELETE FROM ANA_AZIENDE WHERE AZCODAZI LIKE 'DEMO%'"
            oleDbCommand1 = New OleDbCommand(mSql, mConnString)
            oleDbCommand1.ExecuteNonQuery()

            ' The command is always set by the preceding line, so this check only guards the
            ' disposal.
            If Not oleDbCommand1 Is Nothing Then
                oleDbCommand1.Dispose()
                oleDbCommand1 = Nothing
            End If

            Return True

        Catch ex As OleDbException
            ' OleDb errors go back to the caller as exceptions, while every other error is
            ' reported as False.
            Throw ex
        Catch ex As Exception
            ' Non-database failures such as a Nothing connection end here with False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs Jet's ALTER DATABASE PASSWORD, which takes the new password first and the current one
    ''' second, on an open connection. The connection stays open afterwards; any failure, including
    ''' a wrong current password, returns False.
    ''' </summary>
    Public Shared Function RemoveDBPassword(ByVal mConnString As OleDbConnection) As Boolean
        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()

            Dim oleDbCommand1 As New OleDbCommand
            oleDbCommand1.Connection = mConnString
            ' Both passwords are backtick-quoted literals, the Jet form for this statement.
            oleDbCommand1.CommandText = "ALTER Database Password `` `DB_PASSWORD_PLACEHOLDER`"
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With pConnType 0, drops from the Access file the tables that start with DEMO and six named
    ''' support tables. Otherwise it copies every other SQL Server base table into the Access file.
    ''' Both connections are closed on success; on failure it returns False and leaves them as they
    ''' are.
    ''' </summary>
    Public Shared Function DelTablesDB(ByVal mConnString As OleDbConnection, ByVal pConnType As Byte, ByVal pServerName As String, ByVal pDBName As String, ByVal pPswSa As String) As Boolean
        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()

            'mod 28/07/2016
            If pConnType = 0 Then
                ' Jet schema rows are restricted to TABLE type, which excludes views and system
                ' tables from the drop loop.
                Dim ListaTabelleVistaSQL As DataTable
                ListaTabelleVistaSQL = mConnString.GetOleDbSchemaTable( _
                                                            OleDbSchemaGuid.Tables, _
                                                            New Object() {Nothing, Nothing, Nothing, "TABLE"})

                Dim oleDbCommand1 As New OleDbCommand
                oleDbCommand1.Connection = mConnString

                ' The schema table is a snapshot taken before any drop, so removing tables inside
                ' the loop does not disturb the iteration.
                For Each rowRes As DataRow In ListaTabelleVistaSQL.Rows
                    If rowRes("TABLE_TYPE").ToString = "TABLE" Then
                        ' The DEMO prefix test is case-sensitive while the named tables are
                        ' compared in upper case: demoArt is kept but ute_azi is dropped.
                        If rowRes("TABLE_NAME").ToString.StartsWith("DEMO") Or rowRes("TABLE_NAME").ToString.ToUpper = "ANA_PERMES" Or _
                        rowRes("TABLE_NAME").ToString.ToUpper = "NUM_CONN" Or rowRes("TABLE_NAME").ToString.ToUpper = "RELEASE" Or _
                          rowRes("TABLE_NAME").ToString.ToUpper = "UTE_AZI" Or rowRes("TABLE_NAME").ToString.ToUpper = "UTE_CALEND" Or _
                          rowRes("TABLE_NAME").ToString.ToUpper = "UTE_TASRAP" Then

                            ' The table name is not bracketed, so a name with spaces or reserved
                            ' words makes the DROP fail and the whole method return False at that
                            ' table.
                            oleDbCommand1.CommandText = "DROP TABLE " & rowRes("TABLE_NAME").ToString
                            oleDbCommand1.ExecuteNonQuery()

                        End If

                    End If
                Next
            Else

                ' SQL mode reads the table list from the shared SQL connection, so the
                ' three-argument constructor must have run before this call.
                If ConnessioneDatabase.State = ConnectionState.Closed Then ConnessioneDatabase.Open()
                Dim ListaTabelleVistaSQL As DataTable
                ' The fourth restriction limits the list to user base tables; the TABLE_TYPE test
                ' below repeats that filter.
                ListaTabelleVistaSQL = ConnessioneDatabase.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "BASE TABLE"})

                Dim oleDbCommand9 As New SqlCommand
                Dim oleDbCommand1 As New OleDbCommand
                oleDbCommand1.CommandType = CommandType.Text

                For Each rowRes As DataRow In ListaTabelleVistaSQL.Rows
                    If rowRes("TABLE_TYPE").ToString = "BASE TABLE" Then
                        ' The inverse of the Access-mode list: every SQL table except DEMO tables
                        ' and the six support tables is copied.
                        If Not (rowRes("TABLE_NAME").ToString.StartsWith("DEMO") Or rowRes("TABLE_NAME").ToString.ToUpper = "ANA_PERMES" Or _
                             rowRes("TABLE_NAME").ToString.ToUpper = "NUM_CONN" Or rowRes("TABLE_NAME").ToString.ToUpper = "RELEASE" Or _
                          rowRes("TABLE_NAME").ToString.ToUpper = "UTE_AZI" Or rowRes("TABLE_NAME").ToString.ToUpper = "UTE_CALEND" Or _
                          rowRes("TABLE_NAME").ToString.ToUpper = "UTE_TASRAP") Then

                            oleDbCommand1.Connection = mConnString
                            ' Jet's SELECT INTO with a bracketed ODBC source reads the SQL Server
                            ' table and creates a new table of the same name in the Access file,
                            ' so it fails if that name already exists there.
                            oleDbCommand1.CommandText = "SELECT * INTO " & rowRes("TABLE_NAME").ToString & " FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswSa & "]." & rowRes("TABLE_NAME").ToString
                            oleDbCommand1.ExecuteNonQuery()
                            oleDbCommand1.Dispose()
                        End If

                    End If
                Next

                ' Closes the shared SQL connection that this branch opened.
                ConnessioneDatabase.Close()

            End If


            ' Closed here on success only; a failure leaves the Access connection in whatever
            ' state it had reached.
            mConnString.Close()
            Return True

        Catch ex As Exception
            ' Stops at the first failing table, so tables handled before it stay dropped or
            ' copied.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Drops every user table in the Access file except STARTCONTI; DelFieldsDB_SYVIVAN then thins
    ''' the rows of that remaining table.
    ''' </summary>
    Public Shared Function DelTablesDB_SYVIVAN(ByVal mConnString As OleDbConnection) As Boolean
        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()
            Dim ListaTabelleVistaSQL As DataTable
            ListaTabelleVistaSQL = mConnString.GetOleDbSchemaTable( _
                                                        OleDbSchemaGuid.Tables, _
                                                        New Object() {Nothing, Nothing, Nothing, "TABLE"})

            Dim oleDbCommand1 As New OleDbCommand
            oleDbCommand1.Connection = mConnString

            For Each rowRes As DataRow In ListaTabelleVistaSQL.Rows
                If rowRes("TABLE_TYPE").ToString = "TABLE" Then
                    ' Empty Then branch: STARTCONTI (any case) is the one table kept.
                    If rowRes("TABLE_NAME").ToString.ToUpper = "STARTCONTI" Then
                    Else
                        ' Runs once per snapshot row; a failure on any table returns False with
                        ' earlier drops already done.
                        oleDbCommand1.CommandText = "DROP TABLE " & rowRes("TABLE_NAME").ToString
                        oleDbCommand1.ExecuteNonQuery()

                    End If

                End If
            Next

            ' Closed only on the success path.
            mConnString.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reduces ANA_UTENTI to three columns and ANA_AZIENDE to thirteen by dropping every other
    ''' column, reading each table's column list before altering it.
    ''' </summary>
    Public Shared Function DelFieldsDB(ByVal mConnString As OleDbConnection) As Boolean
        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()
            Dim oleDbCommand1 As New OleDbCommand
            oleDbCommand1.Connection = mConnString

            Dim tableDefinition As DataTable
            Dim fieldDefinition As DataRow
            Dim restrictionList As String()

            ' Restriction order for Columns is catalog, schema, table, column; only the table name
            ' is fixed.
            restrictionList = New String(3) {Nothing, Nothing, "ANA_UTENTI", Nothing}
            tableDefinition = mConnString.GetSchema("Columns", restrictionList)

            ' The column list is read once before the drops, so the loop walks a fixed snapshot
            ' while the table changes underneath.
            For Each fieldDefinition In tableDefinition.Rows()

                ' Empty Then branch keeps the listed columns; comparison is upper-cased, so
                ' utcodice is kept as well.
                If ((fieldDefinition("column_name").ToString.ToUpper = "UTCODICE") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "UTDESUTE") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "UTCOLORE") _
                    ) Then

                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [ANA_UTENTI] DROP COLUMN " & fieldDefinition("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If


            Next

            oleDbCommand1.Dispose()
            tableDefinition.Dispose()

            ' Same keep-list approach for ANA_AZIENDE, with a fresh column snapshot.
            restrictionList = New String(3) {Nothing, Nothing, "ANA_AZIENDE", Nothing}
            tableDefinition = mConnString.GetSchema("Columns", restrictionList)

            oleDbCommand1.Connection = mConnString
            For Each fieldDefinition In tableDefinition.Rows()

                ' Thirteen columns survive; any other, whatever its case, is dropped.
                If ((fieldDefinition("column_name").ToString.ToUpper = "AZCODAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZRAGAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZINDAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZLOCAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZCAPAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZPROAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZPIVAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZCODFISAZI") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZTELEFO") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZTELFAX") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZINDWEB") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZ_EMAIL") Or _
                        (fieldDefinition("column_name").ToString.ToUpper = "AZVERDB") _
                    ) Then

                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [ANA_AZIENDE] DROP COLUMN " & fieldDefinition("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next

            oleDbCommand1.Dispose()

            mConnString.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Keeps in STARTCONTI only the rows whose ANTIPCON is 'C'; meant to follow
    ''' DelTablesDB_SYVIVAN, which leaves STARTCONTI as the only table.
    ''' </summary>
    Public Shared Function DelFieldsDB_SYVIVAN(ByVal mConnString As OleDbConnection) As Boolean
        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()
            Dim oleDbCommand1 As New OleDbCommand
            oleDbCommand1.Connection = mConnString

            ' DELETE * is Jet syntax. Rows with a Null ANTIPCON are kept, because comparing Null
            ' with 'C' is not true.
            oleDbCommand1.CommandText = "DELETE * FROM STARTCONTI where ANTIPCON <> 'C' "
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            oleDbCommand1.Dispose()
            mConnString.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Drops every Access table outside a fixed list of ten, then drops each entry listed as a
    ''' procedure, and with pTipoDb 1 copies the same ten tables from SQL Server into the Access
    ''' file. Closes the Access connection on success.
    ''' </summary>
    Public Shared Function DelTablesDB_APP(ByVal mConnString As OleDbConnection, ByVal pTipoDb As Byte, ByVal pServerName As String, ByVal pDBName As String, ByVal pPswDb As String) As Boolean

        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()
            Dim ListaTabelleVistaSQL As DataTable
            ListaTabelleVistaSQL = mConnString.GetOleDbSchemaTable( _
                                                        OleDbSchemaGuid.Tables, _
                                                        New Object() {Nothing, Nothing, Nothing, "TABLE"})

            Dim oleDbCommand1 As New OleDbCommand
            oleDbCommand1.Connection = mConnString

            For Each rowRes As DataRow In ListaTabelleVistaSQL.Rows
                If rowRes("TABLE_TYPE").ToString = "TABLE" Then
                    ' Empty Then branch keeps these ten tables; their names are compared in upper
                    ' case.
                    If (rowRes("TABLE_NAME").ToString.ToUpper = "ANA_AZIENDE" Or rowRes("TABLE_NAME").ToString.ToUpper = "STARTART_ICOL" Or rowRes("TABLE_NAME").ToString.ToUpper = "TEMPRIEPILOGHI" Or _
                        rowRes("TABLE_NAME").ToString.ToUpper = "STARTCONTI" Or rowRes("TABLE_NAME").ToString.ToUpper = "STARTFID_CARD" Or rowRes("TABLE_NAME").ToString.ToUpper = "STARTCAL_EVENTI" Or _
                        rowRes("TABLE_NAME").ToString.ToUpper = "STARTCAL_EVENT_DETT" Or rowRes("TABLE_NAME").ToString.ToUpper = "STARTDOC_MAST" Or _
                       rowRes("TABLE_NAME").ToString.ToUpper = "STARTDOC_DETT" Or rowRes("TABLE_NAME").ToString.ToUpper = "STARTSALDIABB") Then
                    Else

                        oleDbCommand1.CommandText = "DROP TABLE " & rowRes("TABLE_NAME").ToString
                        oleDbCommand1.ExecuteNonQuery()

                    End If

                End If
            Next
            oleDbCommand1.Dispose()
            'svuoto le store
            Dim listaStoreSQL As DataTable
            ' Procedures schema lists the stored queries in the Jet file; passing Nothing means no
            ' restriction.
            listaStoreSQL = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Procedures, Nothing)

            oleDbCommand1.Connection = mConnString
            For Each rowRes As DataRow In listaStoreSQL.Rows
                ' Each listed procedure name is bracketed and sent as a DROP TABLE statement.
                oleDbCommand1.CommandText = "DROP TABLE [" & rowRes("PROCEDURE_NAME").ToString & "]"
                oleDbCommand1.ExecuteNonQuery()
            Next

            ' The ten copies run in a fixed order and stop at the first failure, so later tables
            ' are not copied when an earlier one fails.
            If pTipoDb = 1 Then

                Dim oleDbCommand123 As New OleDbCommand
                oleDbCommand123.CommandType = CommandType.Text
                oleDbCommand123.Connection = mConnString
                ' The ODBC source carries server, database, sa login and password in the text; Jet
                ' creates [ANA_AZIENDE] from the remote table's rows.
                oleDbCommand123.CommandText = "SELECT * INTO [ANA_AZIENDE] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[ANA_AZIENDE]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTART_ICOL] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTART_ICOL]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [TEMPRIEPILOGHI] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[TEMPRIEPILOGHI]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTCONTI] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTCONTI]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTFID_CARD] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTFID_CARD]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTCAL_EVENTI] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTCAL_EVENTI]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTCAL_EVENT_DETT] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTCAL_EVENT_DETT]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTDOC_MAST] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTDOC_MAST]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTDOC_DETT] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTDOC_DETT]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                oleDbCommand123.Connection = mConnString
                oleDbCommand123.CommandText = "SELECT * INTO [STARTSALDIABB] FROM [odbc;driver={SQL Server};server=" & pServerName & ";database=" & pDBName & ";uid=sa;pwd=" & pPswDb & "].[STARTSALDIABB]"
                oleDbCommand123.ExecuteNonQuery()
                oleDbCommand123.Dispose()

                ' Closes the shared SQL connection even though this method never opened it.
                ConnessioneDatabase.Close()

            End If


            mConnString.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Thins the ten tables kept by DelTablesDB_APP in place. For each table it deletes unwanted
    ''' rows while the filter columns still exist, drops non-key indexes, then drops every column
    ''' outside a keep-list. Steps already done stay done when a later one fails, since no
    ''' transaction wraps them; the connection is closed either way.
    ''' </summary>
    Public Shared Function DelFieldsDB_APP(ByVal mConnString As OleDbConnection) As Boolean
        Try
            If mConnString.State = System.Data.ConnectionState.Closed Then mConnString.Open()
            Dim oleDbCommand1 As New OleDbCommand

            Dim dt As DataTable
            Dim dr As DataRow
            Dim restrictionList As String()

            ' The ANA_AZIENDE column snapshot is read before the DEMO delete, which does not
            ' change columns, so it stays valid.
            restrictionList = New String(3) {Nothing, Nothing, "ANA_AZIENDE", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            ' Demo companies are removed while AZCODAZI is still present; the same prefix rule as
            ' ManipulateDB.
            oleDbCommand1.CommandText = "DELETE * FROM [ANA_AZIENDE] WHERE AZCODAZI LIKE 'DEMO%'"
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            oleDbCommand1.Connection = mConnString
            ' Sixteen columns survive, three more than DelFieldsDB keeps for the same table.
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "AZCODAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZRAGAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZINDAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZLOCAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZCAPAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZPROAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZPIVAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZCODFISAZI") Or _
                        (dr("column_name").ToString.ToUpper = "AZTELEFO") Or _
                        (dr("column_name").ToString.ToUpper = "AZTELFAX") Or _
                        (dr("column_name").ToString.ToUpper = "AZINDWEB") Or _
                        (dr("column_name").ToString.ToUpper = "AZ_EMAIL") Or _
                        (dr("column_name").ToString.ToUpper = "AZVERDB") Or _
                        (dr("column_name").ToString.ToUpper = "AZCODWEB") Or _
                        (dr("column_name").ToString.ToUpper = "AZCODAPP") Or _
                        (dr("column_name").ToString.ToUpper = "AZMAXPUSH") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [ANA_AZIENDE] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next

            oleDbCommand1.Dispose()

            Dim indexDefinitionDataTable As New DataTable
            Dim restriz As String()

            ' Index restrictions are catalog, schema, index name, type, table; only the table is
            ' fixed here.
            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTART_ICOL"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)
            oleDbCommand1.Connection = mConnString

            Dim message1 As String = ""
            Dim message2 As Integer = 0
            Dim lastDroppedIndex As String = ""
            ' The index schema has one row per indexed column, so a two-column index shows up in
            ' consecutive rows under the same name.
            For Each dr In indexDefinitionDataTable.Rows()
                message2 = message2 + 1
                message1 = message1 & CStr(message2) & " TABLE_NAME: " & dr("TABLE_NAME").ToString() & " -- INDEX_NAME: " & dr("INDEX_NAME").ToString() & _
                          " -- COLUMN_NAME: " & dr("COLUMN_NAME").ToString() & " -- PRIMARY_KEY: " & dr("PRIMARY_KEY").ToString() & Environment.NewLine

                ' lastDroppedIndex makes the second row of a multi-column index skip the DROP that
                ' already removed it; primary-key indexes are never dropped. Indexes go first
                ' because a column that belongs to an index cannot be dropped.
                If Not dr("PRIMARY_KEY") AndAlso dr("INDEX_NAME").ToString <> lastDroppedIndex Then
                    oleDbCommand1.CommandText = "DROP INDEX " & dr("INDEX_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                    lastDroppedIndex = dr("INDEX_NAME").ToString
                End If
            Next


            oleDbCommand1.Dispose()
            dt.Dispose()

            ' Six columns of STARTART_ICOL survive, including ARFL_WEB, which the final DELETE of
            ' this method still needs.
            restrictionList = New String(3) {Nothing, Nothing, "STARTART_ICOL", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "ARTIPART") Or _
                        (dr("column_name").ToString.ToUpper = "ARCODICE") Or _
                        (dr("column_name").ToString.ToUpper = "ARDESCRI") Or _
                        (dr("column_name").ToString.ToUpper = "ARPREZZO") Or _
                        (dr("column_name").ToString.ToUpper = "ARDURMIN") Or _
                        (dr("column_name").ToString.ToUpper = "ARFL_WEB") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTART_ICOL] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            '------------------
            '-- STARTCONTI con occhio agli indici
            '-------------------
            oleDbCommand1.Connection = mConnString
            ' Filters on ANTIPCON and ANFLOBSO run before the column step, since ANFLOBSO is not
            ' in the keep-list and would be gone afterwards.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTCONTI] WHERE (ANTIPCON <> 'C') OR (ANFLOBSO = 'SI')"
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()


            ' Fresh index snapshot for STARTCONTI, taken after the row delete and before any
            ' column is dropped.
            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTCONTI"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)

            oleDbCommand1.Connection = mConnString
            For Each dr In indexDefinitionDataTable.Rows()
                ' Non-key indexes of STARTCONTI are dropped one row at a time; the DROP INDEX text
                ' takes its name from the COLUMN_NAME field.
                If Not dr("PRIMARY_KEY") Then
                    oleDbCommand1.CommandText = "DROP INDEX " & dr("COLUMN_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next

            oleDbCommand1.Dispose()
            dt.Dispose()

            ' Fifteen STARTCONTI columns survive; the same names appear among the public fields of
            ' this class.
            restrictionList = New String(3) {Nothing, Nothing, "STARTCONTI", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "ANTIPCON") Or _
                        (dr("column_name").ToString.ToUpper = "ANCODICE") Or _
                        (dr("column_name").ToString.ToUpper = "ANDESCRI") Or _
                        (dr("column_name").ToString.ToUpper = "ANINDIRI") Or _
                        (dr("column_name").ToString.ToUpper = "AN___CAP") Or _
                        (dr("column_name").ToString.ToUpper = "ANLOCALI") Or _
                        (dr("column_name").ToString.ToUpper = "ANPROVIN") Or _
                        (dr("column_name").ToString.ToUpper = "ANTELEFO") Or _
                        (dr("column_name").ToString.ToUpper = "ANNUMCEL") Or _
                        (dr("column_name").ToString.ToUpper = "ANDATNAS") Or _
                        (dr("column_name").ToString.ToUpper = "ANFIDCAR") Or _
                        (dr("column_name").ToString.ToUpper = "ANDTRIFC") Or _
                        (dr("column_name").ToString.ToUpper = "ANDTSCFC") Or _
                         (dr("column_name").ToString.ToUpper = "ANCODAPP") Or _
                         (dr("column_name").ToString.ToUpper = "AN_EMAIL") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTCONTI] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            '------------------
            '-- STARTFID_CARD
            '-------------------

            oleDbCommand1.Connection = mConnString
            ' The type filter runs before FC__TIPO is dropped, which it will be, since only
            ' FCCODBAR and FCTOTPUN survive.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTFID_CARD] WHERE (FC__TIPO <> 'CLI')"
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()


            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTFID_CARD"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)

            oleDbCommand1.Connection = mConnString

            For Each dr In indexDefinitionDataTable.Rows()
                If Not dr("PRIMARY_KEY") Then
                    oleDbCommand1.CommandText = "DROP INDEX " & dr("COLUMN_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next

            oleDbCommand1.Dispose()
            dt.Dispose()

            ' Only two columns remain in STARTFID_CARD after this loop.
            restrictionList = New String(3) {Nothing, Nothing, "STARTFID_CARD", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()

                If ((dr("column_name").ToString.ToUpper = "FCCODBAR") Or _
                        (dr("column_name").ToString.ToUpper = "FCTOTPUN") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTFID_CARD] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()

            oleDbCommand1.Connection = mConnString
            ' Removes rows with an empty or Null COD_CONTO; both tests are needed because '' and
            ' Null are different values in Jet.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTCAL_EVENTI] WHERE (COD_CONTO = '') OR (ISNULL(COD_CONTO))"
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            '---------------------------------
            '------ STARTCAL_EVENTI --- PER GESTIRE GLI INDICI
            '---------------------------------

            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTCAL_EVENTI"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)

            oleDbCommand1.Connection = mConnString

            For Each dr In indexDefinitionDataTable.Rows()
                If Not dr("PRIMARY_KEY") Then
                    oleDbCommand1.CommandText = "DROP INDEX " & dr("COLUMN_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next

            oleDbCommand1.Dispose()
            dt.Dispose()


            restrictionList = New String(3) {Nothing, Nothing, "STARTCAL_EVENTI", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "EVENTID") Or _
                        (dr("column_name").ToString.ToUpper = "STARTDATETIME") Or _
                        (dr("column_name").ToString.ToUpper = "ISPRIVATE") Or _
                        (dr("column_name").ToString.ToUpper = "COD_CONTO") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTCAL_EVENTI] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()

            ' For STARTCAL_EVENT_DETT every index is dropped, key or not, each name once thanks to
            ' lastIndexName.
            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTCAL_EVENT_DETT"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)
            Dim lastIndexName As String = ""
            oleDbCommand1.Connection = mConnString
            For Each dr In indexDefinitionDataTable.Rows()
                ' The empty-name test lets the first row through; later rows pass only when the
                ' index name changes.
                If lastIndexName.Length = 0 Or Not lastIndexName = dr("INDEX_NAME").ToString Then

                    oleDbCommand1.CommandText = "DROP INDEX " & dr("INDEX_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                    lastIndexName = dr("INDEX_NAME").ToString
                End If
            Next
            oleDbCommand1.Dispose()
            '---------------------------------------------------------------------
            'DELETE ANCHE LE PRIMARY KEY
            '---------------------------------------------------------------------
            restriz = New String(2) {Nothing, Nothing, "STARTCAL_EVENT_DETT"}
            ' Primary_Keys restrictions are catalog, schema, table; this lists the key columns
            ' still present after the index loop.
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, restriz)
            Dim lastIndex As Integer = 0
            oleDbCommand1.Connection = mConnString

            For Each dr In indexDefinitionDataTable.Rows()
                ' A composite key lists one row per column, so the flag limits the constraint drop
                ' to the first row.
                If lastIndex < 1 Then
                    oleDbCommand1.CommandText = "ALTER TABLE " & dr("TABLE_NAME").ToString & " DROP CONSTRAINT PK_STARTCAL_EVENT_DETT"
                    oleDbCommand1.ExecuteNonQuery()
                End If
                lastIndex = 1
            Next
            oleDbCommand1.Dispose()
            dt.Dispose()

            restrictionList = New String(3) {Nothing, Nothing, "STARTCAL_EVENT_DETT", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()

                If ((dr("column_name").ToString.ToUpper = "EVENTID") Or _
                        (dr("column_name").ToString.ToUpper = "CPROWNUM") Or _
                        (dr("column_name").ToString.ToUpper = "EVTIPART") Or _
                        (dr("column_name").ToString.ToUpper = "EVCODART") Or _
                        (dr("column_name").ToString.ToUpper = "EVQUANTI") Or _
                        (dr("column_name").ToString.ToUpper = "EVDURMIN") Or _
                        (dr("column_name").ToString.ToUpper = "EVSERABB") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTCAL_EVENT_DETT] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            oleDbCommand1.Connection = mConnString
            ' Rebuilds the key on the two surviving columns EVENTID and CPROWNUM after the column
            ' cleanup, so the table ends with exactly this primary key.
            oleDbCommand1.CommandText = "ALTER TABLE STARTCAL_EVENT_DETT  ADD CONSTRAINT PK_STARTCAL_EVENT_DETT  PRIMARY KEY(EVENTID, CPROWNUM) "
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            '-------------------------------------------
            'ORA PER LA STARTDOC_MAST
            '-------------------------------------------
            oleDbCommand1.Connection = mConnString
            ' Three row filters on STARTDOC_MAST run in sequence, all before MVFLVEAC is dropped
            ' by the column step.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTDOC_MAST] WHERE (MVFLVEAC <> 'V') "
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()


            oleDbCommand1.Connection = mConnString
            ' Keeps only rows whose MVCATDOC is PR or AB; rows with a Null MVCATDOC are kept,
            ' since NOT(Null = 'PR') is not true.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTDOC_MAST] WHERE (NOT (MVCATDOC = 'PR')) AND (NOT (MVCATDOC = 'AB')) "
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()
            ' Month/day/year with no zero padding: the fifth day of the third month gives 3/5
            ' followed by the year. The Jet #...# literal below reads this text month first.
            Dim cutDateString As String = DateTime.Now.Month & "/" & DateTime.Now.Day & "/" & DateTime.Now.Year
            oleDbCommand1.Connection = mConnString
            ' Drops documents whose MVDATABB_AL is before today; rows with a Null MVDATABB_AL
            ' stay.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTDOC_MAST] WHERE (STARTDOC_MAST.MVDATABB_AL < #" & cutDateString & "#)"
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()

            ' Index cleanup on STARTDOC_MAST happens after its rows are thinned and before its
            ' columns are.
            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTDOC_MAST"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)
            oleDbCommand1.Connection = mConnString
            For Each dr In indexDefinitionDataTable.Rows()
                If Not dr("PRIMARY_KEY") Then
                    oleDbCommand1.CommandText = "DROP INDEX " & dr("COLUMN_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            dt.Dispose()

            ' Five columns survive, including MVSERIAL, which the primary key and the orphan
            ' checks below rely on.
            restrictionList = New String(3) {Nothing, Nothing, "STARTDOC_MAST", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "MVSERIAL") Or _
                        (dr("column_name").ToString.ToUpper = "MVCATDOC") Or _
                        (dr("column_name").ToString.ToUpper = "MVCODCON") Or _
                        (dr("column_name").ToString.ToUpper = "MVDATABBDAL") Or _
                        (dr("column_name").ToString.ToUpper = "MVDATABB_AL") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTDOC_MAST] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            ' Each key creation sits in its own Try that ignores failure, for example when the key
            ' already exists, so the method goes on either way.
            Try
                oleDbCommand1.Connection = mConnString
                oleDbCommand1.CommandText = "ALTER TABLE [STARTDOC_MAST] ADD CONSTRAINT [PK_STARTDOC_MAST] PRIMARY KEY  CLUSTERED ([MVSERIAL])"
                oleDbCommand1.ExecuteNonQuery()
                oleDbCommand1.Dispose()
            Catch ex As Exception
            End Try
            ' Adds the STARTDOC_DETT key before that table is cleaned; the later index loop leaves
            ' primary-key indexes alone, so this key survives.
            Try
                oleDbCommand1.Connection = mConnString
                oleDbCommand1.CommandText = "ALTER TABLE [STARTDOC_DETT] ADD CONSTRAINT [PK_STARTDOC_DETT] PRIMARY KEY  CLUSTERED ([MVSERIAL],[CPROWNUM]) "
                oleDbCommand1.ExecuteNonQuery()
                oleDbCommand1.Dispose()
            Catch ex As Exception
            End Try


            '-------------------------------------------
            'DELETE NON RIFERITE A MASTER
            '-------------------------------------------
            oleDbCommand1.Connection = mConnString
            ' Detail rows are kept only when their MVSERIAL is still in STARTDOC_MAST after the
            ' master filters above.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTDOC_DETT] WHERE NOT EXISTS (SELECT * FROM STARTDOC_MAST WHERE STARTDOC_DETT.MVSERIAL = STARTDOC_MAST.MVSERIAL) "
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()

            '-------------------------------------------
            '*** DELETE RIGHE SUCCESSIVE E NON PREPAG
            '-------------------------------------------
            oleDbCommand1.Connection = mConnString
            ' Only row 1 of each document is kept, so the later key on MVSERIAL and CPROWNUM stays
            ' unique per document.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTDOC_DETT] WHERE CPROWNUM > 1 "
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()
            oleDbCommand1.Connection = mConnString
            ' Removes rows whose MVPREPAG is zero or equals MVSCAPRE; both columns are in the
            ' keep-list below.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTDOC_DETT] WHERE (MVPREPAG = 0) OR (MVPREPAG = MVSCAPRE)"
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()

            ' STARTDOC_DETT index cleanup follows the same non-key rule as the other tables.
            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTDOC_DETT"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)
            oleDbCommand1.Connection = mConnString
            For Each dr In indexDefinitionDataTable.Rows()
                If Not dr("PRIMARY_KEY") Then
                    oleDbCommand1.CommandText = "DROP INDEX " & dr("COLUMN_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            dt.Dispose()

            restrictionList = New String(3) {Nothing, Nothing, "STARTDOC_DETT", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "MVSERIAL") Or _
                        (dr("column_name").ToString.ToUpper = "CPROWNUM") Or _
                        (dr("column_name").ToString.ToUpper = "MVPREPAG") Or _
                        (dr("column_name").ToString.ToUpper = "MVSCAPRE") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTDOC_DETT] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            '---------------------------
            'DELETE NON RIFERITE A MASTER
            '---------------------------
            oleDbCommand1.Connection = mConnString
            ' Balance rows are matched to masters through SBSERIAL; rows with no surviving master
            ' are removed.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTSALDIABB] WHERE NOT EXISTS (SELECT * FROM STARTDOC_MAST WHERE STARTSALDIABB.SBSERIAL = STARTDOC_MAST.MVSERIAL) "
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            oleDbCommand1.Connection = mConnString
            ' Runs before the column step, which drops SBFLSTAT because it is not in the
            ' keep-list.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTSALDIABB] WHERE SBFLSTAT = 1"
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            restriz = New String(4) {Nothing, Nothing, Nothing, Nothing, "STARTSALDIABB"}
            indexDefinitionDataTable = mConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restriz)
            oleDbCommand1.Connection = mConnString
            For Each dr In indexDefinitionDataTable.Rows()
                If Not dr("PRIMARY_KEY") Then

                    oleDbCommand1.CommandText = "DROP INDEX " & dr("COLUMN_NAME").ToString & " ON [" & dr("TABLE_NAME").ToString & "]"
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()
            dt.Dispose()

            restrictionList = New String(3) {Nothing, Nothing, "STARTSALDIABB", Nothing}
            dt = mConnString.GetSchema("Columns", restrictionList)
            oleDbCommand1.Connection = mConnString
            For Each dr In dt.Rows()
                If ((dr("column_name").ToString.ToUpper = "SBSERIAL") Or _
                        (dr("column_name").ToString.ToUpper = "SBCODART") Or _
                        (dr("column_name").ToString.ToUpper = "SBTIPART") Or _
                        (dr("column_name").ToString.ToUpper = "SBQTAABB") Or _
                        (dr("column_name").ToString.ToUpper = "SBQTAUSA") Or _
                        (dr("column_name").ToString.ToUpper = "SBINDICE") _
                    ) Then
                Else
                    oleDbCommand1.CommandText = "ALTER TABLE [STARTSALDIABB] DROP COLUMN " & dr("column_name").ToString
                    oleDbCommand1.ExecuteNonQuery()
                End If
            Next
            oleDbCommand1.Dispose()

            'mod 30/08
            oleDbCommand1.Connection = mConnString
            ' Runs last, on the ARFL_WEB column kept earlier in STARTART_ICOL.
            oleDbCommand1.CommandText = "DELETE * FROM [STARTART_ICOL] WHERE ARFL_WEB='NO'"
            oleDbCommand1.ExecuteNonQuery()

            oleDbCommand1.Dispose()

            mConnString.Close()
            Return True

        Catch ex As Exception
            ' Closes the connection on failure too, unlike the other methods of this class.
            mConnString.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds tempRIEPILOGHI with one row per date in a window of pCurrencyDays days before a
    ''' reference date, summing invoiced amounts from documents and collected amounts from
    ''' STARTPAR_TITE. With pTipoDB 0 it fills an Access table through pConnString; otherwise SQL
    ''' Server creates the table itself through the shared connection, using today as the reference
    ''' date. Returns True on success and False on any exception.
    ''' </summary>
    Public Shared Function CreateTableValoriDB_APP(ByVal pConnString As OleDbConnection, ByVal pCurrencyDays As Integer, ByVal pDataQuery As String, ByVal pTipoDB As Byte) As Boolean
        Try
            Dim resA As Boolean = False
            Dim sqlcommand0 As String = ""
            If pConnString.State = System.Data.ConnectionState.Closed Then pConnString.Open()
            'prima controllo che non esista già la tabella di lavoro

            Dim schema As DataTable = pConnString.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "tempRIEPILOGHI"})
            ' This command serves both the drop of an existing table and, in Access mode, the
            ' CREATE.
            Dim oleDbCommand1 As New OleDbCommand

            oleDbCommand1.Connection = pConnString

            'svuoto la tabella se esiste altrimenti la creo
            If schema.Rows.Count <> 0 Then
                ' Any column row means the table exists in the Access file, whichever mode
                ' follows.
                resA = True
            Else
                resA = False
            End If

            ' The Access copy is dropped in both modes, including the SQL mode that then rebuilds
            ' the table on the server.
            If resA Then

                sqlcommand0 = "DROP TABLE tempRIEPILOGHI"
                oleDbCommand1.CommandText = sqlcommand0
                oleDbCommand1.ExecuteNonQuery()

            End If


            If pTipoDB = 0 Then
                ' DATAVALORE is text, filled below as yyyy/MM/dd, so the dates sort in calendar
                ' order as strings.
                sqlcommand0 = "CREATE TABLE [tempRIEPILOGHI]( [DATAVALORE] varchar (20) , [FATTURATO] DOUBLE , [INCASSATO] DOUBLE ) "
                oleDbCommand1.CommandText = sqlcommand0
                oleDbCommand1.ExecuteNonQuery()
            End If
            oleDbCommand1.Dispose()
            'fine svuoto tabella temporanea

            Dim sql2 As String = ""
            Dim sql3 As String = ""

            ' The inner query unions daily document totals with daily payment totals, and the
            ' outer GROUP BY merges them. A date with 500 invoiced and 200 collected becomes one
            ' row 500/200, not two rows. With pCurrencyDays 30 the window covers 31 days, both
            ' ends included.
            If pTipoDB = 0 Then
                'nella ricerca iniziamo con il selezionare tutte le fatture che rispondo ai comuni criteri, e prendendo le date validità corrette
                ' che e' la datafattura
                sql2 = "SELECT TEMP_DB_TOTALI.DATAVALORE, SUM(TEMP_DB_TOTALI.FATTURATO) AS T_FATTURATO, SUM(TEMP_DB_TOTALI.INCASSATO) AS T_INCASSATO " & _
             " FROM (SELECT MVDATDOC as DATAVALORE, SUM([STARTDOC_DETT].MVVALRNT) AS FATTURATO, 0 AS INCASSATO " & _
             "  FROM (((  [STARTDOC_MAST] INNER JOIN [STARTDOC_DETT] ON [STARTDOC_MAST].MVSERIAL = [STARTDOC_DETT].MVSERIAL) " & _
             "  LEFT JOIN  [STARTART_ICOL] ON [STARTDOC_DETT].MVCODART = [STARTART_ICOL].ARCODICE) " &
             "   INNER JOIN [STARTTIP_DOC] ON [STARTDOC_MAST].MVTIPDOC = [STARTTIP_DOC].TDTIPDOC) " & _
             "  WHERE ([STARTDOC_MAST].MVDATDOC >= DateAdd('d', -" & pCurrencyDays & ", #" & pDataQuery & "#)) AND ([STARTDOC_MAST].MVDATDOC <= #" & pDataQuery & "#)"
                ' pDataQuery is placed inside Jet #...# literals, so it must be date text that Jet
                ' can parse; MVRIFFAD excludes documents whose referenced document exists.
                sql2 = sql2 & " " & _
                  "   AND ([STARTDOC_MAST].MVTIPCON = 'C') AND ([STARTDOC_MAST].MVFLVEAC = 'V') " & _
                  "  AND ([STARTDOC_MAST].MVANNULL = 0) " & _
                  " AND ([STARTTIP_DOC].TDMOVVAL = '+' OR [STARTTIP_DOC].TDMOVVAL = '-' OR ([STARTTIP_DOC].TDFATDIF=1) ) " & _
                  "   AND ([STARTTIP_DOC].TDFLACCO <> 'S') " & _
                  "  AND NOT EXISTS (SELECT  MVSERIAL FROM [STARTDOC_MAST] DOCMAST_2 WHERE [STARTDOC_MAST].MVRIFFAD = DOCMAST_2.MVSERIAL) " & _
              " AND (TDFORVAL = 0) " & _
             " GROUP BY MVDATDOC " & _
             " UNION " & _
             " SELECT STARTPAR_TITE.PTDATSCA as DATAVALORE, 0 as FATTURATO, Sum(STARTPAR_TITE.PTIMPORT) AS INCASSATO " & _
             "  FROM ((STARTPAR_TITE LEFT JOIN STARTDOC_MAST ON STARTPAR_TITE.PTSERDOC = STARTDOC_MAST.MVSERIAL) " & _
             " LEFT JOIN  STARTTIP_DOC ON STARTDOC_MAST.MVTIPDOC = STARTTIP_DOC.TDTIPDOC) " & _
             "  LEFT JOIN STARTCONTI ON (STARTPAR_TITE.PTTIPCON = STARTCONTI.ANTIPCON) AND (STARTPAR_TITE.PTCODCON = STARTCONTI.ANCODICE) " & _
             "  WHERE (((STARTTIP_DOC.TDFLVEAC)='V') AND ((STARTPAR_TITE.PTFLTIPO)='S') " & _
             "  AND ((STARTPAR_TITE.PTDATSCA)>=  DateAdd('d', -" & pCurrencyDays & ", #" & pDataQuery & "#) And (STARTPAR_TITE.PTDATSCA)<=#" & pDataQuery & "#)) " & _
             "  GROUP BY STARTPAR_TITE.PTDATSCA) AS TEMP_DB_TOTALI " & _
             " GROUP BY TEMP_DB_TOTALI.DATAVALORE"

                ' The same command object first reads through the adapter and then becomes the
                ' INSERT command.
                Dim dataCommand As OleDbCommand = New OleDbCommand(sql2)
                dataCommand.Connection = pConnString
                dataCommand.CommandType = CommandType.Text

                Dim BB As OleDbDataAdapter = New OleDbDataAdapter()
                BB.SelectCommand = dataCommand
                Dim dtA As DataTable = New DataTable()
                BB.Fill(dtA)
                ' With no rows in the window, the freshly created table stays empty and the method
                ' still returns True.
                If dtA.Rows.Count > 0 Then
                    For Each DAR As DataRow In dtA.Rows
                        ' OleDb binds parameters by position, not by name, so the three
                        ' AddWithValue calls must stay in the same order as the VALUES list.
                        sql3 = "INSERT INTO tempRIEPILOGHI (DATAVALORE,FATTURATO,INCASSATO) VALUES (@DATAVALORE,@FATTURATO,@INCASSATO)"
                        dataCommand.CommandText = sql3
                        dataCommand.Parameters.Clear()
                        ' DATAVALORE arrives as a date and is stored as yyyy/MM/dd text; a Null
                        ' date makes ToDateTime throw, ending the method with False.
                        dataCommand.Parameters.AddWithValue("@DATAVALORE", Convert.ToDateTime(DAR("DATAVALORE")).ToString("yyyy/MM/dd"))
                        dataCommand.Parameters.AddWithValue("@FATTURATO", Convert.ToDouble(DAR("T_FATTURATO")))
                        dataCommand.Parameters.AddWithValue("@INCASSATO", Convert.ToDouble(DAR("T_INCASSATO")))
                        dataCommand.ExecuteNonQuery()
                    Next
                End If
                dataCommand.Dispose()
                dtA.Clear()
                BB.Dispose()

                ' Only pConnString is closed in this branch; the shared SQL connection is not used
                ' here.
                pConnString.Close()
            Else
                ' SQL mode ignores the caller's date and uses today as yyyyMMdd, a format SQL
                ' Server reads the same way under any language setting.
                pDataQuery = DateTime.Now.ToString("yyyyMMdd")

                ' SELECT INTO makes SQL Server create tempRIEPILOGHI with the outer aliases
                ' FATTURATO and INCASSATO, unlike the Access path, where T_FATTURATO and
                ' T_INCASSATO are remapped on insert.
                sql2 = "SELECT TEMP_DB_TOTALI.DATAVALORE, SUM(TEMP_DB_TOTALI.FATTURATO) AS FATTURATO, SUM(TEMP_DB_TOTALI.INCASSATO) AS INCASSATO " & _
             " INTO tempRIEPILOGHI " & _
             " FROM (SELECT MVDATDOC as DATAVALORE, SUM([STARTDOC_DETT].MVVALRNT) AS FATTURATO, 0 AS INCASSATO  " & _
             " FROM (((  [STARTDOC_MAST] INNER JOIN [STARTDOC_DETT] ON [STARTDOC_MAST].MVSERIAL = [STARTDOC_DETT].MVSERIAL) " & _
             "  LEFT JOIN  [STARTART_ICOL] ON [STARTDOC_DETT].MVCODART = [STARTART_ICOL].ARCODICE) " & _
             "   INNER JOIN [STARTTIP_DOC] ON [STARTDOC_MAST].MVTIPDOC = [STARTTIP_DOC].TDTIPDOC)  " & _
             " WHERE ([STARTDOC_MAST].MVDATDOC >= DateAdd(d, -" & pCurrencyDays & ", '" & pDataQuery & "')) " & _
             "AND ([STARTDOC_MAST].MVDATDOC <= '" & pDataQuery & "')  " & _
           "  AND ([STARTDOC_MAST].MVTIPCON = 'C') AND ([STARTDOC_MAST].MVFLVEAC = 'V') " & _
             "  AND ([STARTDOC_MAST].MVANNULL = 0) " & _
             " AND ([STARTTIP_DOC].TDMOVVAL = '+' OR [STARTTIP_DOC].TDMOVVAL = '-' OR ([STARTTIP_DOC].TDFATDIF=1) ) " & _
             "   AND ([STARTTIP_DOC].TDFLACCO <> 'S') " & _
             "  AND NOT EXISTS (SELECT  MVSERIAL FROM [STARTDOC_MAST] DOCMAST_2 WHERE [STARTDOC_MAST].MVRIFFAD = DOCMAST_2.MVSERIAL) " & _
              " AND (TDFORVAL = 0) " & _
             " GROUP BY MVDATDOC " & _
             " UNION " & _
             " SELECT STARTPAR_TITE.PTDATSCA as DATAVALORE, 0 as FATTURATO, Sum(STARTPAR_TITE.PTIMPORT) AS INCASSATO " & _
             "  FROM ((STARTPAR_TITE LEFT JOIN STARTDOC_MAST ON STARTPAR_TITE.PTSERDOC = STARTDOC_MAST.MVSERIAL) " & _
             " LEFT JOIN  STARTTIP_DOC ON STARTDOC_MAST.MVTIPDOC = STARTTIP_DOC.TDTIPDOC) " & _
             "  LEFT JOIN STARTCONTI ON (STARTPAR_TITE.PTTIPCON = STARTCONTI.ANTIPCON) AND (STARTPAR_TITE.PTCODCON = STARTCONTI.ANCODICE) " & _
             "  WHERE (((STARTTIP_DOC.TDFLVEAC)='V') AND ((STARTPAR_TITE.PTFLTIPO)='S') " & _
             "  AND ((STARTPAR_TITE.PTDATSCA)>=  DateAdd(d, -" & pCurrencyDays & ", '" & pDataQuery & "') And (STARTPAR_TITE.PTDATSCA)<='" & pDataQuery & "')) " & _
             "  GROUP BY STARTPAR_TITE.PTDATSCA) AS TEMP_DB_TOTALI " & _
             " GROUP BY TEMP_DB_TOTALI.DATAVALORE"

                ' Relies on the shared connection from the three-argument constructor; the Access
                ' connection is only closed at the end.
                If ConnessioneDatabase.State = ConnectionState.Closed Then ConnessioneDatabase.Open()
                Dim sqlCommand1 As New SqlCommand
                Dim sqlDropCommand As String

                sqlCommand1.CommandType = CommandType.Text
                sqlCommand1.Connection = ConnessioneDatabase

                ' Dropping any earlier server copy first lets SELECT INTO create the table again
                ' without a name clash.
                sqlDropCommand = "IF OBJECT_ID('tempRIEPILOGHI') IS NOT NULL "
                sqlDropCommand = sqlDropCommand & "BEGIN DROP TABLE tempRIEPILOGHI END "
                sqlCommand1.CommandText = sqlDropCommand
                sqlCommand1.ExecuteNonQuery()
                sqlCommand1.Dispose()

                ' One statement both computes the totals and creates the result table on the
                ' server.
                sqlCommand1.CommandText = sql2
                sqlCommand1.ExecuteNonQuery()

                ConnessioneDatabase.Close()
                pConnString.Close()

            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Backs up the named SQL database to pDestFile on the server's disk through the shared
    ''' connection. Returns an empty string on success and an error text otherwise; pPort is not
    ''' used.
    ''' </summary>
    Public Function BackupSQLDB(ByVal pDbName As String, ByVal pDestFile As String, Optional pPort As String = "") As String
        Dim mMessaggio As String = ""
        Try

            If ConnessioneDatabase.State = ConnectionState.Closed Then ConnessioneDatabase.Open()
            Dim oleDbCommand1 As New SqlCommand
            oleDbCommand1.CommandType = CommandType.Text
            ' Zero means no command timeout, so a long backup is not cut off by the client.
            oleDbCommand1.CommandTimeout = 0
            ' WITH INIT overwrites any backup sets already in the destination file, so the file
            ' holds only this backup.
            oleDbCommand1.CommandText = "BACKUP DATABASE @dbName TO DISK = @destFile WITH INIT "
            ' Nothing becomes an empty string, because a parameter whose value is Nothing is not
            ' sent to the server at all.
            oleDbCommand1.Parameters.AddWithValue("@dbName", If(pDbName, ""))
            oleDbCommand1.Parameters.AddWithValue("@destFile", If(pDestFile, ""))
            oleDbCommand1.Connection = ConnessioneDatabase
            oleDbCommand1.ExecuteNonQuery()

            ConnessioneDatabase.Close()

        Catch ex As SqlException
            ' SQL errors are reported with their error code in front of the message, other errors
            ' with the message alone.
            mMessaggio = ex.ErrorCode.ToString & " - " & ex.Message
        Catch ex As Exception
            mMessaggio = ex.Message
        End Try
        ' The connection is closed only on success; after an error the shared connection may
        ' remain open.
        Return mMessaggio
    End Function
    ''' <summary>
    ''' Returns as text the most recent user update recorded for the named database, or an empty
    ''' string when none is recorded. It uses the shared connection and lets exceptions reach the
    ''' caller.
    ''' </summary>
    Public Function LastWriteTimeInSQLDB(ByVal pDbName As String) As String

        ' sys.dm_db_index_usage_stats holds usage since the last SQL Server service start, so the
        ' value reflects only updates made after that restart.
        Dim sqlQuery As String = "select  max(last_user_update) as LastUpdate from  sys.dm_db_index_usage_stats " & _
                     "ius join  sys.databases db on ius.database_id = db.database_id where db.name = @dbName"

        Dim sqlReader As SqlDataReader
        Dim sqlCmd As SqlCommand
        Dim mRet As String = ""

        sqlCmd = New SqlCommand(sqlQuery, ConnessioneDatabase)
        sqlCmd.Parameters.AddWithValue("@dbName", If(pDbName, ""))

        'Apro la connessione
        If ConnessioneDatabase.State = ConnectionState.Closed Then ConnessioneDatabase.Open()

        sqlReader = sqlCmd.ExecuteReader()
        ' MAX always yields one row; when nothing is recorded the value is DBNull, whose ToString
        ' gives an empty string.
        If sqlReader.HasRows = True Then
            While sqlReader.Read()
                mRet = sqlReader("LastUpdate").ToString
            End While
        End If

        sqlReader.Close()

        sqlCmd.Connection.Close()

        ' The date text follows the current culture's format.
        Return mRet

    End Function

    ''' <summary>
    ''' Brackets a SQL Server identifier and doubles any closing bracket: a]b becomes [a]]b], and
    ''' Nothing becomes [].
    ''' </summary>
    Private Shared Function QuoteName(ByVal name As String) As String
        Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Returns customers of type C that are not flagged obsolete, from a table in the named
    ''' database, further filtered by pSqlString. On any error it returns the table as filled so
    ''' far, which may be empty.
    ''' </summary>
    Private Function Table_ClientiModificati(ByVal pSqlString As String, ByVal pLocalDBName As String, ByVal pTableName As String) As DataTable

        Dim dtOriginallyList As DataTable = New DataTable
        Try


            ' The database and table names pass through QuoteName, while pSqlString is inserted as
            ' raw SQL inside parentheses, so it must be a valid boolean expression on these
            ' columns.
            Dim XX As String = "SELECT [ANTIPCON],[ANCODICE],[ANDESCRI],[ANDESCR2],[ANINDIRI],[AN___CAP],[ANLOCALI],[ANPROVIN]," & _
                  "[ANTELEFO],[ANTELFAX],[ANNUMCEL],[ANCODFIS],[ANPARIVA],[ANCODPAG]," & _
                  "[ANCODBAN],[ANCODLIS],[AN__NOTE],[ANINDWEB],[AN_EMAIL],[UTCC],[UTCV]," & _
                  "[UTDC],[UTDV],[ANCODIVA],[ANCODSPE],[ANCAUTRA],[AN_PORTO],[ANSPEDIZ]," & _
                  "[ANPRZIVA],[ANDATNAS],[AN_SESSO],[ANFIDCAR],[ANDTRIFC],[ANDTSCFC]," & _
                   "[ANSMSCOM],[ANSMSPRO],[ANCONINC],[ANPROFES],[ANSOCNET],[ANORIGIN]," & _
            "[ANSMSCNZ],[ANSTMPRI],[ANFLOBSO],[ANFABOOK],[ANTWITTE],[AN_SKYPE]," & _
            "[ANSCOSER],[ANSCOART],[ANFLESPR],[ANPERS01],[ANPERS02],[ANPERS03],[ANPERS04],[ANPERS05]," & _
            "[ANPERS06],[ANPERS07],[ANPERS08],[ANPERS09],[ANCONHOT],[ANFATT_A],[ANTELEF2]," & _
            "[ANOPEPRE],[ANMSGAPP],[ANCODAPP],[ANDTSC_A],[ANDTSC_B],[ANRIFERI],[ANNOMEAN]," & _
            "[ANCOGNAN],[ANSCALIS],[ANDTSC_C],[ANOPZ_01],[ANOPZ_02] from " & QuoteName(pLocalDBName) & ".dbo." & QuoteName(pTableName) & " where [ANTIPCON]='C' AND [ANFLOBSO]='NO' AND (" & pSqlString & ")"

            'apro la connessione
            If ConnessioneDatabase.State = ConnectionState.Closed Then ConnessioneDatabase.Open()

            'apro un dataAdapter
            Using sqlAdapter As SqlDataAdapter = New SqlDataAdapter(XX, ConnessioneDatabase)
                'con questo comando si crea il dataTable
                sqlAdapter.Fill(dtOriginallyList)

            End Using
            'chiudo la connessione
            ConnessioneDatabase.Close()
            Return dtOriginallyList
        Catch ex As Exception

            ' Errors are swallowed; callers cannot tell a failed query from one with no matching
            ' rows.
            Return dtOriginallyList
        End Try


    End Function

    ''' <summary>
    ''' Replaces the contents of a customer table on a remote server with the local type C rows,
    ''' through a linked server named REMOTESERVER. Returns an empty string on success or an error
    ''' text for a SqlException; other exceptions reach the caller.
    ''' </summary>
    Public Function RemoteTransferTable(ByVal pLocalServerName As String, ByVal pLocalDBName As String, ByVal pLocalPSW As String, ByVal pTableName As String, ByVal pRemoteServerName As String, ByVal pRemoteDBName As String, ByVal pRemotePSW As String, ByVal pWhereClause As String) As String
        Dim mMsg As String = ""
        Try

            If ConnessioneDatabase.State = ConnectionState.Closed Then ConnessioneDatabase.Open()
            Dim oleDbCommand1 As New SqlCommand
            oleDbCommand1.CommandType = CommandType.Text

            Dim sstQueryTmp As String = ""
            ' Any earlier REMOTESERVER link, together with its login mappings, is removed so the
            ' definition below can be added again; USE MASTER then changes the session's database,
            ' which is why later statements use three-part names.
            sstQueryTmp = sstQueryTmp & "IF EXISTS(SELECT * FROM sys.servers WHERE name = N'REMOTESERVER') EXEC master.sys.sp_dropserver 'REMOTESERVER','droplogins'  " & System.Environment.NewLine
            sstQueryTmp = sstQueryTmp & "USE MASTER " & System.Environment.NewLine

            ' The linked server goes through the MSDASQL ODBC provider; the quotes in server name
            ' and password are doubled because they sit inside a T-SQL string literal.
            sstQueryTmp = sstQueryTmp & " EXEC sp_addlinkedserver 'REMOTESERVER', '', 'MSDASQL', NULL, NULL,'DRIVER={SQL Server};SERVER=" & Replace(pRemoteServerName, "'", "''") & ";UID=saNS;PWD=" & Replace(pRemotePSW, "'", "''") & ";' "
            ' Maps the local sa login to the remote saNS user with the given password for every
            ' query through REMOTESERVER.
            sstQueryTmp = sstQueryTmp & " EXEC sp_addlinkedsrvlogin @Rmtsrvname ='REMOTESERVER',  @useself ='false', @locallogin ='sa', @rmtuser = 'saNS', @rmtpassword = '" & Replace(pRemotePSW, "'", "''") & "'"

            oleDbCommand1.CommandText = sstQueryTmp
            oleDbCommand1.Connection = ConnessioneDatabase
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            ' Sets the server-wide remote query timeout to zero, meaning no limit, and applies it
            ' at once through RECONFIGURE.
            sstQueryTmp = "sp_configure 'remote query timeout', 0 " & System.Environment.NewLine & _
            " reconfigure WITH OVERRIDE "

            oleDbCommand1.CommandText = sstQueryTmp
            oleDbCommand1.Connection = ConnessioneDatabase
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()
            'svuoto la remote
            oleDbCommand1.CommandText = "DELETE FROM  [REMOTESERVER]." & QuoteName(pRemoteDBName) & ".[dbo]." & QuoteName(pTableName) & " "

            ' Empties the remote table before the insert, so the remote side ends with only the
            ' rows sent by this call.
            oleDbCommand1.Connection = ConnessioneDatabase
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            ' The INSERT target is an OPENQUERY over the remote table. The remote names sit inside
            ' the quoted query text, so their quotes are doubled after bracketing, while the local
            ' source is a plain three-part name.
            Dim sSqlCmdString As String = "insert OPENQUERY([REMOTESERVER], 'select [ANTIPCON],[ANCODICE],[ANDESCRI],[ANDESCR2],[ANINDIRI],[AN___CAP],[ANLOCALI],[ANPROVIN]," & _
                 "[ANTELEFO],[ANTELFAX],[ANNUMCEL],[ANCODFIS],[ANPARIVA],[ANCODPAG]," & _
                 "[ANCODBAN],[ANCODLIS],[AN__NOTE],[ANINDWEB],[AN_EMAIL],[UTCC],[UTCV]," & _
                 "[UTDC],[UTDV],[ANCODIVA],[ANCODSPE],[ANCAUTRA],[AN_PORTO],[ANSPEDIZ]," & _
                 "[ANPRZIVA],[ANDATNAS],[AN_SESSO],[ANFIDCAR],[ANDTRIFC],[ANDTSCFC]," & _
                  "[ANSMSCOM],[ANSMSPRO],[ANCONINC],[ANPROFES],[ANSOCNET],[ANORIGIN]," & _
           "[ANSMSCNZ],[ANSTMPRI],[ANFLOBSO],[ANFABOOK],[ANTWITTE],[AN_SKYPE]," & _
           "[ANSCOSER],[ANSCOART],[ANFLESPR],[ANPERS01],[ANPERS02],[ANPERS03],[ANPERS04],[ANPERS05]," & _
           "[ANPERS06],[ANPERS07],[ANPERS08],[ANPERS09],[ANCONHOT],[ANFATT_A],[ANTELEF2]," & _
           "[ANOPEPRE],[ANMSGAPP],[ANCODAPP],[ANDTSC_A],[ANDTSC_B],[ANRIFERI],[ANNOMEAN]," & _
           "[ANCOGNAN],[ANSCALIS],[ANDTSC_C],[ANOPZ_01],[ANOPZ_02] from " & Replace(QuoteName(pRemoteDBName), "'", "''") & ".[dbo]." & Replace(QuoteName(pTableName), "'", "''") & " ') SELECT [ANTIPCON],[ANCODICE],[ANDESCRI],[ANDESCR2],[ANINDIRI],[AN___CAP],[ANLOCALI],[ANPROVIN]," & _
             "[ANTELEFO],[ANTELFAX],[ANNUMCEL],[ANCODFIS],[ANPARIVA],[ANCODPAG]," & _
             "[ANCODBAN],[ANCODLIS],[AN__NOTE],[ANINDWEB],[AN_EMAIL],[UTCC],[UTCV]," & _
             "[UTDC],[UTDV],[ANCODIVA],[ANCODSPE],[ANCAUTRA],[AN_PORTO],[ANSPEDIZ]," & _
             "[ANPRZIVA],[ANDATNAS],[AN_SESSO],[ANFIDCAR],[ANDTRIFC],[ANDTSCFC]," & _
            "[ANSMSCOM],[ANSMSPRO],[ANCONINC],[ANPROFES],[ANSOCNET],[ANORIGIN]," & _
            "[ANSMSCNZ],[ANSTMPRI],[ANFLOBSO],[ANFABOOK],[ANTWITTE],[AN_SKYPE]," & _
            "[ANSCOSER],[ANSCOART],[ANFLESPR],[ANPERS01],[ANPERS02],[ANPERS03],[ANPERS04],[ANPERS05]," & _
            "[ANPERS06],[ANPERS07],[ANPERS08],[ANPERS09],[ANCONHOT],[ANFATT_A],[ANTELEF2]," & _
            "[ANOPEPRE],[ANMSGAPP],[ANCODAPP],[ANDTSC_A],[ANDTSC_B],[ANRIFERI],[ANNOMEAN]," & _
            "[ANCOGNAN],[ANSCALIS],[ANDTSC_C],[ANOPZ_01],[ANOPZ_02] from " & QuoteName(pLocalDBName) & ".dbo." & QuoteName(pTableName) & " where [ANTIPCON]='C' "
            ' pWhereClause must be a string, empty for no extra filter; its text is appended after
            ' AND without any quoting.
            If pWhereClause.Length > 0 Then
                sSqlCmdString = sSqlCmdString & " AND " & pWhereClause
            End If

            ' No timeout for the transfer itself, matching the server setting made above.
            oleDbCommand1.CommandTimeout = 0
            oleDbCommand1.CommandText = sSqlCmdString

            oleDbCommand1.Connection = ConnessioneDatabase
            oleDbCommand1.ExecuteNonQuery()
            oleDbCommand1.Dispose()

            ConnessioneDatabase.Close()

        Catch ex As SqlException
            ' Only SqlException is turned into a message; the remote DELETE may already have run
            ' when the insert fails.
            mMsg = "Errore: " & ex.ErrorCode.ToString & " - " & ex.Message.ToString
        End Try
        Return mMsg
    End Function

End Class
