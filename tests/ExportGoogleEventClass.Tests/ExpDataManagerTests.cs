/*
 * Exercises ExpDataManager against a SQLite copy of the host database that PrimoDb builds for each
 * test instance. The constructor connects m_ConnectionLocal to that file. Dispose closes the local
 * connection and the staging connection before the folder is deleted. The tests cover which events
 * are picked for export around a cutoff, how sync ids are assigned, the company web-code lookup,
 * creating and reopening the staging database, and the clock fallback of GetNetworkTime.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using ExportGoogleEventClass.ExportGCalendar;
using Xunit;

namespace ExportGoogleEventClass.Tests
{
    public class ExpDataManagerTests : IDisposable
    {
        /// <summary>
        /// Field initialisers run before the constructor, so the database file exists when
        /// ConnectData is called.
        /// </summary>
        private readonly PrimoDb _db = new PrimoDb();
        private readonly ExpDataManager _dm = new ExpDataManager();

        public ExpDataManagerTests()
        {
            _dm.ConnectData(_db.Path_);
        }

        public void Dispose()
        {
            // Connections are closed before _db.Dispose deletes their folder. m_LiteConnection is
            // null when a test never opened the staging database, hence the ?. operator.
            _dm.m_ConnectionLocal.Close();
            _dm.m_LiteConnection?.Close();
            _db.Dispose();
        }

        /// <summary>
        /// The values in each insert follow this order: id, start, end, subject, private flag,
        /// operator, resource, document serial, modified, created, sync id, last sync.
        /// </summary>
        private const string Ev = "INSERT INTO STARTCAL_EVENTI (EventID, StartDateTime, EndDateTime, Subject, IsPrivate, COD_OPERATORE, VAL_RISORSA, EVSERDOC, Modified, Created, IDSYNCROCALEND, LastSyncroDateTime) VALUES ";

        [Fact]
        public void ReadAllEvents_PicksNewChangedDeletedAndClosedEvents()
        {
            // Each row targets one case. 10 is new, 11 was modified after its last sync, 12 is
            // private, 13 lies before the cutoff, 14 is private with a document serial and a sync
            // id, and 15 has a serial but no sync id. 20 was deleted after a sync and 21 was
            // deleted without ever being synced.
            _db.Exec("DELETE FROM STARTCAL_EVENTI; DELETE FROM STARTCAL_EVENTI_DEL;" +
                Ev + "(10, '2030-01-10 09:00:00', '2030-01-10 10:00:00', 'nuovo', 0, 1, 1, 0, NULL, '2030-01-02 08:00:00', NULL, NULL);" +
                Ev + "(11, '2030-01-10 08:00:00', '2030-01-10 09:00:00', 'modificato', 0, 2, NULL, NULL, '2030-01-05 00:00:00', '2029-12-01 00:00:00', 'id11', '2030-01-04 00:00:00');" +
                Ev + "(12, '2030-01-11 09:00:00', '2030-01-11 10:00:00', 'privato', 1, 1, 1, 0, NULL, '2029-12-01 00:00:00', NULL, NULL);" +
                Ev + "(13, '2030-01-09 09:00:00', '2030-01-09 10:00:00', 'passato', 0, 1, 1, 0, NULL, '2029-12-01 00:00:00', NULL, NULL);" +
                Ev + "(14, '2030-01-12 09:00:00', '2030-01-12 10:00:00', 'chiuso', 1, 1, 1, 7, '2030-01-06 00:00:00', '2029-12-01 00:00:00', 'id14', '2030-01-05 00:00:00');" +
                Ev + "(15, '2030-01-12 11:00:00', '2030-01-12 12:00:00', 'documento', 0, 1, 1, 7, NULL, '2029-12-01 00:00:00', NULL, NULL);" +
                "INSERT INTO STARTCAL_EVENTI_DEL (EventID, StartDateTime, EndDateTime, Subject, COD_OPERATORE, VAL_RISORSA, DeleteDateTime, IDSYNCROCALEND, LastSyncroDateTime) VALUES " +
                "(20, '2030-01-10 09:00:00', '2030-01-10 10:00:00', 'cancellato', 1, 1, '2030-01-06 00:00:00', 'id20', '2030-01-05 00:00:00')," +
                "(21, '2030-01-10 09:00:00', '2030-01-10 10:00:00', 'mai sincronizzato', 1, 1, '2030-01-06 00:00:00', NULL, NULL)");

            // Both calls use the same company and cutoff and differ only in the last flag.
            DataTable open = _dm.ReadAllEvents(_dm.m_ConnectionLocal, "START", "2030-01-10 08:30:00", false);
            DataTable all = _dm.ReadAllEvents(_dm.m_ConnectionLocal, "START", "2030-01-10 08:30:00", true);

            // Only event 14 separates the two results: it appears only when the flag is true.
            // Events 12, 13, 15 and 21 are in neither result; note that 11 starts before the
            // cutoff yet is included.
            Assert.Equal(new[] { 10, 11, 20 }, open.Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r["EventID"])).OrderBy(i => i));
            Assert.Equal(new[] { 10, 11, 14, 20 }, all.Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r["EventID"])).OrderBy(i => i));
            // Rows are keyed by id to check the joined columns. Operator and resource names come
            // from lookups, and event 11's null resource gives DBNull.
            var byId = all.Rows.Cast<DataRow>().ToDictionary(r => Convert.ToInt32(r["EventID"]));
            Assert.Equal("Anna Verdi", byId[10]["OPDESCRI"]);
            Assert.Equal("Cabina 1", byId[10]["RSDESCRI"]);
            Assert.Equal(DBNull.Value, byId[11]["RSDESCRI"]);
            // DeleteDateTime tells the kinds apart: empty for an open event, the text 0 for the
            // closed event 14, and the deletion time for the deleted event 20.
            Assert.Equal("", Convert.ToString(byId[10]["DeleteDateTime"]));
            Assert.Equal("0", Convert.ToString(byId[14]["DeleteDateTime"]));
            Assert.Equal(new DateTime(2030, 1, 6), Convert.ToDateTime(byId[20]["DeleteDateTime"]));
            // Start times come back as date values, equal to the stored text.
            Assert.Equal(new DateTime(2030, 1, 10, 9, 0, 0), Convert.ToDateTime(byId[10]["StartDateTime"]));
        }

        [Fact]
        public void WriteIDGoogleEvent_GivesAnIdOnlyToEventsWithoutOne()
        {
            // The three events have a null, an empty and an already set sync id.
            _db.Exec("DELETE FROM STARTCAL_EVENTI;" +
                Ev + "(7, '2030-01-10 09:00:00', '2030-01-10 10:00:00', 'a', 0, 1, 1, 0, NULL, '2029-03-04 08:00:00', NULL, NULL);" +
                Ev + "(8, '2030-01-10 09:00:00', '2030-01-10 10:00:00', 'b', 0, 1, 1, 0, NULL, '2029-03-04 08:00:00', '', NULL);" +
                Ev + "(9, '2030-01-10 09:00:00', '2030-01-10 10:00:00', 'c', 0, 1, 1, 0, NULL, '2029-03-04 08:00:00', 'tenuto', NULL)");

            Assert.True(_dm.WriteIDGoogleEvent(_dm.m_ConnectionLocal, "START"));

            // A generated id is d, the creation date as yyyyMMdd, t, one to six digits, fd, then
            // the event id. Events 7 and 8 share a creation date, so they differ only in the
            // digits and the id suffix.
            Assert.Matches("^d20290304t[0-9]{1,6}fd7$", (string)_db.Scalar("SELECT IDSYNCROCALEND FROM STARTCAL_EVENTI WHERE EventID=7"));
            Assert.Matches("^d20290304t[0-9]{1,6}fd8$", (string)_db.Scalar("SELECT IDSYNCROCALEND FROM STARTCAL_EVENTI WHERE EventID=8"));
            // An existing id is kept, and an unknown company makes the call return false.
            Assert.Equal("tenuto", _db.Scalar("SELECT IDSYNCROCALEND FROM STARTCAL_EVENTI WHERE EventID=9"));
            Assert.False(_dm.WriteIDGoogleEvent(_dm.m_ConnectionLocal, "NOCOMPANY"));
        }

        [Fact]
        public void ReturnIDAZIENDA_GivesTheWebCodeOrEmpty()
        {
            // Gives company START a web code, so the lookup has something to return.
            _db.Exec("UPDATE ANA_AZIENDE SET AZCODWEB='W-START' WHERE AZCODAZI='START'");

            Assert.Equal("W-START", _dm.ReturnIDAZIENDA(_dm.m_ConnectionLocal, "START"));
            Assert.Equal("", _dm.ReturnIDAZIENDA(_dm.m_ConnectionLocal, "NOPE"));
            // After ConnectData is pointed at a file that does not exist, ReturnIDAZIENDA still
            // returns an empty string instead of throwing.
            _dm.ConnectData(Path.Combine(_db.Dir, "missing.mdb"));
            Assert.Equal("", _dm.ReturnIDAZIENDA(_dm.m_ConnectionLocal, "START"));
        }

        [Fact]
        public void ConnectLiteDB_CreatesTheStagingFileInTheFolderThenReopensIt()
        {
            string file = Path.Combine(_db.Dir, "syncrgcevent.sqlite");
            // The connection string names the full path, while ConnectLiteDB receives the file
            // name and the folder separately.
            _dm.BuildConnectString("Data Source=" + file + ";Version=3;");

            _dm.SetSqliteConnection();
            _dm.ConnectLiteDB("syncrgcevent.sqlite", _db.Dir);
            // The insert only succeeds if the first open created the SyncroEvents table.
            using (var cmd = new System.Data.SQLite.SQLiteCommand("INSERT INTO SyncroEvents (SyncroGoogleID, EventId) VALUES ('x', 1)", _dm.m_LiteConnection)) cmd.ExecuteNonQuery();
            _dm.m_LiteConnection.Close();

            Assert.True(File.Exists(file));
            // The file must be inside the folder, not at the path formed by joining folder and
            // name without a separator.
            Assert.False(File.Exists(_db.Dir + "syncrgcevent.sqlite"));

            // The reopen must keep the inserted row and find ConflictEvents empty, so the existing
            // staging file is used again rather than rebuilt.
            _dm.SetSqliteConnection();
            _dm.ConnectLiteDB("syncrgcevent.sqlite", _db.Dir);
            using (var cmd = new System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM SyncroEvents", _dm.m_LiteConnection))
                Assert.Equal(1L, cmd.ExecuteScalar());
            using (var cmd = new System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM ConflictEvents", _dm.m_LiteConnection))
                Assert.Equal(0L, cmd.ExecuteScalar());
        }

        /// <summary>
        /// The result must lie within five seconds of the local clock on either side.
        /// </summary>
        [Fact]
        public void GetNetworkTime_FallsBackToTheLocalClockWhenNoServerAnswers()
        {
            // The test host names no NtpServer, so no query is sent.
            Assert.InRange(WWWClass.GetNetworkTime(), DateTime.Now.AddSeconds(-5), DateTime.Now.AddSeconds(5));
        }
    }
}
