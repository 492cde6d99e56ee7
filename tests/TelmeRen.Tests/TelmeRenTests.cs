/*
 * Tests for the settings round trip, the reading of staged calendar events, the path from a Primo
 * database into the staging table, and the stop-window check. Every test runs in the shared
 * program folder, which is the current directory. The tests share static state:
 * ViewModelClass.Instance is replaced for each test, CyvevioDB.myParGenConfig is redirected, and
 * DB/syncrgcevent.sqlite is used by two tests. Private members are reached through reflection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using ExportGoogleCalendar.SettingsIni;
using ExportGoogleEventClass.ExportGCalendar;
using TelmeRen.Calendar;
using TelmeRen.GeneralHelper;
using TelmeRen.Parse;
using TelmeRen.Parser;
using TelmeRen.Resources.UI.Controls.Models;
using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Settings;
using TelmeRen.Synchronization;
using Xunit;

namespace TelmeRen.Tests
{
    /// <summary>
    /// Joining the "Program folder" collection gives the class the one shared ProgramFolder
    /// fixture, and xUnit does not run these tests in parallel with the others in that collection.
    /// </summary>
    [Collection("Program folder")]
    public class TelmeRenTests
    {
        /// <summary>
        /// Minimal ParSyncro.cnf with empty STOP_FROM and STOP_TO, so the settings test can check
        /// where the stop hours are filled in from.
        /// </summary>
        private const string Ini = "[AZIONE]\nCLOSE=F\nPAUSE=F\nFORCE=F\n[PARAMETRI]\nSTOP_FROM=\nSTOP_TO=\nENABLE_LOG=F\nDELCLEV=\nADDDAY_LIST=7\n";
        private readonly ProgramFolder _folder;

        public TelmeRenTests(ProgramFolder folder)
        {
            _folder = folder;
            // xUnit builds a new instance for each test, so each test starts from a fresh view
            // model; the first IsInRange assertion depends on its initial stop hours.
            ViewModelClass.Instance = new ViewModelClass();
        }

        private static ResultValidation StoreValue(Configuration.Settings st)
        {
            // StoreValue is private and static, so it is called through reflection; its
            // ResultValidation.Status is true when the save succeeds.
            return (ResultValidation)typeof(Configuration).GetMethod("StoreValue", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { st });
        }

        [Fact]
        public void Settings_SavedThenReadBackIntoTheViewModel()
        {
            File.WriteAllText("ParSyncro.cnf", Ini);
            // With TelmeRen.config removed and the stop hours empty, ReadSettings has nothing to
            // load and returns false.
            File.Delete("TelmeRen.config");
            Assert.False(Configuration.ReadSettings());

            var st = new Configuration.Settings
            {
                SyncRange = 15, SyncEmail = "studio@example.it", SyncPopUp = true, DeleteCloseEv = true,
                EventCategory = new Category { CategoryName = "Rosso", HexValue = "#ff887c", ColorNumber = "4" },
                StopFrom = new TimeSpan(13, 0, 0), StopTo = new TimeSpan(14, 30, 0)
            };
            Assert.True(StoreValue(st).Status);

            Assert.True(Configuration.ReadSettings());
            var vm = ViewModelClass.Instance;
            Assert.Equal(15, vm.SyncRange);
            Assert.Equal(15, Configuration.GetSyncRange);
            Assert.Equal("studio@example.it", vm.SyncEmail);
            Assert.Equal("4", vm.SelectedCategory.ColorNumber);
            Assert.True(vm.PopupEnabled);
            Assert.True(vm.DeletedCloseEventEnabled);
            Assert.Equal(new TimeSpan(14, 30, 0), vm.StopTo);
            // stop_from read from the ini file shows that the stored stop hours have reached
            // ParSyncro.cnf.
            Assert.Equal(new TimeSpan(13, 0, 0), new IniSettingsManager().IniReader().stop_from);
            Assert.True(Configuration.Read_CloseEvent_Settings());

            // Stop hours missing from ParSyncro.cnf are taken from TelmeRen.config and written back.
            File.WriteAllText("ParSyncro.cnf", Ini);
            // A fresh view model means the values below can only come from the files, not from
            // earlier state.
            ViewModelClass.Instance = new ViewModelClass();
            Assert.True(Configuration.ReadSettings());
            Assert.Equal(new TimeSpan(13, 0, 0), ViewModelClass.Instance.StopFrom);
            Assert.Equal(new TimeSpan(14, 30, 0), new IniSettingsManager().IniReader().stop_to);

            st.DeleteCloseEv = false;
            Assert.True(StoreValue(st).Status);
            // Read_CloseEvent_Settings follows the stored DeleteCloseEv, so saving false turns it
            // off.
            Assert.False(Configuration.Read_CloseEvent_Settings());
        }

        [Fact]
        public void RetrieveEvents_SplitsStagedEventsIntoUpsertsAndDeletions()
        {
            var dm = new ExpDataManager();
            dm.BuildConnectString(DbConfig.ConnStr);
            dm.SetSqliteConnection();
            dm.ConnectLiteDB("syncrgcevent.sqlite", Environment.CurrentDirectory + "\\DB");
            // Replaces the staging rows with two events: event 1 has operation '0' and event 2 has
            // operation '1'.
            using (var cmd = new System.Data.SQLite.SQLiteCommand("DELETE FROM SyncroEvents; INSERT INTO SyncroEvents (SyncroGoogleID, EventId, StartDate, StartTime, EndDate, EndTime, Subject, Location, Operatore, Risorse, SyncroDatetime, SyncroOperation) VALUES " +
                "('d20300101t1fd1', 1, '2030-01-10', '09:15:00', '2030-01-10', '10:00:00', 'Gialli Sara', 'Prima seduta', 'Anna Verdi', 'Cabina 1', '2030-01-05 08:00:00', '0')," +
                "('d20300101t1fd2', 2, '2030-01-11', '11:00:00', '2030-01-11', '11:30:00', 'Blu Marco', '', 'Luca Neri', '', '2030-01-05 08:00:00', '1')", dm.m_LiteConnection))
                cmd.ExecuteNonQuery();
            dm.m_LiteConnection.Close();

            var retrieve = typeof(Sync).GetMethod("RetrieveEvents", BindingFlags.NonPublic | BindingFlags.Instance);
            var sync = new Sync();
            // The second argument picks the rows: false returns the operation '0' rows and true
            // returns the operation '1' rows.
            var upserts = (List<CalendarEvent>)retrieve.Invoke(sync, new object[] { "SyncroEvents", false });
            var deletions = (List<CalendarEvent>)retrieve.Invoke(sync, new object[] { "SyncroEvents", true });

            var ev = Assert.Single(upserts);
            Assert.Equal("d20300101t1fd1", ev.Id);
            Assert.Equal("1", ev.EventId);
            Assert.Equal(new DateTime(2030, 1, 10), ev.StartDate);
            Assert.Equal(new TimeSpan(9, 15, 0), ev.StartTime);
            Assert.Equal(new TimeSpan(10, 0, 0), ev.EndTime);
            Assert.Equal("Prima seduta", ev.Description);
            // Location is built from Operatore and Risorse, while the Location column becomes
            // Description.
            Assert.Equal("OPERATORE: Anna Verdi" + Environment.NewLine + " RISORSE: Cabina 1", ev.Location);
            Assert.Equal(new DateTime(2030, 1, 5, 8, 0, 0), ev.LastUpdated);
            Assert.Equal("d20300101t1fd2", Assert.Single(deletions).Id);
            // A missing table gives null instead of an exception.
            Assert.Null(retrieve.Invoke(sync, new object[] { "NoTable", false }));
        }

        [Fact]
        public void ParseDB_StopsAtTheLicenceCheck_WriteDBBehindItStagesAndStampsTheChangedEvents()
        {
            // Company START gets a web code, and deleted event 2 already carries a Google ID and a
            // sync time.
            string db = _folder.PrimoDb("UPDATE ANA_AZIENDE SET AZCODWEB='W-START' WHERE AZCODAZI='START';" +
                "UPDATE STARTCAL_EVENTI_DEL SET IDSYNCROCALEND='d20261120t9fd2', LastSyncroDateTime='2026-12-01 10:00:00' WHERE EventID=2;");
            string parGen = Path.Combine(_folder.Dir, "ParGen.cnf");
            File.WriteAllText(parGen, "[CONN_SQL]\nTYPE=0\nPATH_DB=" + db + "\n[AZIENDA]\nCODICE_ULTIMA_USATA=START\n");
            // Points the parser at this ParGen.cnf, which selects the new database and company
            // START.
            CyvevioDB.myParGenConfig = parGen;

            // ParseDB stops at the licence check, logs it under Log, and leaves event 1 without a
            // Google ID.
            Assert.False(CyvevioParser.ParseDB());
            Assert.Contains("verifica licenza", File.ReadAllText(Directory.GetFiles(Path.Combine(_folder.Dir, "Log"))[0]));
            Assert.Equal(DBNull.Value, ProgramFolder.Exec(db, "SELECT IDSYNCROCALEND FROM STARTCAL_EVENTI WHERE EventID=1"));

            // Behind a passed check ParseDB goes on with its open Primo database and company as below.
            const BindingFlags Static = BindingFlags.NonPublic | BindingFlags.Static;
            // The private field accessoDatabase holds the ExpDataManager that ParseDB left open on
            // the Primo database.
            var dm = (ExpDataManager)typeof(CyvevioParser).GetField("accessoDatabase", Static).GetValue(null);
            dm.BuildConnectString(DbConfig.ConnStr);
            dm.SetSqliteConnection();
            dm.ConnectLiteDB("syncrgcevent.sqlite", Environment.CurrentDirectory + "\\DB");
            Assert.True(dm.WriteIDGoogleEvent(dm.m_ConnectionLocal, "START"));
            // Reads events from one second past today's midnight.
            var events = dm.ReadAllEvents(dm.m_ConnectionLocal, "START", DateTime.Now.ToString("yyyy-MM-dd 00:00:01"), false);
            // WriteDB is private and is called with the events, "0" and false; it must report
            // success.
            Assert.True((bool)typeof(CyvevioParser).GetMethod("WriteDB", Static).Invoke(null, new object[] { events, "0", false }));

            string staged = "SELECT SyncroGoogleID || ' ' || SyncroOperation || ' ' || SyncroDatetime FROM SyncroEvents WHERE EventId=";
            string stamped = " || ' ' || LastSyncroDateTime FROM STARTCAL_EVENTI";
            string lite = Path.Combine(_folder.Dir, "DB", "syncrgcevent.sqlite");
            // Joining ID, operation and time into one string lets a single scalar compare three
            // columns. Event 1 from STARTCAL_EVENTI is staged as '0' with the ID and time stamped
            // in Primo.
            Assert.Equal(ProgramFolder.Exec(db, "SELECT IDSYNCROCALEND || ' 0'" + stamped + " WHERE EventID=1"), ProgramFolder.Exec(lite, staged + "1"));
            // Deleted event 2 comes from STARTCAL_EVENTI_DEL and is staged as operation '1'.
            Assert.Equal(ProgramFolder.Exec(db, "SELECT IDSYNCROCALEND || ' 1'" + stamped + "_DEL WHERE EventID=2"), ProgramFolder.Exec(lite, staged + "2"));
        }

        [Fact]
        public void IsInRange_HoldsInsideTheStopWindowAlsoAcrossMidnight()
        {
            var vm = ViewModelClass.Instance;
            TimeSpan now = DateTime.Now.TimeOfDay, hour = TimeSpan.FromHours(1), day = TimeSpan.FromDays(1);
            // Moves one hour back and forward, wrapping around the day. At 00:30, before is 23:30
            // and after is 01:30, so the window crosses midnight.
            TimeSpan before = now < hour ? now - hour + day : now - hour, after = now + hour >= day ? now + hour - day : now + hour;

            Assert.False(Helper.IsInRange);
            vm.StopFrom = before; vm.StopTo = after;
            Assert.True(Helper.IsInRange);
            vm.StopFrom = after; vm.StopTo = before;
            // With the bounds swapped, the window covers every time except the two hours around
            // now.
            Assert.False(Helper.IsInRange);
        }
    }
}
