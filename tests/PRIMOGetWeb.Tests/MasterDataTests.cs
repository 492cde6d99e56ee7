/*
 * Tests the master-data upload. Data seeds the Primo tables for every test class, through
 * Env.Activated and ProgramTests.RunProgram. The single test runs the form's upload procedures one
 * after another against one activated company. It reads the results under store.json keys of the
 * form kind/primo/1001/..., and the WSDT stamps in the Primo database. A second round then checks
 * that rows are sent again only when their UTDV moves past the last stamp.
 */
using System;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using PRIMOSync_WebCalendar;
using Xunit;

namespace PRIMOGetWeb.Tests
{
    /// <summary>
    /// The master-data timer's jobs, started behind the activation (Env.Activated), run through the
    /// form's own procedures against the web stand-in.
    /// </summary>
    [Collection("cwd")]
    public class MasterDataTests
    {
        /// <summary>
        /// Company START, web code 1001, machine PC1. Operator 1 has OPNOBOOK 1 and works shift T1
        /// with hours O1, given in minutes. Treatment T/1 costs 50 with VAT code 22 and is tied to
        /// operator 1. Customer C1 holds a subscription of 10 with 3 used, and C2 has none.
        /// </summary>
        public const string Data =
            "INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI, AZCODWEB, AZWToken, AZWMachine, AZATTHIDE, AZLENCOD, AZMAILAZI, AZSMSABILIT, UTDV) VALUES ('START', 'Studio Test', '1001', 'tok', 'PC1', 0, 6, 'a@b.invalid', 0, '2026-12-01 09:00:00');" +
            "INSERT INTO STARTTAB_PLANNING (PLCODICE, PLDESCRI, PLSTATIM, PLENDTIM, PLWORKWE, PLTIMSCA, PLCOLONN, PL__VIEW, PLCOLORE, UTDV) VALUES ('PL1', 'Agenda', '08:00', '19:00', 'xtpCalendarDayMonday + xtpCalendarDayFriday', 15, 'OPE', 'DAY', 255, '2026-12-01 09:00:00');" +
            "INSERT INTO STARTOPERATORI (OPCODICE, OPDESCRI, OPPLANNI, OPCOLORE, UTDV, OPFLOBSO, OPFLESCL, OPSEQUEN, OPNOBOOK) VALUES (1, 'Anna', 'PL1', 255, '2026-12-01 09:00:00', 'NO', 'NO', 1, 1), (2, 'Luca', 'PL1', 65280, '2026-12-01 09:00:00', 'NO', 'NO', 2, 0);" +
            "INSERT INTO STARTOPER_TURN (OTCODOPE, OTCODTUR, OTORATUR, OTDAT_DA, OTDAT__A) VALUES (1, 'T1', 1, '2026-01-05 00:00:00', '2099-12-31 00:00:00');" +
            "INSERT INTO STARTTAB_TURNI_DETT (T2CODICE, T2ROWNUM, T2CODORA) VALUES ('T1', 1, 'O1'), ('T1', 2, 'O1');" +
            "INSERT INTO STARTTAB_ORARI (TOCODICE, TOORA1DA, TOMIN1DA, TOORA1_A, TOMIN1_A, TOORA2DA, TOMIN2DA, TOORA2_A, TOMIN2_A, TOFLRIPO) VALUES ('O1', 540, 0, 780, 0, 840, 30, 1440, 0, 0);" +
            "INSERT INTO STARTTAB_RISOR_SE (RSCODICE, RSDESCRI, RSCOLORE, RSPLANNI, UTDV, RSFLOBSO, RSSEQUEN) VALUES (1, 'Cabina', 255, 'PL1', '2026-12-01 09:00:00', 'NO', 1);" +
            "INSERT INTO STARTTAB_GEN (TGCHIAVE, TGCODICE, TGDESCR, TGVALORE) VALUES ('CODIVA', '22', 'Iva 22', 22);" +
            "INSERT INTO STARTART_ICOL (ARCODICE, ARDESCRI, ARCODIVA, ARPREZZO, UTDV, ARFLPRZIVAT, ARDURMIN, ARDURPOS, ARFLOBSO, ARFLESCL, ARFL_WEB, ARSEQUEN, ARTIPART, ARFLCOST) VALUES ('T/1', 'Massaggio', '22', 50, '2026-12-01 09:00:00', 'N', 30, 5, 'NO', 'NO', 'SI', 1, 'SER', 'NO');" +
            "INSERT INTO STARTART_OPER (AOCODSER, AOOPERAT) VALUES ('T/1', 1);" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANNOMEAN, ANCOGNAN, UTDV) VALUES ('C', 'C1', 'Gialli Sara', 'Sara', 'Gialli', '2026-12-01 09:00:00'), ('C', 'C2', 'Blu Marco', 'Marco', 'Blu', '2026-12-01 09:00:00');" +
            "INSERT INTO STARTDOC_MAST (MVSERIAL, MVTIPDOC, MVCATDOC, MVFLVEAC, MVNUMDOC, MVDATDOC, MVTIPCON, MVCODCON) VALUES (1, 'AB', 'AB', 'V', 7, '2026-11-02 00:00:00', 'C', 'C1');" +
            "INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVTIPRIG, MVCODART, MVDESART, MVPREPAG, MVSCAPRE) VALUES (1, 1, 'R', 'T/1', 'Massaggio', 0, 0);" +
            "INSERT INTO STARTSALDIABB (SBSERIAL, SBCODART, SBQTAABB, SBQTAUSA) VALUES (1, 'T/1', 10, 3);";

