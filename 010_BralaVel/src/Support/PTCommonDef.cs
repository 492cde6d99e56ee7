/*
 * Constant names and texts shared across the program: the program and folder name, the log file
 * name and size limit, and the subject and HTML body of the alert mail about failed SMS and email
 * sends.
 */
namespace BralaVel.Support
{
    class PTCommonDef
    {
    
        public const string PROGRAM_NAME = "BralaVel";
        public const string FAILED_EMAIL_ASSISTENZA_BODY = "Stai ricevendo questa email perché BRALAVEL non è riuscito ad inviare tutti gli SMS/le email processate.<br/><br/>Riepilogo dettagliato:<br/><b>SMS</b><br/>Processati: <b>@csProcessati$</b><br/>Inviati: <b>@csInviati$</b><br/>Falliti: <b>@csFalliti$</b><br/><br/><b>EMAIL</b><br/>Processate: <b>@csEmailProcessate$</b><br/>Inviate: <b>@csEmailInviate$</b><br/>Fallite: <b>@csEmailFallite$</b><br/><br/>Per ulteriore supporto contattare l'assistenza tecnica.<br/><br/>FORNITORE<i> S.r.l.</i><br/>Via Esempio,1 – 00000 Città<br/>Tel 000 0000000 - Fax 000 0000001<br/><a href=\"http://www.fornitore.example\">www.fornitore.example</a> – <a href=\"mailto:assistenza@fornitore.example\">assistenza@fornitore.example</a><br/>";
        public const string FAILED_EMAIL_ASSISTENZA_SUBJECT = "Segnalazione errori invio SMS/EMAIL BralaVel";
        public const string PROG_DIR = "BralaVel";
        public const string LOG_FILE = "PTLogs.txt";
        /// <summary>
        /// The size limit is stored as text with a unit suffix, not as a number.
        /// </summary>
        public const string LOG_SIZE = "10MB";
    }
}
