/*
 * Tests FrmConnectFE's invoice procedures end to end against primoweb.py. Activated builds the
 * document database with the seeded company and the test's invoices, builds an empty WConnect
 * database, points ConfigLibrary and PrimoParser's static state at them and at the web URI, and
 * returns a new form. Each test then runs Invoice_Procedure or AskStateInvoice_OUT and checks the
 * MVSTATFE states, the files under ExportFile, the documents the web script saved in store.json,
 * or the rows imported into WEB_INVOICEIN. The database paths and db are shared statics, so the
 * tests depend on the "cwd" collection running them one at a time.
 */
using System.IO;
using System.Linq;
using ConnectorFE.DBManager;
using ConnectorFE.Utils.Lib;
using Newtonsoft.Json.Linq;
using Xunit;

namespace ConnectorFE.Tests
{
    /// <summary>
    /// The bills timer's jobs, started behind the activation: the state ParseDB leaves once the
    /// company is active is set here, then the form's own procedures run against the web stand-in.
    /// </summary>
    [Collection("cwd")]
    public class InvoiceJobsTests
    {
        /// <summary>
        /// Seeds company START with web code 1001 and an empty AZPIVAZI, customers C1 (VAT and SDI
        /// code) and C2 (tax code only), document type FV, VAT codes 22 (22%) and E10 (0, with
        /// TGTESTO3 N4), payment BB, and NUM_CONN's NCNEXTTIMEIDFE at '0'.
        /// </summary>
        const string Company = "INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI, AZCODWEB, AZPIVAZI, AZNAZFIS, AZCODFISAZI, AZINDAZI, AZLOCAZI, AZCAPAZI, AZPROAZI, AZREGFIS, AZESIIVA, AZIMPBOL, AZMINBOL) " +
            "VALUES ('START', 'Studio \"Test\"', '1001', '', 'IT', 'RSSMRA80A01F205X', 'Via A 1', 'Milano', '20100', 'MI', 'RF19', 'I', 2, 77.47);" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANPARIVA, ANCODFIS, ANINDIRI, AN___CAP, ANLOCALI, ANPROVIN, ANCODSDI, ANFLESFE) VALUES ('C', 'C1', 'Rossi Srl', '09876543210', '09876543210', 'Via B 2', '10100', 'Torino', 'TO', 'ABC1234', 0);" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANNOMEAN, ANCOGNAN, ANCODFIS, ANINDIRI, AN___CAP, ANLOCALI, ANPROVIN, ANFLESFE) VALUES ('C', 'C2', 'Mario', 'Bianchi', 'BNCMRA80A01H501U', 'Via C 3', '00100', 'Roma', 'RM', 0);" +
            "INSERT INTO STARTTIP_DOC (TDTIPDOC, TDFLVEAC, TDCODMIN, TDFLFATE) VALUES ('FV', 'V', 'TD01', 1);" +
            "INSERT INTO STARTTAB_GEN (TGCHIAVE, TGCODICE, TGDESCR, TGVALORE, TGSPUNTA2) VALUES ('CODIVA', '22', 'Iva 22', 22, 0);" +
            "INSERT INTO STARTTAB_GEN (TGCHIAVE, TGCODICE, TGDESCR, TGTESTO3, TGVALORE, TGSPUNTA2) VALUES ('CODIVA', 'E10', 'Esente', 'N4', 0, 1);" +
            "INSERT INTO STARTTAB_GEN (TGCHIAVE, TGCODICE, TGDESCR, TGTESTO3) VALUES ('PAGAME', 'BB', 'Bonifico', 'MP05');" +
            "INSERT INTO NUM_CONN (NCNEXTTIMEIDFE) VALUES ('0');";

