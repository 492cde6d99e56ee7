/*
 * Static front for logging: each method forwards to PTLogSupp and lets any exception it raises
 * reach the caller.
 */
using System;

using log4net;

namespace MailSender.Utility
{
    public class PTLogManager
    {
        /// <summary>
        /// Init log manager
        /// </summary>
        /// <param name="csPathFileLog"></param>
        /// <param name="csMaximumFileSize"></param>
        public static void InitLogManager(string csPathFileLog, string csMaximumFileSize)
        {
            try
            {
                // Passes PTLogManager's own type along with the log file path and the maximum-size
                // text.
                PTLogSupp.InitLogManager(typeof(PTLogManager), csPathFileLog, csMaximumFileSize);
            }
            catch (Exception ex)
            {
                // An init failure is first sent to WriteLogException and then rethrown. If that
                // logging call also throws, its exception replaces the original one.
                WriteLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Write log exception
        /// </summary>
        /// <param name="ex"></param>
        public static void WriteLogException(Exception ex)
        {
            try
            {
                PTLogSupp.WriteLogException(ex);
            }
            catch (Exception exError)
            {
                throw exError;
            }
        }

        /// <summary>
        /// Write log info
        /// </summary>
        public static void WriteLogInfo(string csInfo)
        {
            try
            {
                PTLogSupp.WriteLogInfo(csInfo);
            }
            catch (Exception exError)
            {
                throw exError;
            }
        }

    }

}
