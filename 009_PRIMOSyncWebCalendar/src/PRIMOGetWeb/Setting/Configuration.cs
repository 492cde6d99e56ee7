/*
 * Reads and writes sync settings kept in two files in the working directory: an XML file named by
 * GetWebSync.FileName that holds the sync intervals and flags, and the INI file read through
 * IniSettingsManager. The interval getters reload the XML from disk on every access. The next-run
 * helpers add those seconds to the current time, but only after ReadSettings confirms that both
 * files load. StoreValue rewrites the whole XML file and then updates only the stop times in the
 * INI file, using the shared static parser.
 */
using IniParser;
using IniParser.Model;
using PRIMOSync_WebCalendar.Utils.Lib;
using System;
using System.Text;
using System.Xml;
using System.IO;
using System.Xml.Linq;
using PRIMOGetWeb.SettingsIni;

namespace PRIMOGetWeb.Setting
{
    class Configuration
    {
        /// <summary>
        /// Config File Instance
        /// </summary>
        static FileIniDataParser _parser = new FileIniDataParser();

        /// <summary>
        /// Sync settings entity
        /// </summary>
        public class Settings
        {
            /// <summary>
            /// Nullable; when it has no value, ToString yields an empty string, so StoreValue
            /// writes blank StopFrom and StopTo values to both files.
            /// </summary>
            public TimeSpan? StopFrom { get; set; }

            public TimeSpan? StopTo { get; set; }

            /// <summary>
            /// Active the function to move the event wrong in a another folder.
            /// </summary>
            public bool SyncEventBack { get; set; }

            /// <summary>
            /// Number of seconds executing sync complete.
            /// </summary>
            public int SyncComplete { get; set; }

            /// <summary>
            /// Number of seconds executing sync events.
            /// </summary>
            public int SyncEvs { get; set; }

            /// <summary>
            /// Show the balloons to warn the user about the info of the software
            /// </summary>
            public bool SyncPopUp { get; set; }
        }

        /// <summary>
        /// Number of seconds executing sync complete.
        /// </summary>
        public static int GetSyncComplete
        {
            // There is no caching: each read loads the file again. A missing file gives 0, while a
            // missing element or root makes the cast or lookup throw, and that exception is not
            // caught here.
            get
            {
				if (!File.Exists(GetWebSync.FileName))
				{
					return 0;
				}

				XDocument doc = XDocument.Load(GetWebSync.FileName);
				XElement configSetting = doc.Element("Configuration");
				return (int)configSetting.Element("SyncComplete");
			}
        }

        /// <summary>
        /// Number of seconds executing sync events.
        /// </summary>
        public static int GetSyncEvs
        {
            get
            {
				if (!File.Exists(GetWebSync.FileName))
				{
					return 0;
				}

				XDocument doc = XDocument.Load(GetWebSync.FileName);
				XElement configSetting = doc.Element("Configuration");
				return (int)configSetting.Element("SyncEvs");
			}
        }

        /// <summary>
        /// Get next hour of executing sync complete.
        /// </summary>
        /// <returns>String with the datetime</returns>
        public static string GetNextSyncComplete()
        {
            if (!ReadSettings())
                return "N/D";

            DateTime todayDate = DateTime.Now;
            // Example: at 09:05:07 with SyncComplete 30, the result is 9:05:37 on the same date. H
            // gives the hour in 24-hour form without a leading zero.
            todayDate = todayDate.AddSeconds(GetSyncComplete);
            return todayDate.ToString("dd/MM/yyyy H:mm:ss");
        }

        /// <summary>
        /// Get next hour of executing sync events.
        /// </summary>
        /// <returns>String with the datetime</returns>
        public static string GetNextExecEvs()
        {
            if (!ReadSettings())
                return "N/D";

            DateTime todayDate = DateTime.Now;
            todayDate = todayDate.AddSeconds(GetSyncEvs);
            return todayDate.ToString("dd/MM/yyyy H:mm:ss");
        }