        /// <summary>
        /// Invoice(2, "C2", "VX", 2, 150, 0, "E10", 100, 50) gives master row 2 with state 2 and
        /// totals 150/0, a totals row at rate 0 (only vat "22" gives 22), and detail rows (1, 10,
        /// 100) and (2, 20, 50).
        /// </summary>
        static string Invoice(int serial, string customer, string carrier, int state, decimal imp, decimal iva, string vat, params decimal[] rows)
        {
            var sql = "INSERT INTO STARTDOC_MAST (MVSERIAL, MVTIPDOC, MVCATDOC, MVFLVEAC, MVNUMDOC, MVALFDOC, MVDATDOC, MVTIPCON, MVCODCON, MVCODVAL, MVCODTRA, MVTOTIMP, MVTOTIVA, MVSCOVAL, MVSCODC1, MVSCODC2, MVSCODC3, MVFLIVAT, MVSTATFE) " +
                $"VALUES ({serial}, 'FV', 'FA', 'V', {serial}, '', '2026-12-01 00:00:00', 'C', '{customer}', 'EUR', '{carrier}', {imp}, {iva}, 0, 0, 0, 0, 'N', {state});" +
                $"INSERT INTO STARTDOC_TOTA (MVSERIAL, MVCODIVA, MVVALIVA, MVIMPIMP, MVIMPIVA) VALUES ({serial}, '{vat}', {(vat == "22" ? 22 : 0)}, {imp}, {iva});";
            for (int i = 0; i < rows.Length; i++)
                sql += "INSERT INTO STARTDOC_DETT (MVSERIAL, CPROWNUM, CPROWORD, MVTIPRIG, MVCODART, MVDESART, MVUNIMIS, MVPESRIS, MVCODIVA, MVVALRNT) " +
                    $"VALUES ({serial}, {i + 1}, {(i + 1) * 10}, 'R', 'A{i}', 'Riga {i}', 'NR', 1, '{vat}', {rows[i]});";
            return sql;
        }

        /// <summary>
        /// Path of the document database from the last Activated call; the assertions read it.
        /// </summary>
        static string db;

        /// <summary>
        /// Databases are built before the statics are set and the connections opened; every call
        /// overwrites the PrimoParser state left by the previous test.
        /// </summary>
        static FrmConnectFE Activated(Web web, string sql)
        {
            db = Env.MakeDb(Path.Combine(Env.Dir, "DB", "Primo.mdb"), "stubs/Primo/primo.sql", Company + sql);
            var temp = Env.MakeDb(Path.Combine(Env.Dir, "DB", "WConnect.mdb"), "002_ConnectorFE/src/WConnect.sql", "");
            ConfigLibrary.PUBLIC_ENV = web.Uri;
            PrimoParser.TypeDB = "0";
            PrimoParser.lastAzienda = "START";
            PrimoParser.MOD_OFFICE = "F";
            PrimoParser.DatiAzienda = new Azienda { IDAzienda = "1001", AZWToken = "tok-1001", AZWSUsr = "", AZWUPS = "" };
            PrimoParser.accessoDatabase.ConnectData(db);
            PrimoParser.accessoDatabase.ConnectTempData(temp);
            return new FrmConnectFE();
        }

        /// <summary>
        /// Returns the "changes" array of company 1001's store.json as objects, in file order.
        /// </summary>
        static JObject[] Stored(Web web) =>
            ((JArray)JObject.Parse(File.ReadAllText(Path.Combine(web.Company("1001"), "store.json")))["changes"]).Cast<JObject>().ToArray();

