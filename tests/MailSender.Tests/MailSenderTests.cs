/*
 * Drives the mail program's data and send code against a fresh PrimoDb per test. All tests run in
 * the serial doc collection, because each one replaces the static current document. The usual flow
 * opens a CMSPrimoDbMngr connection and loads the current company with GetCurAzienda. It then
 * lists recipients, queues mails into EMAIL_CODA or uses the filter and template managers, and
 * finally closes the connection; several tests then check that calls made after CloseConnection
 * return false. Other tests cover the connection string read from ParGen.cnf, HTML escaping and
 * colour conversion, a company's send preconditions, and an SMTP round trip against SmtpListener.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using MailSender.Status;
using Xunit;

namespace MailSender.Tests
{
    [Collection("doc")]
    public class MailSenderTests
    {
        /// <summary>
        /// Five accounts. C1 and C2 are customers with valid addresses, C3 has a malformed address,
        /// C4 has none, and F1 is a supplier. C2 is inserted before C1, yet C1 is listed first.
        /// </summary>
        const string Customers =
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', 'C2', 'Beta Srl', 'Beta', 'beta@example.com', 'Torino');" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', 'C1', 'Alfa Srl', 'Alfa', 'alfa@example.com', 'Milano');" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', 'C3', 'Gamma Snc', '', 'gamma@', 'Milano');" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('C', 'C4', 'Delta Spa', '', NULL, 'Milano');" +
            "INSERT INTO STARTCONTI (ANTIPCON, ANCODICE, ANDESCRI, ANDESCR2, AN_EMAIL, ANLOCALI) VALUES ('F', 'F1', 'Fornitore Spa', '', 'forn@example.com', 'Milano');";

        [Fact]
        public void StartupReadsParGenTwoFoldersUpAndOpensTheCurrentCompany()
        {
            using (var db = new PrimoDb(""))
            {
                // The program sits in <root>\<Folder>\<Folder>\ and reads <root>\ParGen.cnf.
                string csBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');
                // Two GetParent calls from the output folder give the root; for example,
                // <root>/A/B becomes <root>. The TrimEnd above matters: with a trailing separator,
                // the first GetParent would return B itself.
                string csParGen = Path.Combine(Directory.GetParent(Directory.GetParent(csBase).FullName).FullName, "ParGen.cnf");
                File.WriteAllText(csParGen, "[CONN_SQL]\r\nTYPE=0\r\nPATH_DB=" + db.File + "\r\n");
                // ParGen.cnf lies outside the test folder, so the finally deletes it even when an
                // assertion fails.
                try
                {
                    string csConn = null, csType = null;
                    // For type 0 the returned string must equal the one PrimoDb placed in the
                    // document.
                    Assert.True(CMSUtils.GetConnString(ref csConn, ref csType));
                    Assert.Equal("0", csType);
                    Assert.Equal(App.CDocument.CsConnString, csConn);
                    // Office mode (TYPE=1) names the SQL Server database instead.
                    File.WriteAllText(csParGen, "[CONN_SQL]\r\nTYPE=1\r\nNAME_SERVER=SRV\\PRIMO\r\nNAME_DB_GEN=Primo\r\nPASSWORD_SA=pw\r\n");
                    Assert.True(CMSUtils.GetConnString(ref csConn, ref csType));
                    // The SQL Server string is assembled from the server, the database and the sa
                    // password, with integrated security off.
                    Assert.Equal(("1", "Data Source=SRV\\PRIMO;Initial Catalog=Primo;User ID=sa;Password=pw;Integrated Security=false;Persist Security Info=False;"),
                                 (csType, csConn));
                }
                finally { File.Delete(csParGen); }

                var cMngr = new CMSPrimoDbMngr();
                CMSAzienda cAzienda = null;
                // && short-circuits, so the company is only read when the connection opened.
                Assert.True(cMngr.OpenConnection() && cMngr.GetCurAzienda(ref cAzienda));
                Assert.Equal(new[] { "START", "Studio Start", "studio@start.example.com", "127.0.0.1", "25" },
                             new[] { cAzienda.CsId, cAzienda.CsNome, cAzienda.CsIndEmail, cAzienda.CsSmtp, cAzienda.CsPorta });
                // The check is true with the single COM_UNICA row at 1 and false once that row is
                // 0. After a second START row with 1 is added, neither this check nor
                // GetCurAzienda succeeds.
                Assert.True(cMngr.isInternetWorking());
                db.Exec("UPDATE COM_UNICA SET CUINTERN = 0");
                Assert.False(cMngr.isInternetWorking());
                db.Exec("INSERT INTO COM_UNICA (CUCODAZI, CUINTERN) VALUES ('START', 1)");
                Assert.False(cMngr.isInternetWorking());
                Assert.False(cMngr.GetCurAzienda(ref cAzienda));
            }
        }

        [Fact]
        public void LoadsCustomersWithAValidAddressOrThroughAStoredFilter()
        {
            // it-IT formats dates as day/month/year, the form the expected filter strings use; the
            // finally restores the thread's culture.
            var cCulture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("it-IT");
            // Filter MI stores its own query, selecting by city and ordering by name. Filter OLD
            // has an empty query and a range that has already ended.
            using (var db = new PrimoDb(Customers +
                "INSERT INTO STARTFILSPE_CLI (FLCODICE, FLDESCRI, FLDAT_DA, FLDAT_AL, FLFRASQL) VALUES ('MI', 'Milano', '2020-01-01 00:00:00', '2099-12-31 00:00:00', " +
                "'SELECT * FROM STARTCONTI WHERE ANLOCALI = ''Milano'' ORDER BY ANDESCRI');" +
                "INSERT INTO STARTFILSPE_CLI (FLCODICE, FLDESCRI, FLDAT_DA, FLDAT_AL, FLFRASQL) VALUES ('OLD', 'Scaduto', '2020-01-01 00:00:00', '2020-12-31 00:00:00', '');"))
            {
                try
                {
                    var cMngr = new CMSPrimoDbMngr();
                    CMSAzienda cAzienda = null;
                    Assert.True(cMngr.OpenConnection() && cMngr.GetCurAzienda(ref cAzienda));
                    // The loaded company is stored as the document's current company before any
                    // list is read.
                    App.CDocument.CAziendaCorrente = cAzienda;

                    var cList = new List<CMSDestinatari>();
                    // A null filter uses the built-in customer query, which leaves out C3, C4 and
                    // F1.
                    Assert.True(cMngr.GetListDestinatariValidi(null, ref cList));
                    Assert.Equal(new[] { "C1|Alfa Srl|Alfa|alfa@example.com", "C2|Beta Srl|Beta|beta@example.com" },
                                 cList.Select(d => d.CsId + "|" + d.CsDescr + "|" + d.CsDisplayName + "|" + d.CsAddress));

                    List<CMSFilter> cFilters = null;
                    Assert.True(new CMSDbFilterMngr().GetListFilter(ref cFilters));
                    Assert.Equal(new[] { "MI|Milano|01/01/2020|31/12/2099|True", "OLD|Scaduto|01/01/2020|31/12/2020|False" },
                                 cFilters.Select(f => f.CsId + "|" + f.CsFilterName + "|" + f.DataDa + "|" + f.DataA + "|" + f.IsValid));

                    // A filter's stored query replaces the customer query; an empty one keeps it.
                    Assert.True(cMngr.GetListDestinatariValidi(cFilters[0], ref cList));
                    // The stored query brings in the supplier in Milano, while C3 and C4 are still
                    // dropped, so address checks still apply to its results. The order follows the
                    // query's ORDER BY.
                    Assert.Equal(new[] { "alfa@example.com", "forn@example.com" }, cList.Select(d => d.CsAddress));
                    Assert.True(cMngr.GetListDestinatariValidi(cFilters[1], ref cList));
                    // OLD's empty query falls back to the customer query, which gives C1 and C2
                    // again.
                    Assert.Equal(2, cList.Count);

                    // Only the filter whose range holds today is valid; a filter is read, changed, deleted and added by code.
                    List<CMSFilter> cValid = null, cExpired = null;
                    Assert.True(new CMSDbFilterMngr().GetValidListFilter(ref cValid) && new CMSDbFilterMngr().GetNotValidListFilter(ref cExpired));
                    Assert.Equal(("MI|Milano", "OLD|Scaduto"), (string.Join(",", cValid.Select(f => f.CsId + "|" + f.CsFilterName)), string.Join(",", cExpired.Select(f => f.CsId + "|" + f.CsFilterName))));
                    CMSFilter cOne = null;
                    // UpdateFilterById rewrites the name, the query and both bounds; reading the
                    // filter back shows the new name and the new end bound.
                    Assert.True(new CMSDbFilterMngr().UpdateFilterById("OLD", "Torino", "", "2020-01-01 00:00:00", "2099-12-31 00:00:00") && new CMSDbFilterMngr().GetFilterById("OLD", ref cOne));
                    Assert.Equal("Torino|31/12/2099", cOne.CsFilterName + "|" + cOne.DataA);
                    Assert.True(new CMSDbFilterMngr().DeleteFilterById("OLD") && new CMSDbFilterMngr().InsertFilter("Roma", "", "2020-01-01 00:00:00", "2099-12-31 00:00:00"));
                    Assert.True(new CMSDbFilterMngr().GetListFilter(ref cFilters));
                    // Roma, added by InsertFilter, is listed with an empty code, after MI.
                    Assert.Equal(new[] { "MI|Milano", "|Roma" }, cFilters.Select(f => f.CsId + "|" + f.CsFilterName));
                    cMngr.CloseConnection();
                    // Once closed, the manager no longer lists recipients.
                    Assert.False(cMngr.GetListDestinatariValidi(null, ref cList));
                }
                finally { Thread.CurrentThread.CurrentCulture = cCulture; }
            }
        }

        [Fact]
        public void QueuesOneMailPerRecipientIntoEmailCodaAndCountsFailures()
        {
            using (var db = new PrimoDb(""))
            {
                // Two mails that differ only in address and customer index; the attachment list
                // keeps its trailing ;.
                var cMails = new[] { "alfa@example.com", "beta@example.com" }.Select((a, i) => new CMSEmailData
                {
                    CsAllegato = "/tmp/a.pdf;", CsCodAzienda = "START", CsCodCliente = "C" + i, CsDescrCliente = "Cliente " + i,
                    CsIndEmail = a, CsTesto = "<p>Ciao</p>", CsTipoEmail = "m", CsSubject = "Offerta"
                }).ToList();
                int nFailed = 0, nQueued = 0;
                var cMngr = new CMSPrimoDbMngr();
                Assert.True(cMngr.OpenConnection());
                // InsertEmail returns true whenever it runs, and reports each mail's outcome
                // through the two counters.
                Assert.True(cMngr.InsertEmail(cMails, ref nFailed, ref nQueued));
                Assert.Equal((0, 2), (nFailed, nQueued));
                // Each row's columns match the mail fields one to one, read back in ECSERIAL
                // order.
                Assert.Equal(new[] { "START|m|C0|Cliente 0|alfa@example.com|<p>Ciao</p>|/tmp/a.pdf;|Offerta", "START|m|C1|Cliente 1|beta@example.com|<p>Ciao</p>|/tmp/a.pdf;|Offerta" },
                             db.Rows("SELECT ECCODAZI, ECTIPEMA, ECCODCLI, ECDESCLI, ECINDEMA, EC_TESTO, ECALLEGA, ECOGGEMA FROM EMAIL_CODA ORDER BY ECSERIAL")
                               .Select(r => string.Join("|", r)));

                // Every failed insert is counted as failed and not as queued; a closed connection queues nothing.
                db.Exec("DROP TABLE EMAIL_CODA");
                // Zeroed before the next call, so the asserted counts belong to that call alone.
                nFailed = nQueued = 0;
                Assert.True(cMngr.InsertEmail(cMails, ref nFailed, ref nQueued));
                Assert.Equal((2, 0), (nFailed, nQueued));
                cMngr.CloseConnection();
                // With the connection closed, InsertEmail returns false.
                Assert.False(cMngr.InsertEmail(cMails, ref nFailed, ref nQueued));
            }
        }

        [Fact]
        public void SavesLoadsUpdatesAndDeletesTemplates()
        {
            using (var db = new PrimoDb(""))
            {
                // As "Salva modello come" stores it: the HTML, then the two picker colours.
                string csBody = "<p style=\"color:red\">Ciao @csNome# è</p>|background;#FFFFFFE0;foreground;#FF000080";
                CMSEmailTemplate cSaved = null;
                // Insertion escapes the HTML part into entities, such as quotes and accented
                // letters, and leaves the colour suffix after | unchanged. cSaved receives the
                // stored record with its new id.
                Assert.True(new CMSDbTemplateMngr("0").InsertTemplate("Saldi", csBody, ref cSaved));
                Assert.True(cSaved.NId > 0);
                Assert.Equal("<p style=&quot;color:red&quot;>Ciao @csNome# &egrave;</p>|background;#FFFFFFE0;foreground;#FF000080", cSaved.CsTemplData);

                List<CMSEmailTemplate> cList = null;
                Assert.True(new CMSDbTemplateMngr("0").GetListTemplate(ref cList));
                // The wrapper splits the stored data at |. The content gets its double quotes back
                // but keeps &egrave;, and the values after background and foreground become the
                // two colours.
                var cWrap = new CMSEmailTemplateWrap(cList.Single());
                Assert.Equal(("<p style=\"color:red\">Ciao @csNome# &egrave;</p>", "#FFFFFFE0", "#FF000080"),
                             (cWrap.CsContent, cWrap.CsBackGroundColor, cWrap.CsForeGroundColor));

                // "Salva modello" keeps name and id; a template without colours gives empty ones.
                Assert.True(new CMSDbTemplateMngr("0").UpdateTemplateById(cSaved.NId, "Saldi", "<p>Nuovo</p>"));
                Assert.True(new CMSDbTemplateMngr("0").GetListTemplate(ref cList));
                CMSEmailTemplate cRead = cList.Single();
                cWrap = new CMSEmailTemplateWrap(cRead);
                // An update by id keeps the name and replaces the content. A body without | gives
                // an empty background colour.
                Assert.Equal(("Saldi", "<p>Nuovo</p>", ""), (cRead.CsName, cWrap.CsContent, cWrap.CsBackGroundColor));
                // An id that matches no row makes the update return false.
                Assert.False(new CMSDbTemplateMngr("0").UpdateTemplateById(cSaved.NId + 1, "X", "<p/>"));

                // A non-numeric id returns false instead of throwing; the real id deletes the row.
                Assert.False(new CMSDbTemplateMngr("0").DeleteTemplateById("x"));
                Assert.True(new CMSDbTemplateMngr("0").DeleteTemplateById(cSaved.NId.ToString()));
                // An empty table makes GetListTemplate return false, while it still hands back an
                // empty list.
                Assert.False(new CMSDbTemplateMngr("0").GetListTemplate(ref cList));
                Assert.Empty(cList);
            }
        }

        [Fact]
        public void HtmlBodyRulesEscapeTheTextAndConvertThePickerColours()
        {
            string csBody = "<P>&nbsp;</P><a href=\"x?a=1&b=2\">Città © è</a>&nbsp;</P>";
            // &nbsp; becomes a space, and quotes, ampersands and non-ASCII characters become named
            // entities. In this example the href quotes become &quot;, & becomes &amp;, and the
            // accented letter and © become &agrave; and &copy;.
            CMSUtils.ValidateHtmlBody(ref csBody);
            Assert.Equal("<P> </P><a href=&quot;x?a=1&amp;b=2&quot;>Citt&agrave; &copy; &egrave;</a> </P>", csBody);
            // The reverse step restores the double quotes but leaves &amp; as it is, as the prefix
            // check shows.
            CMSUtils.ReverseValidateHtmlBody(ref csBody);
            Assert.StartsWith("<P> </P><a href=\"x?a=1&amp;b=2\">", csBody);

            // Colours come as "#AARRGGBB" (Color.ToString) or "#RRGGBB" (defaults) and go into the mail as "#rrggbb".
            Assert.Equal(new[] { "#ffffe0", "#000080", "#ffffff", "" },
                         new[] { "#FFFFFFE0", "#000080", "White", "" }.Select(CMSUtils.ConvertToColor));
            // Traced through the colour assertion above: #FFFFFFE0 loses its leading alpha pair
            // and gives #ffffe0, #000080 is only lower-cased, the name White gives #ffffff, and an
            // empty value stays empty. IsValidEmail needs text after the @ and rejects the empty
            // string.
            Assert.True(CMSUtils.IsValidEmail("a.b@example.com"));
            Assert.False(CMSUtils.IsValidEmail("a.b@"));
            Assert.False(CMSUtils.IsValidEmail(""));
            // a colour part without the foreground field still loads, with the background only
            var cWrap = new CMSEmailTemplateWrap(new CMSEmailTemplate { CsTemplData = "<p/>|background;#FFFFFFFF" });
            Assert.Equal("#FFFFFFFF", cWrap.CsBackGroundColor);
            Assert.Equal("", cWrap.CsForeGroundColor);
        }

        [Fact]
        public void CanSendEmailNeedsSmtpPortAndTheMailLoginWhenAuthenticating()
        {
            // With authentication off, a server and a port are enough.
            var cAzienda = new CMSAzienda { CsSmtp = "127.0.0.1", CsPorta = "25" };
            Assert.True(cAzienda.CanSendEmail());
            cAzienda.BServerAut = true;
            cAzienda.CsUser = "sms"; cAzienda.CsPwd = "smspwd";
            // With authentication on, the SMS user and password do not count; the separate mail
            // user and password are required.
            Assert.False(cAzienda.CanSendEmail());
            cAzienda.CsEmailUser = "studio"; cAzienda.CsEmailPwd = "mailpwd";
            Assert.True(cAzienda.CanSendEmail());
            // An empty port fails even when the login is present.
            cAzienda.CsPorta = "";
            Assert.False(cAzienda.CanSendEmail());
        }

        [Fact]
        public void TestMailGoesToTheCompanyAddressThroughItsSmtpServer()
        {
            using (var cSmtp = new SmtpListener())
            using (var db = new PrimoDb(""))
            {
                // Points the company at the listener's port, so the send reaches SmtpListener.
                db.Exec("UPDATE ANA_AZIENDE SET AZMAILPORTA = '" + cSmtp.Port + "'");
                var cMngr = new CMSPrimoDbMngr();
                CMSAzienda cAzienda = null;
                Assert.True(cMngr.OpenConnection() && cMngr.GetCurAzienda(ref cAzienda) && cAzienda.CanSendEmail());

                // The arguments "Verifica invio" passes.
                string csError;
                // SUCCESS comes back from a real SMTP exchange. The recorded dialogue shows the
                // company address as both sender and recipient, plus the subject and the body
                // text.
                Assert.Equal(eStato.SUCCESS, CPTSendMail.SendEmailMarketing("Test ok", cAzienda.CsIndEmail, "Primo", cAzienda.CsIndEmail,
                    "Primo: Test parametri email", string.Empty, string.Empty, cAzienda.CsSmtp, cAzienda.CsPorta, string.Empty, out csError));
                Assert.Contains("MAIL FROM:<studio@start.example.com>", cSmtp.Text);
                Assert.Contains("RCPT TO:<studio@start.example.com>", cSmtp.Text);
                Assert.Contains("Subject: Primo: Test parametri email", cSmtp.Text);
                Assert.Contains("Test ok", cSmtp.Text);

                // Nothing listening, or an attachment list with its trailing ';': nothing is sent.
                Assert.Equal(eStato.EX_SEND_EMAIL, CPTSendMail.SendEmailMarketing("x", "a@example.com", "Primo", "a@example.com", "s",
                    "", "", "127.0.0.1", cSmtp.Port.ToString(), db.File + ";", out csError));
                // After Stop nothing listens on the port, so the next send cannot connect.
                cSmtp.Dispose();
                Assert.Equal(eStato.EX_SEND_EMAIL, CPTSendMail.SendEmailMarketing("x", "a@example.com", "Primo", "a@example.com", "s",
                    "", "", "127.0.0.1", cSmtp.Port.ToString(), "", out csError));
                // A failed send leaves a message in csError.
                Assert.False(string.IsNullOrEmpty(csError));
            }
        }
    }
}
