/*
 * Sets up startup state before any window opens: it creates the shared document and database
 * manager, starts a log file under the user's application data folder, and then checks both
 * databases. CheckDb reads the connection string and database type through CPTSupport, opens the
 * Primo connection through g_cDbMngr, and then initialises and test-opens the BralaVel database.
 * Each failure status shows its own message, closes the MsAcc connection and shuts the application
 * down.
 */
using System;
using System.Windows;
using BralaVel.Utility;
using BralaVel.DbWrapper;
using BralaVel.Support;
using BralaVel.Status;
using BralaVel.DbMngr;

namespace BralaVel
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Static so other code can reach it through App; CheckDb fills CsConnString and CsDBType
        /// before any connection is opened.
        /// </summary>
        public static CPTDocument g_cDoc;
        public static CPTDBPrimoMngr g_cDbMngr;
        
        public App()
        {
            // Both globals must exist before CheckDb runs, because it uses them.
            g_cDoc = new CPTDocument();
            g_cDbMngr = new CPTDBPrimoMngr(); 

            string wPath = System.Environment.GetFolderPath(
                   System.Environment.SpecialFolder.ApplicationData);

            string logPath = wPath + "//BralaVel//" + "PTLogs.txt";

            PTLogManager.InitLogManager(logPath, "10MB");

            eStato wErr = CheckDb();

            //===========
            if (wErr == eStato.CONF_FILE_NOT_FOUND)
            {
                MessageBox.Show("Impossibile leggere il file di configurazione di Primo. Controllare il file ParGen.cnf");
                g_cDbMngr.CloseMsAccConnection();
                Current.Shutdown();
            }
            if (wErr == eStato.CANT_CONNECT_PRIMO_DB)
            {
                MessageBox.Show("Connessione al database di Primo non riuscita.");
                g_cDbMngr.CloseMsAccConnection();
                Current.Shutdown();
            }
            if (wErr == eStato.INVALID_DB)
            {
                MessageBox.Show("Il database di BralaVel non è stato trovato.");
                g_cDbMngr.CloseMsAccConnection();
                Current.Shutdown();
            }
            if (wErr == eStato.INVALID_CONNECTION)
            {
                MessageBox.Show("Connessione al database di BralaVel non riuscita.");
                g_cDbMngr.CloseMsAccConnection();
                Current.Shutdown();
            }
        }

        private eStato CheckDb()
        {
            try
            {
                string CnStr, CsDBTypeStr;

                // Both strings are assigned because C# requires ref arguments to be definitely
                // assigned before the call.
                CnStr = CsDBTypeStr = string.Empty;
                bool bRes = CPTSupport.GetConnString(ref CnStr, ref CsDBTypeStr);

                if (!bRes)
                {
                    return eStato.CONF_FILE_NOT_FOUND;
                }

                g_cDoc.CsConnString = CnStr;
                g_cDoc.CsDBType = CsDBTypeStr;

                // A type of "0" selects OpenMsAccConnection; any other value, including an empty
                // string, uses OpenMsSQLConnection.
                if (g_cDoc.CsDBType == "0")
                {
                    if (!g_cDbMngr.OpenMsAccConnection())
                    {
                        return eStato.CANT_CONNECT_PRIMO_DB;
                    }
                }
                else
                {
                    if (!g_cDbMngr.OpenMsSQLConnection())
                    {
                        return eStato.CANT_CONNECT_PRIMO_DB;
                    }
                }

                CPTDatabase aDb = new CPTDatabase();

                bool bCheck = aDb.InitDb();
                if (!bCheck) return eStato.INVALID_DB;

                bCheck = aDb.OpenDbConnection();
                if (!bCheck) return eStato.INVALID_CONNECTION;

                // The BralaVel connection is only opened as a test and closed here, while the
                // Primo connection in g_cDbMngr stays open.
                aDb.CloseDbConnection();

            }
            catch (Exception ex)
            {
                MessageBox.Show("Controllo db fallito.Errore:" + ex.Message);
                // After the message is shown, the exception is rethrown, so it leaves the App
                // constructor.
                throw ex;
            }

            return eStato.SUCCESS;
        }
    }
}