        /// <summary>
        /// Read Settings XML
        /// </summary>
        /// <returns></returns>
        public static bool ReadSettings()
        {
            // Returns true only when the XML file exists, its four elements convert to their
            // types, and the INI reader returns an object. Any exception, such as one from a
            // missing element, is logged and becomes false.
            try
            {
				if (!File.Exists(GetWebSync.FileName))
				{
					return false;
                }
				XElement xml = XDocument.Load(GetWebSync.FileName).Element("Configuration");
                Settings st = new Settings();
                st.SyncComplete = (int)xml.Element("SyncComplete");
                st.SyncEvs = (int)xml.Element("SyncEvs");
                // The bool cast lower-cases the text first, so the True and False values written
                // by StoreValue read back correctly.
                st.SyncEventBack = (bool)xml.Element("SyncEventBack");
                st.SyncPopUp = (bool)xml.Element("SyncPopUp");

                IniSettingsUtils.ParSyncro settings;
				settings = new PRIMOGetWeb.SettingsIni.IniSettingsManager().IniReader();
				// IniReader returns null when the INI file was missing or a parse error occurred.
				if (settings == null)
				{
					return false;
                }

                return true;
            }

            catch (Exception e)
            {
                Log.Write(e, false, true, "", "Errore");
                return false;
            }
        }

        public static bool EnableWriteLog_Setting()
        {
            try
            {
				IniSettingsUtils.ParSyncro settings;
				settings = new PRIMOGetWeb.SettingsIni.IniSettingsManager().IniReader();
				// Convert.ToBoolean on a null EnableLog returns false. A null settings object
				// throws, and the catch below also turns that into false.
				return Convert.ToBoolean(settings.EnableLog);
            }
            catch (Exception)
            {
                return false;
            }

        }

        public static int NumberDayListLog_Setting()
        {
            try
            {
                IniSettingsUtils.ParSyncro settings;
				settings = new PRIMOGetWeb.SettingsIni.IniSettingsManager().IniReader();
                // A null or non-positive AddDayList gives 7; for example, 0 gives 7 and 3 gives 3.
                // A value beyond the short range, or a null settings object, throws and yields 1.
                return ((Convert.ToInt16(settings.AddDayList) <= 0 ? 7 : Convert.ToInt16(settings.AddDayList)));
            }
            catch (Exception)
            {
                return 1;
            }

        }

        private static ResultValidation StoreValue(Settings st)
        {
            try
            {
                XmlTextWriter xmlWriter = new XmlTextWriter(GetWebSync.FileName, System.Text.Encoding.UTF8);
                // Creates or truncates the file and declares it standalone; the output is indented
                // with two spaces.
                xmlWriter.WriteStartDocument(true);
                xmlWriter.Formatting = Formatting.Indented;
                xmlWriter.Indentation = 2;

                xmlWriter.WriteStartElement("Configuration");

                xmlWriter.WriteStartElement("SyncComplete");
                xmlWriter.WriteString(st.SyncComplete.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SyncEvs");
                xmlWriter.WriteString(st.SyncEvs.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SyncEventBack");
                xmlWriter.WriteString(st.SyncEventBack.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SyncPopUp");
                xmlWriter.WriteString(st.SyncPopUp.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("StopFrom");
                xmlWriter.WriteString(st.StopFrom.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("StopTo");
                xmlWriter.WriteString(st.StopTo.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteEndElement();
                xmlWriter.WriteEndDocument();
                xmlWriter.Close();

                // The XML file has already been rewritten at this point, so a failure on the INI
                // file returns false while the new XML stays in place.
                IniData data = _parser.ReadFile(ParSyncroConfig.ParPath);
                // TimeSpan text such as 23:00:00 is what IniReader parses back with
                // TimeSpan.TryParse. An empty value fails that parse and leaves the stop time
                // null.
                data["PARAMETRI"]["STOP_FROM"] = st.StopFrom.ToString();
                data["PARAMETRI"]["STOP_TO"] = st.StopTo.ToString();
                _parser.WriteFile(ParSyncroConfig.ParPath, data, null);

                return new ResultValidation() { Status = true };
            }
            catch (Exception e)
            {
                Log.Write(e, false, true, "", "Errore");
                return new ResultValidation() { Status = false };
            }
        }
    }
}
