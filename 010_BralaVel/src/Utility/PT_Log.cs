using System;
using log4net;
using log4net.Config;
using log4net.Appender;
using log4net.Layout;
using System.IO;
using BralaVel.Status;
using log4net.Core;
using log4net.Repository;
using log4net.Plugin;

namespace BralaVel.Utility
{
    #region PTLogSupp

    /// <summary>
    /// Holds one logger for the whole process. Every write method needs InitLogManager to have run
    /// first.
    /// </summary>
    public static class PTLogSupp
    {
        #region Variabili private

        /// <summary>
        /// Stays null until InitLogManager succeeds. Each write method checks it on every call.
        /// </summary>
        private static ILog m_cLogManager = null;

        #endregion

        #region Metodi pubblici

        /// <summary>
        /// Consente di inizializzare le componenti di Log
        /// </summary>
        /// <param name="cType">Tipo di appender per eseguire i metodi del LogManager</param>
        /// <param name="csPathFileLog">File di Log</param>
        /// <param name="csMaximumFileSize">Dimensione massima consentita</param>
        public static void InitLogManager(Type cType, string csPathFileLog, string csMaximumFileSize)
        {
            // Each call adds another appender to the root logger through BasicConfigurator, so
            // call this once per process.
            try
            {
                //Creo un appender di tipo RollingAppender
                RollingFileAppender cRoller = new RollingFileAppender();
                cRoller.File = csPathFileLog;
                cRoller.Name = "LogFileAppender";
                // An existing log is kept across restarts instead of being truncated.
                cRoller.AppendToFile = true;
                // Rolls by size only. With StaticLogFileName the active file keeps the
                // csPathFileLog name and older content moves to at most 10 numbered backups. Disk
                // use therefore stays near 11 times csMaximumFileSize, e.g. "10MB" gives about 110
                // MB.
                cRoller.RollingStyle = RollingFileAppender.RollingMode.Size;
                //Numero massimo di backup utilizzati per i file di Log Generati
                cRoller.MaxSizeRollBackups = 10;
                //Dimensione massima del file di Log
                cRoller.MaximumFileSize = csMaximumFileSize;
                //Conserva il nomne inalterato del file di Log senza rinominarlo
                cRoller.StaticLogFileName = true;

                //Imposto un PatternLayout con il pattern predefinito
                PatternLayout cLayout = new PatternLayout();

                // The default pattern writes only the message and a newline, so the write methods
                // add their own kind and timestamp. Every property must be set before
                // ActivateOptions, which opens the file using them.
                cRoller.Layout = cLayout;
                //Attiva le opzioni impostate sull'appender
                cRoller.ActivateOptions();

                //Configura log4net con l'appender creato
                BasicConfigurator.Configure(cRoller);
                //Prende il Logger specifico dal KeyWord specificata dal parametro Type
                m_cLogManager = log4net.LogManager.GetLogger(cType);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Applica sul Log il testo di ritorno dell'eccezione specificata in ingresso
        /// </summary>
        /// <param name="ex">Eccezione occorsa</param>
        public static void WriteLogException(this Exception ex)
        {
            try
            {
                if (m_cLogManager == null)
                    throw new Exception("Custom Error: " + eStato.INITIALIZE_LOGGER);
                // The timestamp uses the current culture's date format. ex must not be null, since
                // its Message and StackTrace are read.
                string csMessage = "Exception: " + DateTime.Now + " " + ex.Message + " " + ex.StackTrace;
                m_cLogManager.Error(csMessage);
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }

        /// <summary>
        /// Aggiunge al Log il messaggio specificamente come messaggio di Info
        /// </summary>
        /// <param name="csInfo">Messaggio di Info in ingresso</param>
        public static void WriteLogInfo(string csInfo)
        {
            try
            {
                if (m_cLogManager == null)
                    throw new Exception("Custom Error: " + eStato.INITIALIZE_LOGGER);
                string csMessageInfo = "Info: " + DateTime.Now + " " + csInfo;
                m_cLogManager.Info(csMessageInfo);
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }

        #endregion
    }

    #endregion

    #region PTLogManager

    /// <summary>
    /// Questa Classe gestisce il Log su file utilizzando la libreria open source log4net
    /// </summary>
    public class PTLogManager
    {        
        public PTLogManager() { }

        /// <summary>
        /// Consente di inizializzare le componenti di Log
        /// </summary>
        /// <param name="csPathFileLog">File di Log</param>
        /// <param name="csMaximumFileSize">Dimensione massima consentita</param>
        public static void InitLogManager(string csPathFileLog, string csMaximumFileSize)
        {
            try
            {
                PTLogSupp.InitLogManager(typeof(PTLogManager), csPathFileLog, csMaximumFileSize);
            }
            catch (Exception ex)
            {
                // If the logger was never set, this call throws its own INITIALIZE_LOGGER
                // exception, and that one reaches the caller in place of ex.
                WriteLogException(ex);
                throw ex;
            }
        }        
        /// <summary>
        /// Applica sul Log il testo di ritorno dell'eccezione specificata in ingresso
        /// </summary>
        /// <param name="ex">Eccezione occorsa</param>
        public static void WriteLogException(Exception ex)
        {
            try
            {
                PTLogSupp.WriteLogException(ex);
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }
        /// <summary>
        /// Aggiunge al Log il messaggio specificamente come messaggio di Info
        /// </summary>
        /// <param name="csInfo">Messaggio di Info in ingresso</param>
        public static void WriteLogInfo(string csInfo)
        {
            try
            {
                PTLogSupp.WriteLogInfo(csInfo);
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }
    }
    #endregion
}