        [Fact]
        public void Export_sends_every_waiting_invoice_and_marks_it_sent()
        {
            using (var web = new Web())
            {
                // 1: two instalments, no carrier; 2: a carrier code with no carrier row, no instalments,
                // VAT-exempt over the stamp threshold; 3: not ready; 4: 22% after 2; 5: no VAT totals, after
                // a sent one. The seller has no VAT number.
                var form = Activated(web, Invoice(1, "C1", "", 2, 100, 22, "22", 100) + Invoice(2, "C2", "VX", 2, 150, 0, "E10", 100, 50) + Invoice(3, "C1", "", 1, 10, 0, "E10", 10) +
                    Invoice(4, "C2", "", 2, 100, 22, "22", 100) + Invoice(5, "C2", "", 2, 10, 0, "22", 10) + "DELETE FROM STARTDOC_TOTA WHERE MVSERIAL=5;" +
                    "INSERT INTO STARTDOC_RATE (RTSERIAL, RTNUMRAT, RTIMPRAT, RTDATRAT, RTTIPPAG) VALUES (1, 1, 61, '2026-12-31 00:00:00', 'BB'), (1, 2, 61, '2027-01-31 00:00:00', 'BB');");
                // Resolved against Env.Dir, which became current when Web first touched Env, so
                // only files from this run are counted.
                if (Directory.Exists("ExportFile")) Directory.Delete("ExportFile", true);

                Assert.True(form.Invoice_Procedure(true));

                // Invoices 1, 2, 4 and 5 move from state 2 to 3; invoice 3, at state 1, is left as
                // it was.
                Assert.Equal("3 3 1 3 3", string.Join(" ", Enumerable.Range(1, 5).Select(i => Env.Scalar(db, "SELECT MVSTATFE FROM STARTDOC_MAST WHERE MVSERIAL=" + i))));
                // One export file per sent invoice, compared by the first eight characters of each
                // name after sorting.
                Assert.Equal(new[] { "jex_FE1_", "jex_FE2_", "jex_FE4_", "jex_FE5_" }, Directory.GetFiles("ExportFile").Select(f => Path.GetFileName(f).Substring(0, 8)).OrderBy(f => f));
                var docs = Stored(web);
                Assert.Equal(new[] { "1", "2", "4", "5" }, docs.Select(d => (string)d["BillId"]));
                var first = docs[0]["Doc"];
                // The seller's AZPIVAZI is empty, so no IdFiscaleIVA block is produced.
                Assert.Null(first["FatturaElettronicaHeader"]["CedentePrestatore"]["DatiAnagrafici"]["IdFiscaleIVA"]);
                Assert.Equal("Studio \"Test\"", (string)first["FatturaElettronicaHeader"]["CedentePrestatore"]["DatiAnagrafici"]["Anagrafica"]["Denominazione"]);
                // The two STARTDOC_RATE rows of invoice 1 become two payment details.
                Assert.Equal(2, first["FatturaElettronicaBody"]["DatiPagamento"]["DettaglioPagamento"].Count());
                var second = docs[1]["Doc"]["FatturaElettronicaBody"];
                // Invoice 2 has no instalment rows but has two detail rows.
                Assert.Null(second["DatiPagamento"]["DettaglioPagamento"]);
                Assert.Equal(2, second["DatiBeniServizi"]["DettaglioLinee"].Count());
                // Invoice 2 is exempt, and its 150 is above AZMINBOL 77.47, so the stamp is set;
                // invoice 4, at 22%, has none.
                Assert.Equal("SI", (string)second["DatiGenerali"]["DatiGeneraliDocumento"]["DatiBollo"]["BolloVirtuale"]);
                Assert.Null(docs[2]["Doc"]["FatturaElettronicaBody"]["DatiGenerali"]["DatiGeneraliDocumento"]["DatiBollo"]["BolloVirtuale"]);
                // docs[3] is invoice 5, whose totals row was deleted, so its summary is empty.
                Assert.Empty(docs[3]["Doc"]["FatturaElettronicaBody"]["DatiBeniServizi"]["DatiRiepilogo"]);
            }
        }

        [Fact]
        public void Export_refused_for_licence_marks_the_invoice_invalid_licence()
        {
            using (var web = new Web())
            {
                var form = Activated(web, Invoice(1, "C1", "", 2, 100, 22, "22", 100));
                // The test places an empty "refused" file in the company folder and expects the
                // upload to be refused.
                File.WriteAllText(Path.Combine(web.Company("1001"), "refused"), "");

                // The procedure still reports true; the refusal shows only in the invoice's
                // fields.
                Assert.True(form.Invoice_Procedure(true));

                Assert.Equal("116", Env.Scalar(db, "SELECT MVSTATFE FROM STARTDOC_MAST WHERE MVSERIAL=1").ToString());
                Assert.Equal("INVALID_LICENSE", Env.Scalar(db, "SELECT MVSTASDI FROM STARTDOC_MAST WHERE MVSERIAL=1"));
            }
        }

