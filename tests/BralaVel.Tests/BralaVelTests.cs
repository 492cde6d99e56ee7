using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using BralaVel.Class;
using BralaVel.DbMngr;
using BralaVel.Status;
using BralaVel.Support;
using SMStrend;
using Xunit;

namespace BralaVel.Tests
{
    /// <summary>
    /// The jobs of the window's timers, step by step as PTMainWin joins them (the window itself is WPF): the
    /// COM_UNICA handshake, the import of Primo's SMS and e-mail queues into ptData.s3db, sending the SMS through
    /// the gateway stand-in and the e-mails to an SMTP listener.
    /// </summary>
    [Collection("app")]
    public class BralaVelTests
    {
        private const string GATEWAY = "{\"start\": {\"pwd\": \"start\", \"credits\": {\"GOLD_PLUS\": 2, \"FOREIGN\": 3}}}";

        private static string Rows(int nRefresh, int nSmtpPort = 25)
        {
            return "INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI, AZSMSUSR, AZSMSPSW, AZSMSMIT, AZSMSABILIT, AZSMSCREEST, AZMAILMITTEN, " +
                   "AZMAILINDMITT, AZMAILSMTP, AZMAILPORTA, AZMAILAUTENT, AZSSL) VALUES ('START', 'Studio Start', 'start', 'start', 'Start', 1, 0, " +
                   "'Studio Start', 'studio@start.example.com', '127.0.0.1', '" + nSmtpPort + "', 0, 0);" +
                   "INSERT INTO COM_UNICA (CUCODAZI, CUINTERN, CUABILIT, CUESECUZ, CUCODUTE, CUREFPAR, CU_CLOSE, CUCREDIT, CUTABINI) " +
                   "VALUES ('START', 0, 0, 0, 1, " + nRefresh + ", 0, 0, 1);";
        }

        private static string Sms(string csId, string csCells)
        {
            return "INSERT INTO SMS_CODA (SC_IDSMS, SCCODAZI, SCNUMCEL, SCTIPSMS, SCCODCLI, SCDESCLI, SCDATSMS, SCORASMS, SC_TESTO, SCIDINVIO) " +
                   "VALUES ('" + csId + "', 'START', '" + csCells + "', 'P', 'C1', 'Mario Rossi', '" + DateTime.Now.ToString("yyyyMMdd") +
                   "', '000000', 'Promemoria \"visita\"', 'Promemoria');";
        }

