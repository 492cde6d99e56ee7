/*
 * Static helpers used by the database and mail code. They turn nullable database values into plain
 * defaults, shorten strings, escape HTML bodies to entities, validate email addresses and convert
 * WPF colour strings to hex. GetConnString locates ParGen.cnf two folders above the application
 * base directory and builds the connection string and DB type code that the database manager's
 * OpenConnection tests. Most helpers log failures through PTLogSupp and rethrow them, while
 * IsValidEmail turns failures into false.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Net.Mail;
using System.Windows.Media;
using MailSender.Utility;
using System.IO;

namespace MailSender
{
    public class CMSUtils
    {

        public CMSUtils()
        {
        }

        /// <summary>
        /// Metodo per convertire valore in intero
        /// </summary>
        public static int ValidateInt(object cVal)
        {
            // Both a null reference and a database null map to 0. Other values go through
            // Convert.ToInt32, which throws on non-numeric text.
            if (cVal == null)
                return 0;
            if (cVal == DBNull.Value)
                return 0;
            return Convert.ToInt32(cVal);

        }


        /// <summary>
        /// Metodo per convertire valore in booleano
        /// </summary>
        public static bool ValidateBool(object cVal)
        {
            if (cVal == null)
                return false;
            if (cVal == DBNull.Value)
                return false;
            // Convert.ToBoolean treats any non-zero number as true and accepts only "True" or
            // "False" text, ignoring case. Other text throws.
            return Convert.ToBoolean(cVal);

        }


        /// <summary>
        /// Metodo per convertire valore in stringa
        /// </summary>
        public static string ValidateString(object cVal)
        {
            if (cVal == null)
                return string.Empty;
            if (cVal == DBNull.Value)
                return string.Empty;
            // Null and database null both become an empty string, so callers can test with
            // string.IsNullOrEmpty alone.
            return Convert.ToString(cVal);

        }


        /// <summary>
        /// Metodo per controllare la lunghezza di una stringa
        /// </summary>
        /// <param name="csValue">stringa da controllare</param>
        /// <param name="nLenght">lunghezza massima</param>
        public static string ResizeString(string csValue, int nLenght)
        {
            try
            {
                // The string is cut to nLenght characters and then "..." is appended, so the
                // result can be up to three characters longer. For example, ("abcdef", 3) gives
                // "abc...". A null csValue throws, and the exception is logged and rethrown.
                if (csValue.Length > nLenght)
                {
                    csValue = csValue.Remove(nLenght) + "...";
                }

                return csValue;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }

        }


        /// <summary>
        /// Metodo per effettuare la validazione dei campi del corpo del testo html
        /// </summary>
        public static void ValidateHtmlBody(ref string csBody)
        {
            try
            {
                // The two &nbsp; replacements must come before the & escape. Otherwise those nbsp
                // entities would first turn into &amp;nbsp;.
                csBody = csBody.Replace("<P>&nbsp;</P>", "<P> </P>");
                csBody = csBody.Replace("&nbsp;</P>", " </P>");
                // The & escape runs before any entity is inserted, so the &quot; and accent
                // entities added below are not escaped a second time. Angle brackets are left
                // alone, so the markup survives.
                csBody = csBody.Replace("&", "&amp;");
                csBody = csBody.Replace("\"", "&quot;");
                csBody = csBody.Replace("©", "&copy;");
                csBody = csBody.Replace("®", "&reg;");
                csBody = csBody.Replace("á", "&aacute;");
                csBody = csBody.Replace("Á", "&Aacute;");
                csBody = csBody.Replace("à", "&agrave;");
                csBody = csBody.Replace("À", "&Agrave;");
                csBody = csBody.Replace("é", "&eacute;");
                csBody = csBody.Replace("É", "&Eacute;");
                csBody = csBody.Replace("è", "&egrave;");
                csBody = csBody.Replace("È", "&Egrave;");
                csBody = csBody.Replace("í", "&iacute;");
                csBody = csBody.Replace("Í", "&Iacute;");
                csBody = csBody.Replace("ì", "&igrave;");
                csBody = csBody.Replace("Ì", "&Igrave;");
                csBody = csBody.Replace("ó", "&oacute;");
                csBody = csBody.Replace("Ó", "&Oacute;");
                csBody = csBody.Replace("ò", "&ograve;");
                csBody = csBody.Replace("Ò", "&Ograve;");
                csBody = csBody.Replace("ú", "&uacute;");
                csBody = csBody.Replace("Ú", "&Uacute;");
                csBody = csBody.Replace("ù", "&ugrave;");
                csBody = csBody.Replace("Ù", "&Ugrave;");
                csBody = csBody.Replace("ó", "&oacute;");
                csBody = csBody.Replace("Ó", "&Oacute;");
                csBody = csBody.Replace("ò", "&ograve;");
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }

        }


        /// <summary>
        /// Metodo per effettuare la validazione dei campi del corpo del testo html da decompilare
        /// </summary>
        public static void ReverseValidateHtmlBody(ref string csBody)
        {
            // Undoes only the quote escaping. Ampersands and accented-letter entities stay
            // encoded.
            csBody = csBody.Replace("&quot;", "\"");
        }


        /// <summary>
        /// Metodo per controllare se indirizzo email è corretto
        /// </summary>
        public static bool IsValidEmail(String csEmailAddress)
        {

            try
            {
                // The MailAddress constructor does the parsing. FormatException signals a
                // malformed address, and ArgumentException signals null or empty input.
                var addr = new System.Net.Mail.MailAddress(csEmailAddress);
                return true;
            }
            catch (FormatException ex)
            {
                PTLogSupp.WriteLogException(ex);
                return false;
            }
            catch (ArgumentException ex)
            {
                PTLogSupp.WriteLogException(ex);
                return false;
            }
        }


        /// <summary>
        /// Metodo per convertire colore in esadecimale
        /// </summary>
        public static string ConvertToColor(string csRGBA)
        {

            // Empty input returns an empty string instead of a colour.
            if (String.IsNullOrEmpty(csRGBA))
                return string.Empty;
            

            BrushConverter cBrush = new System.Windows.Media.BrushConverter();
            // BrushConverter accepts named colours and hex forms such as #AARRGGBB.
            SolidColorBrush cSolidBrush = cBrush.ConvertFromString(csRGBA) as SolidColorBrush;
            System.Windows.Media.Color cColor = cSolidBrush.Color;

            int nRed = cColor.R;
            int nGreen = cColor.G;
            int nBlue = cColor.B;

            // Alpha is dropped and each channel is written as two lowercase hex digits. For
            // example, "#FF102030" becomes "#102030" and "Red" becomes "#ff0000".
            string csRes = "#" + nRed.ToString("x2") + nGreen.ToString("x2") + nBlue.ToString("x2");

            return csRes;

        }


        /// <summary>
        /// Metodo per recuperare la stringa di connessione al database di primo
        /// </summary>
        public static bool GetConnString(ref string csConnString, ref string csDBType)
        {

            try
            {

                // Recupero path file ParGen.cnf
                string csFilePath = AppDomain.CurrentDomain.BaseDirectory;
                // The base directory ends with a separator, which is trimmed before walking up.
                // For a base of C:\A\B\bin\ the two parents are C:\A\B and then C:\A, so the file
                // looked for is C:\A\ParGen.cnf.
                DirectoryInfo directory = new DirectoryInfo(csFilePath.Remove(csFilePath.Length - 1, 1));
                directory = Directory.GetParent(directory.FullName);
                directory = Directory.GetParent(directory.FullName);
                csFilePath = directory.FullName + @"\ParGen.cnf";

                PTLogSupp.WriteLogInfo(@"Percorso del file di configurazione: " + csFilePath);

                if (!File.Exists(csFilePath))
                {
                    PTLogSupp.WriteLogInfo(@"File di configurazione non trovato nel percorso: " + csFilePath);
                    MessageBox.Show("Impossibile leggere il file di configurazione di Primo nel path:" + csFilePath);
                    // A missing configuration file shuts the whole application down, and false is
                    // returned to the caller.
                    Application.Current.Shutdown();
                    return false;
                }
  
                IniFile cFile = new IniFile(csFilePath);

                // Lettura parametri di connessione
                string csTipoDb = cFile.IniReadValue("CONN_SQL", "TYPE");
                string csNameServer = string.Empty;
                string csNameDB = string.Empty;
                string csPassSa = string.Empty;

                // TYPE "1" builds a SQL Server connection string that logs in as sa with the
                // password from the file. Any other value builds a Jet OLEDB string from PATH_DB.
                if (csTipoDb == "1")
                {
                    csNameServer = cFile.IniReadValue("CONN_SQL", "NAME_SERVER");
                    csNameDB = cFile.IniReadValue("CONN_SQL", "NAME_DB_GEN");
                    csPassSa = cFile.IniReadValue("CONN_SQL", "PASSWORD_SA");

                    csConnString = @"Data Source="+csNameServer+@";Initial Catalog=" + csNameDB + @";User ID=sa;Password=" + csPassSa + @";Integrated Security=false;Persist Security Info=False;";

                    System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csConnString));
                }
                else
                {
                    csConnString = cFile.IniReadValue("CONN_SQL", "PATH_DB");
                    System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csConnString));


                    csConnString = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + csConnString + @";Jet OLEDB:Database Password=<DB_PASSWORD>;";
                }
                

                // The raw TYPE text is returned unchanged. OpenConnection opens OleDb only for "0"
                // and SQL only for "1".
                csDBType = csTipoDb;

                return true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }

        }

    } // Class
} // Namespace