        [Fact]
        public void Upload_sends_rows_newer_than_the_last_sync_and_stamps_them()
        {
            using (var web = new Web())
            {
                // Invoice 2 for C2 is dated today, with one row valued 80 that the bill history
                // reports.
                string today = DateTime.Today.ToString("yyyy-MM-dd");
                Env.Activated(web, Data +
                    $"INSERT INTO STARTTIP_DOC (TDTIPDOC, TDFLVEAC, TDMOVVAL, TDFATDIF, TDFLACCO, TDFORVAL) VALUES ('FV', 'V', '+', 0, 'N', 0);" +
                    $"INSERT INTO STARTDOC_MAST (MVSERIAL, MVTIPDOC, MVFLVEAC, MVDATDOC, MVTIPCON, MVCODCON) VALUES (2, 'FV', 'V', '{today}', 'C', 'C2');" +
                    $"INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, MVTIPRIG, MVCODART, MVVALRNT) VALUES (2, 1, 'R', 'T/1', 80);");
                var form = new FrmSyncWebCalendar();

                // Each procedure runs against the same activated company and is expected to return
                // true.
                Assert.True(form.CompanyAddInfo_Procedure());
                Assert.True(form.Operatori_Procedure(true));
                Assert.True(form.Risorse_Procedure(true));
                Assert.True(form.Trattamenti_Procedure(true));
                Assert.True(form.Clienti_Procedure(true));
                Assert.True(form.BillHistory_Procedure());

                // Store parses store.json on every access, so st is a snapshot. Later checks read
                // web.Store again.
                var st = web.Store;
                Assert.Equal("Studio Test", (string)st["division/info/primo/1001/1001"]["info"]["division_name"]);
                Assert.Equal("PL1", (string)st["section/complete_info/primo/1001/1001/PL1"]["info"]["code"]);
                // PLWORKWE names Friday, and its start comes from PLSTATIM.
                Assert.Equal("08:00", (string)st["section/business_hours/primo/1001/1001/PL1"]["business_hours"]["fri"][0]["start"]);
                // operator 1 is not bookable, operator 2 is
                Assert.False((bool)st["operator/info/primo/1001/1001/PL1/1"]["info"]["AvailableForBooking"]);
                // AvailableForBooking follows OPNOBOOK: operator 1 has 1, operator 2 has 0.
                Assert.True((bool)st["operator/info/primo/1001/1001/PL1/2"]["info"]["AvailableForBooking"]);
                // The second span starts at 840 minutes plus 30, which is 14:30. The wildcard
                // matches any day.
                Assert.Equal("14:30", (string)st.SelectToken("['operator/worktime/primo/1001/1001/PL1/1'].worktime.normal.*.1.second.start_time"));
                // a shift that ends at midnight (1440 minutes) is sent as 00:00
                Assert.Equal("00:00", (string)st.SelectToken("['operator/worktime/primo/1001/1001/PL1/1'].worktime.normal.*.1.second.end_time"));
                Assert.Equal("Cabina", (string)st["section/resources/primo/1001/1001/PL1/1"]["info"]["description"]);
                var treat = st["division/treatments/primo/1001/1001/T/1"]["info"];
                // 50 plus 22% VAT is 61.
                Assert.Equal(61.0, (double)treat["price"]);
                // "1" is the operator that STARTART_OPER ties to T/1.
                Assert.Equal("1", (string)treat["specialist"][0]);
                // the subscription of C1 is not sent again with C2
                Assert.Equal(7, (int)st["customer/info/primo/1001/C1/0"]["info"]["subscription_list"][0]["treatments"][0]["treatment_qtytouse"]);
                Assert.Null(st["customer/info/primo/1001/C2/0"]["info"]["subscription_list"]);
                // Row value 80 of invoice 2 comes back as the string "80".
                Assert.Equal("80", (string)st["division/bill_history/primo/1001/1001"]["bill_history"].First.First["billed"]);

                // Every seeded row of these tables is stamped after the upload.
                foreach (var table in new[] { "ANA_AZIENDE", "STARTTAB_PLANNING", "STARTOPERATORI", "STARTTAB_RISOR_SE", "STARTART_ICOL" })
                    Assert.Equal(0L, Env.Scalar(Env.Db, $"SELECT COUNT(*) FROM {table} WHERE WSDT IS NULL"));
                Assert.Equal(0L, Env.Scalar(Env.Db, "SELECT COUNT(*) FROM STARTCONTI WHERE WSDT IS NULL"));

                // nothing changed since: nothing is sent again; a changed operator is
                int sent = web.Requests.Count;
                Assert.True(form.Operatori_Procedure(true));
                Assert.True(form.Clienti_Procedure(true));
                Assert.Equal(sent, web.Requests.Count);
                // UTDV is set one day past now, so the row is newer than its stamp.
                Env.Scalar(Env.Db, "UPDATE STARTOPERATORI SET OPDESCRI='Luca B', UTDV=datetime('now', '+1 day') WHERE OPCODICE=2");
                Assert.True(form.Operatori_Procedure(true));
                Assert.Equal("Luca B", (string)web.Store["operator/info/primo/1001/1001/PL1/2"]["info"]["Description"]);
                // Only the changed operator adds two more lines to the request log.
                Assert.Equal(sent + 2, web.Requests.Count);
            }
        }
    }
}
