using System;
using System.IO;
using System.Linq;
using PRIMOSync_WebCalendar;
using Xunit;

namespace PRIMOGetWeb.Tests
{
    /// <summary>
    /// The agenda timer's job, behind the activation: it goes local to web and web to local on
    /// alternate ticks (isLocalToWeb), through the WEB_MAST queue of the temporary database.
    /// </summary>
    [Collection("cwd")]
    public class AgendaTests
    {
        /// <summary>
        /// Three days ahead, in the text form SQLite compares. It is used both in the booking JSON
        /// and in the expected rows, so an expected end of 10:45 is the 10:00 start plus Duration
        /// 45.
        /// </summary>
        static readonly string Day = DateTime.Today.AddDays(3).ToString("yyyy-MM-dd");

        /// <summary>
        /// Writes Data/bookings/1001/PL1/{id}.json, where 1001 is the company's AZCODWEB in
        /// MasterDataTests.Data. Writing the same id again overwrites the file. Without remote,
        /// RemoteEventId is an empty string.
        /// </summary>
        static void Booking(Web web, int id, string change, string remote = "")
        {
            var dir = Directory.CreateDirectory(Path.Combine(web.Data, "bookings", "1001", "PL1")).FullName;
            // Doubled braces give literal JSON braces in the interpolated part only. OperatorCode
            // 2, CustomerId C1, BookingId 55 and Confirmed 1 reappear in the WEB_MAST assertion.
            File.WriteAllText(Path.Combine(dir, id + ".json"), $"{{\"Change\": \"{change}\", \"LocalEventId\": {id}, \"RemoteEventId\": \"{remote}\", \"StartDateTime\": \"{Day}T10:00:00\", \"Duration\": 45, " +
                "\"OperatorCode\": 2, \"ResourceCode\": 1, \"CustomerId\": \"C1\", \"TreatmentId\": \"T/1\", \"Quantity\": 1, \"State\": \"Booked\", \"SyncState\": \"New\", \"Blocked\": 0, " +
                "\"EventNote\": \"dal sito\", \"BookingId\": 55, \"Booking\": {\"SearchStart\": \"09:00\", \"SearchEnd\": \"12:00\", \"Confirmed\": 1, \"TotalPrice\": 61, \"TotalMinutes\": 45}}");
        }

        static void Tick(FrmSyncWebCalendar form, bool localToWeb)
        {
            // Both statics are reset on every tick, so a tick does not depend on what an earlier
            // test or tick left in them.
            FrmSyncWebCalendar.isLocalToWeb = localToWeb;
            FrmSyncWebCalendar.NextSync_FromWeb = "";
            Assert.True(form.EventsExport_Procedure(true));
        }

        [Fact]
        public void Web_to_local_puts_bookings_and_new_customers_in_the_temp_database()
        {
            using (var web = new Web())
            {
                Env.Activated(web, MasterDataTests.Data);
                Booking(web, 7, "Inserted");
                Directory.CreateDirectory(Path.Combine(web.Data, "customers", "1001"));
                // The customer has an empty Code and a day/month/year birth date. It is expected
                // back with code 0 and the date 1990-02-01.
                File.WriteAllText(Path.Combine(web.Data, "customers", "1001", "c.json"),
                    "{\"IdmUserId\": \"u-42\", \"Info\": {\"Code\": \"\", \"Name\": \"Ada\", \"Surname\": \"Neri\", \"Dateofbirth\": \"01/02/1990\", \"Email\": \"ada@mail.invalid\"}}");
                var form = new FrmSyncWebCalendar();

                Tick(form, false);

                Assert.Equal($"7|0|PL1|C1|2|45|0|I|55|1|{Day} 10:45:00", Env.Scalar(Env.TempDb,
                    "SELECT wmWebSerial || '|' || wmEventID || '|' || wmCodPlanning || '|' || wmCodCliente || '|' || wmCodOperatore || '|' || wmDuration || '|' || wmSTATO || '|' || wmAzione || '|' || wmBookingID || '|' || wmBookingConfirmed || '|' || wmEndDT FROM WEB_MAST"));
                Assert.Equal("Ada|Neri|0|1990-02-01|F", Env.Scalar(Env.TempDb, "SELECT wmName || '|' || wmSurname || '|' || wmCodCliente || '|' || wmDateOfBirth || '|' || wmSex FROM WEB_CUSTOMER WHERE wmWebIdmUserId='u-42'"));
                // LogEvents is relative to the current directory, Bin. Single fails unless exactly
                // one file matches.
                Assert.Contains("dal sito", File.ReadAllText(Directory.GetFiles("LogEvents", "Ins_W7_P_*").Single()));

                // handed once: the next tick has nothing new; a changed booking comes again as a modification
                Tick(form, false);
                Assert.Equal(1L, Env.Scalar(Env.TempDb, "SELECT COUNT(*) FROM WEB_MAST"));
                Booking(web, 7, "Modified", "12");
                // Moved a minute ahead so the rewritten file is newer than when the previous tick
                // read it.
                File.SetLastWriteTime(Path.Combine(web.Data, "bookings", "1001", "PL1", "7.json"), DateTime.Now.AddMinutes(1));
                Tick(form, false);
                // The remote id "12" of the modified booking becomes wmEventID, with action U.
                Assert.Equal("U|12", Env.Scalar(Env.TempDb, "SELECT wmAzione || '|' || wmEventID FROM WEB_MAST WHERE wmAzione <> 'I'"));
            }
        }