        [Fact]
        public void State_update_applies_changes_and_imports_received_invoices()
        {
            using (var web = new Web())
            {
                // Invoice 1 starts at state 3, as left after a send.
                var form = Activated(web, Invoice(1, "C1", "", 3, 100, 22, "22", 100));
                var inbox = Directory.CreateDirectory(Path.Combine(web.Company("1001"), "in")).FullName;
                // a.json is a delivery state change for BillId 1, b.json a received supplier
                // invoice, and c.json a received entry flagged NOT_VALID.
                File.WriteAllText(Path.Combine(inbox, "a.json"), "{\"BillId\": \"1\", \"State\": \"Completed\", \"ExtState\": \"DELIVERY_RECEIPT_B2B\", \"ExtInfo\": {\"message\": [\"Consegnata\"]}, \"DeliveryDateTime\": \"2026-12-03 10:00:00\"}");
                File.WriteAllText(Path.Combine(inbox, "b.json"), "{\"FatturaElettronicaHeader\": {\"CedentePrestatore\": {\"DatiAnagrafici\": {\"IdFiscaleIVA\": {\"IdPaese\": \"IT\", \"IdCodice\": \"11122233344\"}, \"CodiceFiscale\": \"11122233344\", \"Anagrafica\": {\"Denominazione\": \"Fornitore Spa\"}}}}," +
                    " \"FatturaElettronicaBody\": {\"DatiGenerali\": {\"DatiGeneraliDocumento\": {\"TipoDocumento\": \"TD01\", \"Data\": \"2026-11-30\", \"Numero\": \"77\", \"ImportoTotaleDocumento\": \"1234.50\"}}}}");
                File.WriteAllText(Path.Combine(inbox, "c.json"), "{\"State\": \"Received\", \"ExtState\": \"NOT_VALID\", \"ExtInfo\": {\"message\": [\"File non valido\"]}}");

                // Starting from bookmark "0", the three entries are read and the new bookmark "3"
                // is returned.
                Assert.Equal("3", form.AskStateInvoice_OUT("0"));

                // The delivery sets MVSTATFE to 210 and stores the ExtState text in MVSTASDI.
                Assert.Equal("210 DELIVERY_RECEIPT_B2B", Env.Scalar(db, "SELECT MVSTATFE || ' ' || MVSTASDI FROM STARTDOC_MAST WHERE MVSERIAL=1"));
                Assert.StartsWith("Consegnata", (string)Env.Scalar(db, "SELECT MV__INFO FROM STARTDOC_FE_INFO WHERE MVSERIAL=1"));
                Assert.Equal("2026-12-03 10:00:00", Env.Scalar(db, "SELECT CAST(MVDELIVERYDATE AS TEXT) FROM STARTDOC_FE_INFO WHERE MVSERIAL=1"));
                // The returned bookmark is also saved in NUM_CONN.
                Assert.Equal("3", Env.Scalar(db, "SELECT NCNEXTTIMEIDFE FROM NUM_CONN"));
                // Web serial 2 is b.json: the amount "1234.50" is stored as "1234,50", and TD01 as
                // "Fattura".
                Assert.Equal("Fornitore Spa|11122233344|77|1234,50|Fattura", Env.Scalar(Path.Combine(Env.Dir, "DB", "WConnect.mdb"),
                    "SELECT F_Denominazione || '|' || F_PIVA || '|' || F_NroFattura || '|' || F_ImportoFattura || '|' || F_TipoDocumento FROM WEB_INVOICEIN WHERE F_WebSerial=2"));
                // The imported invoice is also written once to ExportFile under an IN_j_FE2_ name.
                Assert.Single(Directory.GetFiles("ExportFile", "IN_j_FE2_*"));
                // Web serial 3 is c.json: its message followed by " - " becomes the name, and the
                // type is "ERRORE".
                Assert.Equal("File non valido - |ERRORE", Env.Scalar(Path.Combine(Env.Dir, "DB", "WConnect.mdb"), "SELECT F_Denominazione || '|' || F_TipoDocumento FROM WEB_INVOICEIN WHERE F_WebSerial=3"));

                // A refused request gives back "status-body" and leaves the bookmark where it was.
                Assert.StartsWith("BadRequest-", form.AskStateInvoice_OUT("x"));
                Assert.Equal("3", Env.Scalar(db, "SELECT NCNEXTTIMEIDFE FROM NUM_CONN"));
            }
        }
    }
}
