Imports Mono.Data.Sqlite
Imports Primo_730TS

''' <summary>
''' A Primo root of the test's own in a temporary folder: ParGen.cnf and DB\Primo.mdb (an SQLite file
''' read through the Jet stand-in) with one company, a private and a business customer and three
''' documents of the current month; the form FrmDoc opened over it, with its message boxes answered.
''' </summary>
Friend NotInheritable Class PrimoRoot
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temporary folder through a fresh Guid; Dispose deletes it.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "p730_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DbFile As String
    ''' <summary>
    ''' Text of every message box, in the order AnswerMessageBox found them.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public Form As FrmDoc
    ''' <summary>
    ''' Checks every 50 ms for an open message box; it runs only between Open and Dispose.
    ''' </summary>
    Private ReadOnly answerTimer As New Timer With {.Interval = 50}

    Public Sub New(Optional withParGen As Boolean = True)
        Directory.CreateDirectory(Path.Combine(Root, "DB"))
        DbFile = Path.Combine(Root, "DB", "Primo.mdb")
        ' Both dates fall in the current month, in the text form SQLite stores. This keeps the
        ' documents inside the range the form shows on load.
        Dim first = New Date(Today.Year, Today.Month, 1).ToString("yyyy-MM-dd HH:mm:ss")
        Dim second = New Date(Today.Year, Today.Month, 2).ToString("yyyy-MM-dd HH:mm:ss")
        ' A single batch of statements. TDFLRITS marks FTS as sent and DDT as not sent; article
        ' TS01 maps to expense type SR and TS02 to TK. Customer C2 has a VAT number and no tax
        ' code.
        Exec("CREATE TABLE ANA_AZIENDE (AZCODAZI VARCHAR(10), AZPIVAZI VARCHAR(20), AZCODFISAZI VARCHAR(20));
            CREATE TABLE STARTCONTI (ANTIPCON VARCHAR(1), ANCODICE VARCHAR(15), ANDESCRI VARCHAR(80), ANCODFIS VARCHAR(20), ANPARIVA VARCHAR(20));
            CREATE TABLE STARTTIP_DOC (TDTIPDOC VARCHAR(5), TDFLVEAC VARCHAR(1), TDCATDOC VARCHAR(2), TDFLRITS SMALLINT);
            CREATE TABLE STARTDOC_MAST (MVSERIAL INTEGER, MVNUMDOC INTEGER, MVDATDOC DATETIME, MVTIPDOC VARCHAR(5), MVFLVEAC VARCHAR(1), MVCATDOC VARCHAR(2), MVTIPCON VARCHAR(1), MVCODCON VARCHAR(15));
            CREATE TABLE STARTDOC_DETT (MVSERIAL INTEGER, CPROWNUM INTEGER, MVCODART VARCHAR(20), MVDESART VARCHAR(80), MVVALRIG DECIMAL(18,4), MVPESRIS DECIMAL(18,4), MVPRZNET DECIMAL(18,4));
            CREATE TABLE STARTART_ICOL (ARCODICE VARCHAR(20), ARTIPSPE VARCHAR(2));
            CREATE TABLE STARTEXP_TS (MVSERIAL INTEGER, CPROWNUM INTEGER, EXPDATHOUR VARCHAR(14), LASTFILENAME VARCHAR(100), TIPOOPERAZIONE VARCHAR(1), TIPOSPESA VARCHAR(2));
            INSERT INTO ANA_AZIENDE (AZCODAZI, AZPIVAZI, AZCODFISAZI) VALUES ('START', '01234567890', 'STDSTR80A01F205X');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANCODFIS, ANPARIVA) VALUES ('C', 'C1', 'Verdi Anna', 'VRDNNA75B41F205X', '');
            INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANCODFIS, ANPARIVA) VALUES ('C', 'C2', 'Poliambulatorio Srl', '', '05556667778');
            INSERT INTO STARTTIP_DOC (TDTIPDOC, TDFLVEAC, TDCATDOC, TDFLRITS) VALUES ('FTS', 'V', 'FA', 1);
            INSERT INTO STARTTIP_DOC (TDTIPDOC, TDFLVEAC, TDCATDOC, TDFLRITS) VALUES ('DDT', 'V', 'DT', 0);
            INSERT INTO STARTART_ICOL (ARCODICE, ARTIPSPE) VALUES ('TS01', 'SR');
            INSERT INTO STARTART_ICOL (ARCODICE, ARTIPSPE) VALUES ('TS02', 'TK');
            INSERT INTO STARTDOC_MAST (MVSERIAL, MVNUMDOC, MVDATDOC, MVTIPDOC, MVFLVEAC, MVCATDOC, MVTIPCON, MVCODCON) VALUES (1, 1, '" & first & "', 'FTS', 'V', 'FA', 'C', 'C1');
            INSERT INTO STARTDOC_MAST (MVSERIAL, MVNUMDOC, MVDATDOC, MVTIPDOC, MVFLVEAC, MVCATDOC, MVTIPCON, MVCODCON) VALUES (2, 2, '" & first & "', 'FTS', 'V', 'FA', 'C', 'C2');
            INSERT INTO STARTDOC_MAST (MVSERIAL, MVNUMDOC, MVDATDOC, MVTIPDOC, MVFLVEAC, MVCATDOC, MVTIPCON, MVCODCON) VALUES (3, 3, '" & second & "', 'FTS', 'V', 'FA', 'C', 'C1');
            INSERT INTO STARTDOC_MAST (MVSERIAL, MVNUMDOC, MVDATDOC, MVTIPDOC, MVFLVEAC, MVCATDOC, MVTIPCON, MVCODCON) VALUES (4, 1, '" & first & "', 'DDT', 'V', 'DT', 'C', 'C1');
            INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVDESART, MVVALRIG, MVPESRIS, MVPRZNET) VALUES (1, 1, 'TS01', 'Visita', 80, 0, 80);
            INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVDESART, MVVALRIG, MVPESRIS, MVPRZNET) VALUES (1, 2, 'TS02', 'Ticket', 20.5, 0, 20.5);
            INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVDESART, MVVALRIG, MVPESRIS, MVPRZNET) VALUES (1, 3, 'TS01', 'Visita bis', 10, 0, 10);
            INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVDESART, MVVALRIG, MVPESRIS, MVPRZNET) VALUES (2, 1, 'TS01', 'Visita', 120, 0, 120);
            INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVDESART, MVVALRIG, MVPESRIS, MVPRZNET) VALUES (3, 1, 'TS01', 'Controllo', 50, 0, 50);
            INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVDESART, MVVALRIG, MVPESRIS, MVPRZNET) VALUES (4, 1, 'TS01', 'Consegna', 5, 0, 5);")
        ' Leaving the file out lets a test check how the form behaves with no configuration.
        If withParGen Then
            ' TYPE=0 with PATH_DB points the form at this root's database; CODICE_ULTIMA_USATA
            ' picks the company START.
            File.WriteAllText(Path.Combine(Root, "ParGen.cnf"), "[CONN_SQL]" & vbCrLf & "TYPE=0" & vbCrLf & "PATH_DB=" & Root & "\DB\Primo.mdb" & vbCrLf &
                              "[AZIENDA]" & vbCrLf & "CODICE_ULTIMA_USATA=START" & vbCrLf)
        End If
        ' These are Shared fields of the program, so only one root can be live at a time. The
        ' Collection attribute on the tests keeps them from running side by side.
        Program.myParGenConfig = Root & "\ParGen.cnf"
        Program.MainPathApp = Root
        ' explorer.exe, started by the export, is the stand-in in stubs/bin
        Dim stubsBin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "bin"))
        ' PATH is process-wide and every root runs this step, so the folder is prepended only
        ' once.
        If Not Environment.GetEnvironmentVariable("PATH").Contains(stubsBin) Then
            Environment.SetEnvironmentVariable("PATH", stubsBin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        End If
        ' The handler is attached once here; Open starts the timer.
        AddHandler answerTimer.Tick, AddressOf AnswerMessageBox
    End Sub

    ''' <summary>Opens FrmDoc as Program.Main does; message boxes get the answer given.</summary>
    Public Function Open(Optional answer As DialogResult = DialogResult.Yes) As FrmDoc
        ' Set before the timer starts, so the first box shown during load already gets this
        ' answer.
        Me.Answer = answer
        answerTimer.Start()
        Form = New FrmDoc
        ' Show is not modal. DoEvents then runs the Load handler, and any message box it opens
        ' runs its own loop, in which the timer still ticks.
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>
    ''' Given to every box until it is changed.
    ''' </summary>
    Public Property Answer As DialogResult

    ' Mono's message box is a modal form holding its text in msgbox_text: record the text and answer it.
    Private Sub AnswerMessageBox(sender As Object, e As EventArgs)
        ' Copied to a list because answering a box closes it and changes OpenForms while the loop
        ' runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Only the message box type has this field; other forms, FrmDoc among them, get
            ' Nothing and are skipped.
            Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If field IsNot Nothing AndAlso f.Visible Then
                Messages.Add(CStr(field.GetValue(f)))
                ' Setting DialogResult on a modal form ends its modal loop, so the code that
                ' showed it gets this answer.
                f.DialogResult = Answer
            End If
        Next
    End Sub

    Public Function Ctl(Of T As Control)(name As String) As T
        ' The search goes through nested containers; Single throws if the name is missing or
        ' appears twice.
        Return CType(Form.Controls.Find(name, True).Single(), T)
    End Function

    Public ReadOnly Property Grid As DataGridView
        Get
            Return Ctl(Of DataGridView)("DGVDocument")
        End Get
    End Property

    Public Sub Click(button As String)
        Ctl(Of Button)(button).PerformClick()
        ' Lets the click's handler and the work it queues finish before the test checks the
        ' result.
        Application.DoEvents()
    End Sub

    Public Sub Exec(sql As String)
        ' A new connection each call, opened straight on the file and separate from the form's own
        ' access.
        Using c As New SqliteConnection("Data Source=" & DbFile)
            c.Open()
            Using cmd = c.CreateCommand()
                ' The text may hold several statements; the constructor relies on this for its
                ' whole schema.
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Rows(sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using c As New SqliteConnection("Data Source=" & DbFile)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        ' Each row becomes one string, its fields joined by "|", so a test
                        ' compares rows as short strings.
                        result.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r.GetValue(i)))))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is stopped first so that no tick reaches a form that is being disposed.
        answerTimer.Stop()
        If Form IsNot Nothing Then Form.Dispose()
        ' Releases pooled handles on the database file, so the folder can be deleted.
        SqliteConnection.ClearAllPools()
        Directory.Delete(Root, True)
    End Sub
End Class