        [Fact]
        public void QueueTickMovesPrimoQueuesIntoPtData()
        {
            using (var cEnv = new Env(Rows(0) + Sms("S1", "C1|Mario Rossi|3331234567;") +
                "INSERT INTO EMAIL_CODA (ECSERIAL, ECCODAZI, ECTIPEMA, ECCODCLI, ECDESCLI, ECINDEMA, EC_TESTO, ECALLEGA, ECOGGEMA, ECIDINVIO) " +
                "VALUES (9, 'START', 'M', 'C1', 'Mario Rossi', 'mario@example.com', '<p>Ciao</p>', '', 'Novità', 'Estate');"))
            {
                List<string> cNotDeleted;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportCodaSmsPrimo(out cNotDeleted));
                Assert.Empty(cNotDeleted);
                Assert.Equal("START", App.g_cDoc.CAziendaCorrente.CsIdPrimo);
                Assert.Equal("start", App.g_cDoc.CAziendaCorrente.CsUser);
                object[] cRow = cEnv.Local("SELECT tblInvii_csIdSms, tblInvii_csCell, tblInvii_nStato, tblInvii_csTestoSms, tblInvii_csNomeCampagna FROM tblInvii").Single();
                Assert.Equal(new object[] { "S1", "C1|Mario Rossi|3331234567;", 2L, "Promemoria 'visita'", "Promemoria" }, cRow);
                Assert.Empty(cEnv.Primo("SELECT * FROM SMS_CODA"));
                // Once sent, the row loses its schedule: the grid shows it by its creation date.
                ObservableCollection<CPTInvii> cListInvii = null;
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.GetListInviiPendenti(CPTSuppDb.NMaxFallimenti, ref cListInvii));
                Assert.True(cListInvii.Single().BPosticipato);
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.UpdateStatoAsInviatoRealmente(cListInvii.Single()));
                List<CPTInvii> cListGrid = null;
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.GetListInvii(ref cListGrid));
                Assert.False(cListGrid.Single().BPosticipato);
                Assert.Equal(DateTime.MinValue, cListGrid.Single().CData);
                Assert.Equal(cListGrid.Single().CsDataCompletaCreazione, cListGrid.Single().CsDataForDataGrid);

                List<string> cEmailNotDeleted, cEmailNotInserted;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportEmail(out cEmailNotDeleted, out cEmailNotInserted));
                cRow = cEnv.Local("SELECT tblEmail_csTo, tblEmail_csOggetto, tblEmail_bInviato, tblEmail_csNomeCampagna FROM tblEmail").Single();
                Assert.Equal(new object[] { "mario@example.com", "Novità", 0L, "Estate" }, cRow);
                // the message date is the compact day of the import, ddMMyyyy under the it-IT culture
                Assert.Equal(DateTime.Today.ToString("ddMMyyyy"), cEnv.Local("SELECT tblEmail_csData FROM tblEmail").Single()[0]);
                Assert.Equal(new DateTime(2026, 12, 15, 14, 30, 5), new CPTEmail { CsData = "15122026", CsOra = "143005" }.GetData());
                Assert.Empty(cEnv.Primo("SELECT * FROM EMAIL_CODA"));
                // Nothing left: the next tick finds empty queues.
                Assert.Equal(eStato.EMPTY_ROWS, App.g_cDbMngr.ImportCodaSmsPrimo(out cNotDeleted));
            }
        }

        [Fact]
        public void QueueStaysInPrimoWithoutHandshakeOrSmsAccount()
        {
            using (var cEnv = new Env(Rows(0).Replace("'Start', 1, 0,", "'Start', 0, 0,") + Sms("S1", "C1|Mario|3331234567;")))
            {
                List<string> cNotDeleted;
                Assert.Equal(eStato.AZIENDA_NON_ABILITATA_INVIO, App.g_cDbMngr.ImportCodaSmsPrimo(out cNotDeleted));
                cEnv.Primo("DELETE FROM COM_UNICA");
                Assert.Equal(eStato.IMPORT_FROM_COMUNICA_FAILED, App.g_cDbMngr.ImportCodaSmsPrimo(out cNotDeleted));
                Assert.Single(cEnv.Primo("SELECT * FROM SMS_CODA"));
                Assert.Empty(cEnv.Local("SELECT * FROM tblInvii"));
            }
        }

        [Fact]
        public void ComUnicaHandshakeRefreshesSignalsAndCloses()
        {
            using (new Gateway(GATEWAY))
            using (var cEnv = new Env(Rows(1)))
            {
                CPTTblComUnica cTbl = null;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportComUnica(ref cTbl));
                Assert.False(cTbl.BRefPar);
                // CUREFPAR cleared, the sender shown as working and online, with the gateway's GOLD_PLUS credit.
                Assert.Equal(new object[] { false, true, (short)1, 2L }, cEnv.Primo("SELECT CUREFPAR, CUABILIT, CUINTERN, CUCREDIT FROM COM_UNICA").Single());

                Assert.True(App.g_cDbMngr.SignalBralaVelProcessing());
                Assert.Equal(true, cEnv.Primo("SELECT CUESECUZ FROM COM_UNICA").Single()[0]);
                Assert.True(App.g_cDbMngr.SignalBralaVelNotProcessing());
                Assert.Equal(false, cEnv.Primo("SELECT CUESECUZ FROM COM_UNICA").Single()[0]);

                // Primo asks the sender to close: the flag is cleared, the connection closed, the application shut down.
                cEnv.Primo("UPDATE COM_UNICA SET CU_CLOSE = 1");
                var cApp = new System.Windows.Application();
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportComUnica(ref cTbl));
                Assert.Null(System.Windows.Application.Current);
                Assert.Equal(System.Data.ConnectionState.Closed, App.g_cDbMngr.CConn.State);
                Assert.Equal(false, cEnv.Primo("SELECT CU_CLOSE FROM COM_UNICA").Single()[0]);
            }
        }

        [Fact]
        public void SmsTickSendsWithinCreditAndRequeuesTheRest()
        {
            using (var cGateway = new Gateway(GATEWAY))
            using (var cEnv = new Env(Rows(0) + Sms("S7", "C1|Mario|3331111111;C2|Anna|3332222222;C3|Luca|3333333333;")))
            {
                List<string> cNotDeleted;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportCodaSmsPrimo(out cNotDeleted));

                ObservableCollection<CPTInvii> cListInvii = null;
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.GetListInviiPendenti(CPTSuppDb.NMaxFallimenti, ref cListInvii));
                CPTInvii cInvio = cListInvii.Single();
                CPTAzienda cAzienda;
                Assert.Equal(eStato.SUCCESS, CPTAziendaMngr.GetAziendaByIdPrimo(cInvio.CsIdAzienda, out cAzienda));
                App.g_cDoc.CAziendaCorrente = cAzienda;
                var cSmsMngr = new CPTSmsServiceMngr(cAzienda.CsUser, cAzienda.CsPwd, SMSType.GOLD_PLUS);
                SMSCConnection cConn = null;
                Assert.True(cSmsMngr.Login(ref cConn));
                Assert.Equal(2, cAzienda.UpdateCredito());

                int nSent = 0, nCredito = cAzienda.NCredito;
                var cStatus = new List<MessageStatus>();
                List<string> cNotSent = null;
                Assert.Equal(eStato.SUCCESS, cSmsMngr.SendSms(cConn, cAzienda.CsCell, cInvio.GetCellInvioSms(), cInvio.CsTesto, cInvio.CsIdSMS,
                    cInvio.CData, ref nSent, ref cStatus, ref nCredito, ref cNotSent));
                Assert.Equal(2, nSent);
                Assert.Equal(0, nCredito);
                Assert.Equal(new[] { "3333333333" }, cNotSent);
                Assert.All(cStatus, s => Assert.Equal(MessageStatus.SMSStatus.Delivered, s.Status));
                Assert.Equal("Sms correttamente ricevuto", CPTLogMngr.GetMsgByStatus(cStatus[0]));

                // As the window does: the numbers not reached move to a new row, the sent row keeps the others.
                CPTInvii cClone = cInvio.CloneDestFalliti(string.Join(";", cNotSent));
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.UpdateCellDest(cInvio));
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.InsertInvio(cClone.CsCellCompleti, cClone.CsIdSMS, cClone.CsCodCli, 0, cClone.CsIdAzienda,
                    cClone.CsDataInvio, cClone.CsOraInvioPrimo, cClone.CsTypeSms, cClone.CsDescCli, cClone.EStatoInvio, cClone.CsTesto, cClone.CsCampagna));
                Assert.Equal(eStato.SUCCESS, CPTInviiMngr.UpdateStatoAsFallitoNoCred(cInvio));
                var cRows = cEnv.Local("SELECT tblInvii_csIdSms, tblInvii_csCell, tblInvii_nStato FROM tblInvii ORDER BY tblInvii_ID");
                Assert.Equal(new object[] { "S7", "C1|Mario|3331111111;C2|Anna|3332222222;", 4L }, cRows[0]);
                Assert.Equal(new object[] { "S7", "C3|Luca|3333333333;", 2L }, cRows[1]);

                // The credit is gone: the gateway refuses the next send.
                Assert.Equal(eStato.EX_SEND_SMS_NO_CREDIT, cSmsMngr.SendSms(cConn, cAzienda.CsCell, "3333333333", "x", "S8", DateTime.Now,
                    ref nSent, ref cStatus, ref nCredito, ref cNotSent));

                // Credit added: the next run reads the re-queued row back, with the time of the first, and sends it.
                cGateway.Dispose();
                using (new Gateway(GATEWAY.Replace("2,", "5,")))
                {
                    Assert.Equal(eStato.SUCCESS, CPTInviiMngr.GetListInviiPendenti(CPTSuppDb.NMaxFallimenti, ref cListInvii));
                    cInvio = cListInvii.Single();
                    Assert.Equal(DateTime.Today, cInvio.CData);
                    Assert.True(cSmsMngr.Login(ref cConn));
                    nCredito = cAzienda.UpdateCredito();
                    Assert.Equal(eStato.SUCCESS, cSmsMngr.SendSms(cConn, cAzienda.CsCell, cInvio.GetCellInvioSms(), cInvio.CsTesto, cInvio.CsIdSMS,
                        cInvio.CData, ref nSent, ref cStatus, ref nCredito, ref cNotSent));
                    Assert.Equal(1, nSent);
                    Assert.Equal(4, nCredito);
                    Assert.Equal(MessageStatus.SMSStatus.Delivered, cStatus.Single().Status);
                }
            }
        }

        [Fact]
        public void ScheduledSmsIsCancelledAndCreditsFollowTheAccount()
        {
            using (new Gateway(GATEWAY))
            using (var cEnv = new Env(Rows(0) + Sms("P1", "C1|Mario|3331111111;")))
            {
                CPTTblComUnica cTbl = null;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportComUnica(ref cTbl));
                CPTAzienda cAzienda = App.g_cDoc.CAziendaCorrente;
                var cSmsMngr = new CPTSmsServiceMngr(cAzienda.CsUser, cAzienda.CsPwd, SMSType.GOLD_PLUS);
                int nCrediti = 0;
                Assert.True(cSmsMngr.GetCreditiAzienda(cAzienda, ref nCrediti));
                Assert.Equal(2, nCrediti);

                SMSCConnection cConn = null;
                Assert.True(cSmsMngr.Login(ref cConn));
                int nSent = 0, nCredito = 2;
                var cStatus = new List<MessageStatus>();
                List<string> cNotSent = null;
                Assert.Equal(eStato.SUCCESS, cSmsMngr.SendSms(cConn, "Start", "3331111111;", "Domani", "P1", DateTime.Now.AddDays(1),
                    ref nSent, ref cStatus, ref nCredito, ref cNotSent));
                Assert.Equal(MessageStatus.SMSStatus.Accepted, cStatus.Single().Status);
                Assert.True(cSmsMngr.GetCreditiAzienda(cAzienda, ref nCrediti));
                Assert.Equal(1, nCrediti);

                Assert.True(cSmsMngr.DelInvioPosticipato("P1"));
                Assert.False(cSmsMngr.DelInvioPosticipato("P1"));
                // The provider no longer holds it: the local row of that SMS stays.
                List<string> cNotDeleted;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportCodaSmsPrimo(out cNotDeleted));
                Assert.Equal(eStato.EX_SMS_TREND_ERROR_DELETING_SMS, CPTInviiMngr.DeleteInvioSmsTrendByIdSms("P1"));
                Assert.Single(cEnv.Local("SELECT * FROM tblInvii"));
                Assert.True(cSmsMngr.GetCreditiAzienda(cAzienda, ref nCrediti));
                Assert.Equal(2, nCrediti);

                // Foreign credit is counted apart; a wrong password or a missing account logs in to nothing.
                cAzienda.BcreditoEstero = true;
                Assert.True(cSmsMngr.GetCreditiAzienda(cAzienda, ref nCrediti));
                Assert.Equal(3, nCrediti);
                Assert.False(new CPTSmsServiceMngr("start", "wrong", SMSType.GOLD_PLUS).Login(ref cConn));
                Assert.False(new CPTSmsServiceMngr("start", "", SMSType.GOLD_PLUS).Login(ref cConn));
            }
        }

        [Fact]
        public void EmailTickSendsQueuedMailWithImagesAndAttachments()
        {
            using (var cSmtp = new SmtpListener())
            using (var cEnv = new Env(Rows(0, cSmtp.Port)))
            {
                string csImage = Path.Combine(cEnv.Dir, "logo.png"), csDoc = Path.Combine(cEnv.Dir, "listino.txt");
                File.WriteAllBytes(csImage, new byte[] { 137, 80, 78, 71 });
                File.WriteAllText(csDoc, "prezzi");
                cEnv.Primo("INSERT INTO EMAIL_CODA (ECSERIAL, ECCODAZI, ECTIPEMA, ECCODCLI, ECDESCLI, ECINDEMA, EC_TESTO, ECALLEGA, ECOGGEMA, ECIDINVIO) " +
                    "VALUES (1, 'START', 'M', 'C1', 'Mario Rossi', 'mario@example.com', '<p>Ciao</p><IMG src=&quot;" + csImage + "&quot;>', '" + csDoc + "', 'Offerta', '')");
                List<string> cNotDeleted, cNotInserted;
                Assert.Equal(eStato.SUCCESS, App.g_cDbMngr.ImportEmail(out cNotDeleted, out cNotInserted));

                List<CPTEmail> cListEmail = null;
                Assert.Equal(eStato.SUCCESS, CPTEmailMngr.GetListEmailInAttesa(ref cListEmail));
                CPTEmail cEmail = cListEmail.Single();
                CPTAzienda cAzienda = App.g_cDoc.CAziendaCorrente;
                Assert.True(cAzienda.CanSendEmail());
                string csError;
                Assert.Equal(eStato.SUCCESS, CPTSendMail.SendEmailMarketing(cEmail.CsBody, cAzienda.CsIndEmail, cAzienda.CsNome, cEmail.CsTo, cEmail.CsOggetto,
                    cAzienda.CsEmailUser, cAzienda.CsEmailPwd, cAzienda.CsSmtp, cAzienda.CsPorta, cEmail.CsAllegato, cAzienda.BUseSSL, out csError));
                Assert.Equal(eStato.SUCCESS, CPTEmailMngr.UpdateEmailStatusById(cEmail.NId, CPTEmail.eStatus.kInviato));
                Assert.Equal(eStato.SUCCESS, CPTLogMngr.InsertLog("Email inviata", cEmail.NId, "E"));

                string csMail = cSmtp.Text;
                Assert.Contains("RCPT TO:<mario@example.com>", csMail);
                Assert.Contains("Subject: Offerta", csMail);
                Assert.Contains("<img1>", csMail);
                Assert.Contains("cid:img1", csMail);
                Assert.Contains("listino.txt", csMail);
                Assert.Equal(1L, cEnv.Local("SELECT tblEmail_bInviato FROM tblEmail").Single()[0]);
                Assert.Equal("Email inviata", cEnv.Local("SELECT tblLog_csMsg FROM tblLog WHERE tblLog_csType = 'E'").Single()[0]);
                Assert.Empty(cEnv.Local("SELECT * FROM tblEmail WHERE tblEmail_bInviato = 0"));

                // No recipient, or no SMTP server listening: not sent.
                Assert.Equal(eStato.EX_SEND_EMAIL, CPTSendMail.SendEmailMarketing("<p/>", "a@b.it", "A", "", "x", "", "", "127.0.0.1", cAzienda.CsPorta, "", false, out csError));
                int nClosed = cSmtp.Port;
                cSmtp.Dispose();
                Assert.Equal(eStato.EX_SEND_EMAIL, CPTSendMail.SendEmailMarketing("<p/>", "a@b.it", "A", "c@d.it", "x", "", "", "127.0.0.1", nClosed.ToString(), "", false, out csError));
            }
        }

        [Fact]
        public void CanSendEmailNeedsTheMailAccount()
        {
            // SMTP authentication needs the mail account, not the SMS one.
            var cAzienda = new CPTAzienda { CsSmtp = "127.0.0.1", CsPorta = "25", BServerAut = true, CsUser = "sms", CsPwd = "smspwd" };
            Assert.False(cAzienda.CanSendEmail());
            cAzienda.CsEmailUser = "mail";
            cAzienda.CsEmailPwd = "mailpwd";
            Assert.True(cAzienda.CanSendEmail());
        }
    }
}