        [Fact]
        public void Local_to_web_sends_new_changed_and_deleted_events_and_the_answered_queue()
        {
            using (var web = new Web())
            {
                // Event 1 has W_EVENTID 0 and one 30-minute T/1 service row, so it has no web
                // counterpart yet.
                Env.Activated(web, MasterDataTests.Data +
                    $"INSERT INTO STARTCAL_EVENTI (EventID, StartDateTime, EndDateTime, Subject, Location, EVPLANNI, COD_OPERATORE, VAL_RISORSA, Modified, TIP_CONTO, COD_CONTO, W_EVENTID) VALUES (1, '{Day} 09:00:00', '{Day} 09:30:00', 'Gialli Sara', 'Cabina', 'PL1', 1, 1, '{Day} 08:00:00', 'C', 'C1', 0);" +
                    "INSERT INTO STARTCAL_EVENT_DETT (EVENTID, EVROWORD, EVROW_ID, EVTIPART, EVCODART, EVQUANTI, EVDURMIN) VALUES (1, 1, 1, 'SER', 'T/1', 1, 30);");
                var form = new FrmSyncWebCalendar();
                // two web bookings reach the queue; the host accepts 8 as its event 10 and refuses 9
                Booking(web, 8, "Inserted");
                Booking(web, 9, "Inserted");
                // A web-to-local tick first, so bookings 8 and 9 are in WEB_MAST before the
                // answers are set.
                Tick(form, false);
                // Plays the host's answers: 8 gets state 2 and event 10, 9 gets state 3 and event
                // 0.
                Env.Scalar(Env.TempDb, "UPDATE WEB_MAST SET wmSTATO = CASE wmWebSerial WHEN 8 THEN 2 ELSE 3 END, wmEventID = CASE wmWebSerial WHEN 8 THEN 10 ELSE 0 END");
                // Event 10 points back at web booking 8 through W_EVENTID.
                Env.Scalar(Env.Db, $"INSERT INTO STARTCAL_EVENTI (EventID, StartDateTime, EndDateTime, EVPLANNI, COD_OPERATORE, VAL_RISORSA, W_EVENTID) VALUES (10, '{Day} 10:00:00', '{Day} 10:45:00', 'PL1', 2, 1, 8)");

                Tick(form, true);

                var events = web.Store["events"]["1001"];
                // Keys are compared as sorted strings, so "1|10" means both local events 1 and 10
                // were sent.
                Assert.Equal("1|10", string.Join("|", events.Children().Select(e => (string)e.First["PrimoEventId"]).OrderBy(x => x)));
                var posted = events.Children().Select(e => e.First).Single(e => (int)e["PrimoEventId"] == 1);
                Assert.Equal("NotCompleted", (string)posted.SelectToken("Event..State"));
                Assert.Equal(1, (int)web.Store["events"]["1001"]["8"]["Event"]["Blocked"]);
                // Both answered rows, state 2 and state 3, are gone from the queue.
                Assert.Equal(0L, Env.Scalar(Env.TempDb, "SELECT COUNT(*) FROM WEB_MAST"));
                Assert.Equal(0L, Env.Scalar(Env.Db, "SELECT COUNT(*) FROM STARTCAL_EVENTI WHERE EventID=1 AND WSDT IS NULL"));

                // deleted in Primo (moved to CAL_EVENTI_DEL): the next local tick deletes it on the web
                Env.Scalar(Env.Db, "INSERT INTO STARTCAL_EVENTI_DEL (EventID, StartDateTime, EndDateTime, Subject, Location, EVPLANNI, COD_OPERATORE, VAL_RISORSA, TIP_CONTO, COD_CONTO, DeleteDateTime, WSDT, W_EVENTID) " +
                    "SELECT EventID, StartDateTime, EndDateTime, Subject, Location, EVPLANNI, COD_OPERATORE, VAL_RISORSA, TIP_CONTO, COD_CONTO, WSDT, datetime(WSDT, '-1 hour'), W_EVENTID FROM STARTCAL_EVENTI WHERE EventID=1; DELETE FROM STARTCAL_EVENTI WHERE EventID=1");
                // The copied row takes DeleteDateTime from the event's WSDT and gets a WSDT one
                // hour earlier. That leaves the deletion unstamped until this tick.
                Tick(form, true);
                // FirstOrDefault yields null when no stored event has PrimoEventId 1 any longer.
                Assert.Null(web.Store["events"]["1001"].Children().Select(e => e.First).FirstOrDefault(e => (int)e["PrimoEventId"] == 1));
                // The tick stamps WSDT at or past DeleteDateTime.
                Assert.Equal(1L, Env.Scalar(Env.Db, "SELECT COUNT(*) FROM STARTCAL_EVENTI_DEL WHERE WSDT >= DeleteDateTime"));
            }
        }
    }
}
