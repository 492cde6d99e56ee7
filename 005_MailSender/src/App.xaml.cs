/*
 * Application startup sets up file logging under the user's roaming application-data folder,
 * creates the CMSDocument shared through the static CDocument property, then reads the database
 * connection string and database type and stores both on that document. Other classes, such as the
 * filter manager, read these values from App.CDocument, so this constructor must finish before
 * they open connections.
 */
using System;
using System.Windows;
using MailSender.Utility;
using System.Windows.Controls;

namespace MailSender
{
    public partial class App : Application
    {
        /// <summary>
        /// Static, so every window and manager reaches the same document through App.CDocument.
        /// </summary>
        static CMSDocument m_cDocument;
        public static CMSDocument CDocument
        {
            get { return App.m_cDocument; }
            set { App.m_cDocument = value; }
        }
        public App()
        {
            try
            {
                string csAppFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
                string csPathLog = csAppFolder + "//MailSender//MLLogs.txt";

                PTLogManager.InitLogManager(csPathLog, "10MB");

                CDocument = new CMSDocument();
                //conn string
                string csConnStr = string.Empty;
                string csDBType = string.Empty;
                // GetConnString fills both values by reference; the type string later decides
                // between the OleDb and SqlClient connections.
                bool bRet = CMSUtils.GetConnString(ref csConnStr, ref csDBType);

                if (!bRet)
                {
                    
                    PTLogSupp.WriteLogInfo("Errore nel recupero della connessione db: " + csConnStr);
                    MessageBox.Show("Impossibile leggere il file di configurazione di Primo ");
                    Application.Current.Shutdown();

                }
                CDocument.CsConnString = csConnStr;
                CDocument.CsDBType = csDBType; 
                
                

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
          
        }

    }
}
