Imports System.Threading
Imports PrimoBackup

''' <summary>
''' The backup jobs, run by the program itself over a Primo root of the test's own (see PrimoRoot):
''' each starts from the schedule (Timer1), which runs the same backup as "Esegui (Salva)".
''' </summary>
<Collection("PrimoBackup")>
Public Class BackupTests

    ''' <summary>
    ''' File names only, sorted. The names hold the date as digits, so a plain sort puts them oldest
    ''' first.
    ''' </summary>
    Private Shared Function Backups(dir As String) As String()
        Return Directory.GetFiles(dir, "Primo_*.bak").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub Scheduled_backup_copies_the_database_and_skips_it_while_unchanged()
        Using p As New PrimoRoot()
            ' The default settings set a 30-minute schedule with the last run an hour ago, so a
            ' backup is due as soon as the program starts.
            p.Configure()
            p.StartProgram()
            ' SETTINGLASTBACKUPFILE filled in marks a finished backup; the log is the failure
            ' message.
            Assert.True(PrimoRoot.WaitFor(Function() p.ParLocValue("SETTINGLASTBACKUPFILE").Length > 0), p.Log())
            Dim first = Assert.Single(Backups(p.BackupDir))
            ' The name carries the date as eight digits and the time as hh.mm.ss.
            Assert.Matches("^Primo_\d{8}_\d\d\.\d\d\.\d\d\.bak$", first)
            ' ParLoc keeps a path that ends with the file name.
            Assert.EndsWith(first, p.ParLocValue("SETTINGLASTBACKUPFILE"))
            ' The copy is byte for byte the database.
            Assert.Equal(File.ReadAllBytes(p.Db), File.ReadAllBytes(Path.Combine(p.BackupDir, first)))
            Assert.Contains("Backup COMPLETATO", p.Log())
            ' After the backup, the program writes the time of the run into SETTINGLASTEXE.
            Assert.InRange(CDate(p.ParLocValue("SETTINGLASTEXE")), DateTime.Now.AddMinutes(-1), DateTime.Now)

            ' due again with the database unchanged: no copy
            Thread.Sleep(1100)
            ' Moving the last run back an hour makes the backup due again on a later tick, which
            ' reads ParLoc afresh.
            p.SetParLoc("SETTINGLASTEXE", DateTime.Now.AddHours(-1).ToString())
            ' The database file has not changed since the first copy, so the run is logged as
            ' skipped.
            Assert.True(PrimoRoot.WaitFor(Function() p.Log().Contains("Backup NON ESEGUITO per database invariato")))
            Assert.Single(Backups(p.BackupDir))

            ' A newer last-write time counts as a change. The pause keeps the new name, which has
            ' second resolution, from matching the earlier copy.
            File.SetLastWriteTime(p.Db, DateTime.Now)
            Thread.Sleep(1100)
            p.SetParLoc("SETTINGLASTEXE", DateTime.Now.AddHours(-1).ToString())
            ' A second copy appears beside the first.
            Assert.True(PrimoRoot.WaitFor(Function() Backups(p.BackupDir).Length = 2))
        End Using
    End Sub

    <Fact>
    Public Sub Scheduled_backup_runs_under_a_month_first_culture()
        Using p As New PrimoRoot()
            ' SETTINGLASTEXE is written in month-first en-US form, to be read back by the program
            ' under the same culture.
            p.Configure("SETTINGLASTEXE=" & DateTime.Now.AddHours(-1).ToString(New Globalization.CultureInfo("en-US")))
            Dim lang = Environment.GetEnvironmentVariable("LANG")
            ' The child process takes its culture from LANG when it starts. The variable is
            ' process-wide, so Finally puts it back.
            Environment.SetEnvironmentVariable("LANG", "en_US.UTF-8")
            Try
                p.StartProgram()
            Finally
                Environment.SetEnvironmentVariable("LANG", lang)
            End Try
            ' the form's load turns today into a date; the 13th to the 31st failed there under en-US
            Assert.True(PrimoRoot.WaitFor(Function() p.ParLocValue("SETTINGLASTBACKUPFILE").Length > 0), p.Log())
        End Using
    End Sub

    <Fact>
    Public Sub Backup_keeps_only_the_newest_copies_in_the_destination()
        Using p As New PrimoRoot()
            ' At most three earlier copies are to be kept.
            p.Configure("SETTINGCOPIES=3")
            For i = 1 To 5
                ' Five old copies with last-write times one day apart; the short pause keeps their
                ' creation order apart as well.
                File.WriteAllText(Path.Combine(p.BackupDir, "Primo_2020010" & i & "_10.00.00.bak"), "old")
                File.SetLastWriteTime(Path.Combine(p.BackupDir, "Primo_2020010" & i & "_10.00.00.bak"), New DateTime(2020, 1, i))
                Thread.Sleep(50)
            Next
            p.StartProgram()
            Assert.True(PrimoRoot.WaitFor(Function() p.ParLocValue("SETTINGLASTBACKUPFILE").Length > 0), p.Log())
            ' 3 copies kept besides the new one; the oldest go
            Assert.Equal({"Primo_20200103_10.00.00.bak", "Primo_20200104_10.00.00.bak", "Primo_20200105_10.00.00.bak",
                          Path.GetFileName(p.ParLocValue("SETTINGLASTBACKUPFILE"))}, Backups(p.BackupDir))
        End Using
    End Sub

    <Fact>
    Public Sub Backup_is_uploaded_by_ftp_where_only_the_newest_copies_stay()
        Using p As New PrimoRoot()
            ' SYNCRO=1 with the FTP address from StartFtp turns on the upload, with three copies
            ' kept.
            p.Configure("SYNCROFTP=" & p.StartFtp(), "SYNCRO=1", "SETTINGCOPIES=3")
            For i = 1 To 4
                ' The same four old copies sit on the server and in the local folder; the local
                ' ones get last-write times one day apart.
                File.WriteAllText(Path.Combine(p.FtpDir, "Primo_2020010" & i & "_10.00.00.bak"), "old")
                File.WriteAllText(Path.Combine(p.BackupDir, "Primo_2020010" & i & "_10.00.00.bak"), "old")
                File.SetLastWriteTime(Path.Combine(p.BackupDir, "Primo_2020010" & i & "_10.00.00.bak"), New DateTime(2020, 1, i))
            Next
            p.StartProgram()
            ' Waits for the sync line in the log, then checks that it reports success and no
            ' error.
            Assert.True(PrimoRoot.WaitFor(Function() p.Log().Contains("Sincronizzazione WEB")), p.Log())
            Assert.Contains("Sincronizzazione WEB Backup COMPLETATA", p.Log())
            Assert.DoesNotContain("Errore", p.Log())
            Dim uploaded = Backups(p.FtpDir)
            ' Three old copies plus the new one: the oldest old copy was removed from the server.
            Assert.Equal(4, uploaded.Length)
            Assert.Equal("Primo_20200102_10.00.00.bak", uploaded(0))
            ' The new copy's name sorts last, and its content is the database.
            Assert.Equal(File.ReadAllBytes(p.Db), File.ReadAllBytes(Path.Combine(p.FtpDir, uploaded(3))))
            ' the copy made for the upload is recorded and the local copies are kept to the same count
            Assert.True(PrimoRoot.WaitFor(Function() p.ParLocValue("SETTINGLASTBACKUPFILE").EndsWith(uploaded(3))))
            ' The local folder ends with the same four names as the server.
            Assert.Equal(uploaded, Backups(p.BackupDir))
        End Using
    End Sub

    <Fact>
    Public Sub Web_extract_is_a_cleaned_copy_of_the_database_in_the_destination()
        Using p As New PrimoRoot()
            ' A second company with a value in AZMAILUPUSR, both of which must be gone from the
            ' extract.
            p.Sql("INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI, AZMAILUPUSR) VALUES ('DEMO1', 'Demo', 'x')")
            ' UNLKDB=1 asks for the extract. No FTP server is started for this address.
            p.Configure("SYNCROFTP=ftp://127.0.0.1:1/", "UNLKDB=1")
            p.StartProgram()
            Assert.True(PrimoRoot.WaitFor(Function() p.Log().Contains("Sblocco database")), p.Log())
            Assert.Contains("Sblocco database : COMPLETATO.", p.Log())
            ' The extract is written to the backup folder under the database's own name.
            Dim extract = Path.Combine(p.BackupDir, "Primo.mdb")
            Dim tables = PrimoRoot.Query(extract, "SELECT name FROM sqlite_master WHERE type = 'table'")
            Assert.Contains("STARTCONTI", tables)
            ' None of the listed tables survives in the extract.
            Assert.Empty(tables.Intersect({"DEMOCONTI", "ANA_PERMES", "NUM_CONN", "RELEASE", "UTE_AZI", "UTE_CALEND", "UTE_TASRAP"}))
            ' Only company START is left.
            Assert.Equal({"START"}, PrimoRoot.Query(extract, "SELECT AZCODAZI FROM ANA_AZIENDE"))
            Assert.Empty(PrimoRoot.Query(extract, "SELECT name FROM pragma_table_info('ANA_AZIENDE') WHERE name = 'AZMAILUPUSR'"))
            ' ANA_UTENTI is cut down to these three columns, in this order.
            Assert.Equal({"UTCODICE", "UTDESUTE", "UTCOLORE"}, PrimoRoot.Query(extract, "SELECT name FROM pragma_table_info('ANA_UTENTI')"))
            ' The source database keeps DEMOCONTI, so the cleaning works only on the copy.
            Assert.Contains("DEMOCONTI", PrimoRoot.Query(p.Db, "SELECT name FROM sqlite_master WHERE type = 'table'"))
        End Using
    End Sub

    <Fact>
    Public Sub App_extract_is_uploaded_and_announced_to_the_web_service()
        Using p As New PrimoRoot()
            ' Yesterday's date, in the text form SQLite stores.
            Dim day = DateTime.Today.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss")
            ' the day before sums to a whole number (50), the day to 100 + 23.5
            p.Sql("INSERT INTO STARTTIP_DOC (TDTIPDOC, TDFLVEAC, TDMOVVAL, TDFATDIF, TDFLACCO, TDFORVAL) VALUES ('BKF', 'V', '+', 0, 'N', 0);" &
                  "INSERT INTO STARTDOC_MAST (MVSERIAL, MVTIPDOC, MVFLVEAC, MVTIPCON, MVCODCON, MVDATDOC, MVANNULL) VALUES (90700, 'BKF', 'V', 'C', 'C1', '" & DateTime.Today.AddDays(-2).ToString("yyyy-MM-dd HH:mm:ss") & "', 0);" &
                  "INSERT INTO STARTDOC_MAST (MVSERIAL, MVTIPDOC, MVFLVEAC, MVTIPCON, MVCODCON, MVDATDOC, MVANNULL) VALUES (90701, 'BKF', 'V', 'C', 'C1', '" & day & "', 0);" &
                  "INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVVALRNT) VALUES (90700, 1, 'X', 50);" &
                  "INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVVALRNT) VALUES (90701, 1, 'X', 100);" &
                  "INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVCODART, MVVALRNT) VALUES (90701, 2, 'X', 23.5);" &
                  "CREATE INDEX TIPO_CODICE ON STARTART_ICOL (ARTIPART, ARCODICE)")
            ' APPDB=1 asks for the app extract, which is uploaded by FTP and then announced to the
            ' web service.
            p.Configure("SYNCROFTP=" & p.StartFtp(), "SYNCRO=1", "UNLKDB=1", "APPDB=1")
            ' Started before the program so that StartProgram writes this address into the
            ' program's config.
            p.StartWeb()
            p.StartProgram()
            Assert.True(PrimoRoot.WaitFor(Function() p.Log().Contains("WebService (for App)")), p.Log())
            Assert.Contains("Sblocco database (for App): COMPLETATO.", p.Log())
            Assert.Contains("WebService (for App) : Result 0 (Esito OK)", p.Log())
            ' The web service's call log records the uploaded file name after a tab.
            Assert.Contains(vbTab & "Primo.mdb", File.ReadAllText(Path.Combine(p.Root, "Web", "calls.log")))
            Dim extract = Path.Combine(p.FtpDir, "Primo.mdb")
            ' Yesterday's row sums document 90701: 100 + 23.5 = 123.5. Document 90700, two days
            ' back, with its 50, is not part of it.
            Assert.Equal({"123.5"}, PrimoRoot.Query(extract, "SELECT FATTURATO FROM tempRIEPILOGHI WHERE DATAVALORE = '" & DateTime.Today.AddDays(-1).ToString("yyyy/MM/dd") & "'"))
            ' These tables are dropped from the app extract.
            Assert.Empty(PrimoRoot.Query(extract, "SELECT name FROM sqlite_master WHERE type = 'table' AND name IN ('ANA_UTENTI', 'STARTTIP_DOC', 'STARTPAR_TITE')"))
            ' STARTDOC_MAST keeps only these five columns, in this order.
            Assert.Equal({"MVSERIAL", "MVCATDOC", "MVCODCON", "MVDATABBDAL", "MVDATABB_AL"}, PrimoRoot.Query(extract, "SELECT name FROM pragma_table_info('STARTDOC_MAST')"))
        End Using
    End Sub

    <Fact>
    Public Sub Watchdog_keeps_the_program_while_Primo_runs_and_ends_it_after()
        Using p As New PrimoRoot()
            ' VEREXE=T makes the program watch for a running Primo process.
            p.Configure("VEREXE=T")
            ' The host is started before the program, so the watchdog finds it from the first
            ' check.
            Dim host = p.StartHost()
            Dim program = p.StartProgram()
            ' A finished backup shows the program is up and ticking.
            Assert.True(PrimoRoot.WaitFor(Function() p.ParLocValue("SETTINGLASTBACKUPFILE").Length > 0), p.Log())
            Thread.Sleep(2000)
            ' The program keeps running two seconds later, while the host is alive.
            Assert.False(program.HasExited)
            host.Kill()
            ' Waiting for the host to exit makes sure the watchdog no longer sees it.
            host.WaitForExit()
            ' another Primo on this machine (./run) keeps the program running
            If Diagnostics.Process.GetProcessesByName("Primo").Length = 0 Then Assert.True(program.WaitForExit(30000), "still running")
        End Using
    End Sub

    <Fact>
    Public Sub Contacts_extract_uploads_the_customers_encrypted()
        Using p As New PrimoRoot()
            ' One customer (C) and one supplier (F); only the customer belongs in the extract.
            p.Sql("INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI) VALUES ('C', 'BK1', 'Cliente backup'), ('F', 'BK2', 'Fornitore backup')")
            ' UNLKNS=1 asks for the contacts extract, uploaded by FTP.
            p.Configure("SYNCROFTP=" & p.StartFtp(), "SYNCRO=1", "UNLKNS=1")
            p.StartProgram()
            Assert.True(PrimoRoot.WaitFor(Function() p.Log().Contains("Sblocco database")), p.Log())
            Assert.Contains("Sblocco database (for SYVIVAN): COMPLETATO.", p.Log())
            ' The file on the server is the encrypted one.
            Dim sent = Path.Combine(p.FtpDir, "custxml_enc.xml")
            ' The customer's name does not appear in plain text.
            Assert.DoesNotContain("Cliente backup", File.ReadAllText(sent))
            Dim plain = Path.Combine(p.Root, "cust.xml")
            ' Decrypted with the program's own class into a file in the root.
            clsProtectXmlFile.Decrypt(sent, plain)
            Assert.Contains("<ANCODICE>BK1</ANCODICE>", File.ReadAllText(plain))
            ' The supplier code is absent, so only customers are exported.
            Assert.DoesNotContain("BK2", File.ReadAllText(plain))
        End Using
    End Sub

End Class
