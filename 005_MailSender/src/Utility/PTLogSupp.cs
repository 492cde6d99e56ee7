using System;
using log4net;
using log4net.Appender;
using log4net.Layout;
using log4net.Config;

namespace MailSender.Utility
{
    /// <summary>
    /// Classe per la gestione della Log Manager
    /// </summary>
    public class PTLogSupp
    {
        /// <summary>
        /// ogetto log Manager
        /// </summary>
        static ILog m_cLogManager = null;

        /// <summary>
        /// Metodo per inizzializzare il Log Manager
        /// </summary>
        /// <param name="cType">type dell-assembly cha vuole loggare</param>
        /// <param name="csPathFileLog">path completo del file di log</param>
        /// <param name="csMaximumFileSize">dimensione massima del file</param>
        public static void InitLogManager(System.Type cType, string csPathFileLog, string csMaximumFileSize)
        {
            // Creates a size-based rolling file appender. When the file reaches csMaximumFileSize
            // (a log4net size string such as "10MB") it is rolled over, and at most 10 backups are
            // kept.
            try
            {
                RollingFileAppender cFileApp = new RollingFileAppender();
                cFileApp.File = csPathFileLog;
                cFileApp.Name = "LogFileAppender";
                cFileApp.AppendToFile = true;
                cFileApp.RollingStyle = RollingFileAppender.RollingMode.Size;
                cFileApp.MaxSizeRollBackups = 10;
                cFileApp.MaximumFileSize = csMaximumFileSize;
                // With a static file name, new entries always go to csPathFileLog. Rolled files
                // take numbered suffixes.
                cFileApp.StaticLogFileName = true;
                cFileApp.Layout = new PatternLayout();
                // ActivateOptions applies the properties set above, so it must run after all of
                // them and before the appender is registered.
                cFileApp.ActivateOptions();

                // BasicConfigurator attaches the appender to the root logger, so every logger in
                // the process writes to this file.
                BasicConfigurator.Configure(cFileApp);

                m_cLogManager = LogManager.GetLogger(cType);
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        /// <summary>
        /// Metodo per la scrittura su file dell'eccezione
        /// </summary>
        /// <param name="ex">eccezione da loggare</param>
        public static void WriteLogException(Exception ex)
        {
            try
            {
                // Both write methods require InitLogManager to have run first. Otherwise they
                // throw, including when called from a caller's catch block.
                if (m_cLogManager == null)
                    throw new Exception("Custom Error: Logger not initialized");

                string csLog;
                // DateTime.Now is formatted with the current culture, so the timestamp layout
                // depends on the machine settings.
                csLog = "Exception: " + DateTime.Now + " " + ex.Message + " " + ex.StackTrace;
                m_cLogManager.Error(csLog);
            }
            catch (Exception exLog)
            {
                throw exLog;
            }



        }
        /// <summary>
        /// Metodo per la scrittura su file di un messaggio di info
        /// </summary>
        /// <param name="csInfo">messaggio di info</param>
        public static void WriteLogInfo(string csInfo)
        {
            try
            {
                if (m_cLogManager == null)
                    throw new Exception("Custom Error: Logger not initialized");

                string csLog;
                csLog = "Info: " + DateTime.Now + " " + csInfo;
                m_cLogManager.Info(csLog);
            }
            catch (Exception exLog)
            {
                throw exLog;
            }



        }

    }
}
