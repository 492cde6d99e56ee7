/*
 * Reads and writes the sync preferences kept as XML in ConnectorFE.config, and copies the stop
 * window and timers into the INI file ParConnect.cnf. Each getter reloads the XML from disk, so no
 * value is cached. ReadSettings checks that the XML elements parse, then fills INI keys only when
 * IniReader finds them missing. StoreValue rewrites the whole XML and then always overwrites the
 * INI stop window. ReadSettings and StoreValue log failures and report them as false instead of
 * throwing, but the two sync getters do not catch.
 */
#region Namespaces

using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using ConnectorFE.Utils.Lib;
using IniParser;
using IniParser.Model;
using IniParser.Parser;
using static ConnectorFE.SettingsINI.IniSettingsManager;
using static ConnectorFE.SettingsINI.IniSettingsUtils;
using ConnectorFE.SettingsINI;

#endregion

namespace ConnectorFE.Setting
{
	internal class Configuration
    {
        #region Constants & Declarations
        /// <summary>
        /// ReadSettings and StoreValue share this one parser for every INI read and write.
        /// </summary>
        private static FileIniDataParser _parser = new FileIniDataParser();
        #region Inner Class
        /// <summary>
        /// In-memory copy of the XML preferences; StoreValue writes each member as one element.
        /// </summary>
        public class Settings
        {
            /// <summary>
            /// A null stop time is written as an empty element, because ToString on an empty
            /// nullable returns an empty string.
            /// </summary>
            public TimeSpan? StopFrom { get; set; }
            public TimeSpan? StopTo { get; set; }

            public bool SyncEventBack { get; set; }

            /// <summary>
            /// GetNextSyncComplete and GetNextExecBills treat SyncComplete and SyncBills as
            /// seconds.
            /// </summary>
            public int SyncComplete { get; set; }

            public int SyncBills { get; set; }

            public bool SyncPopUp { get; set; }


        }


        #endregion

        #region Properties Get-Set

        public static int GetSyncComplete
		{
			get
			{

				if (!File.Exists(ConnectFE.FileName)) return 0;

				var root = XDocument.Load(ConnectFE.FileName).Element(XName.Get("Configuration"));

				// The explicit XElement-to-int conversion throws when the element is absent or not
				// an integer, and nothing here catches it.
				return (int)root.Element(XName.Get("SyncComplete"));
			}

		}

		public static int GetSyncBills
		{
			get
			{
				if (!File.Exists(ConnectFE.FileName)) return 0;

				var root = XDocument.Load(ConnectFE.FileName).Element(XName.Get("Configuration"));

				return (int)root.Element(XName.Get("SyncBills"));
			}
		}


        public static string GetNextSyncComplete()
        {

            // A false result means the XML is missing or malformed, so "N/D" is returned and the
            // getter below is never reached.
            if (!ReadSettings()) return "N/D";

            var now = DateTime.Now;
            // Example: SyncComplete 90 at 10:15:00 gives 10:16:30 on the same day, with the hour
            // formatted in 24-hour time and no padding.
            now = now.AddSeconds(GetSyncComplete);

            return now.ToString("dd/MM/yyyy H:mm:ss");
        }

        public static string GetNextExecBills()
        {
            if (!ReadSettings()) return "N/D";

            var now = DateTime.Now;
            now = now.AddSeconds(GetSyncBills);

            return now.ToString("dd/MM/yyyy H:mm:ss");
        }

        #endregion

        #region Methods PUBLIC
        public static bool ReadSettings()
		{
                try
                {
					// When the XML is missing, the method returns false before touching the INI.
					if (!File.Exists(ConnectFE.FileName)) return false;

					var root = XDocument.Load(ConnectFE.FileName).Element(XName.Get("Configuration"));

					// The casts act as the format check: a missing element, or a value that is not
					// an int or a bool, throws into the catch, which returns false.
					var st = new Settings
					{
						
						SyncComplete = (int)root.Element("SyncComplete"),
						SyncBills = (int)root.Element("SyncBills"),
						SyncEventBack = (bool)root.Element("SyncEventBack"),
						SyncPopUp = (bool)root.Element("SyncPopUp")
					};

					#region parconnect.cnf setting

					// IniReader returns null when it has just created ParConnect.cnf; the member
					// access below then throws, and the catch returns false.
					var parCreadentials = new SettingsINI.IniSettingsManager().IniReader();

					// If either stop time is missing from the INI, both are copied from the XML,
					// each only if it parses as a TimeSpan such as 23:00:00.
					if (parCreadentials.stop_from == null || parCreadentials.stop_to == null)
					{
						var iniData = _parser.ReadFile(ParConnectConfig.ParPath);
						if (TimeSpan.TryParse((string)root.Element("StopFrom"), out TimeSpan parStopFrom))
						{
							iniData["PARAMETRI"]["STOP_FROM"] = parStopFrom.ToString();
							_parser.WriteFile(ParConnectConfig.ParPath, iniData);
						}

						if (TimeSpan.TryParse((string)root.Element("StopTo"), out TimeSpan parStopTo))
						{
							iniData["PARAMETRI"]["STOP_TO"] = parStopTo.ToString();
							_parser.WriteFile(ParConnectConfig.ParPath, iniData);
						}
					}

					// Timers are copied only when both are missing from the INI, so one valid
					// timer blocks the copy of the other.
					if (parCreadentials.AllTimer == null && parCreadentials.BillsTimer == null)
					{
						var iniData = _parser.ReadFile(ParConnectConfig.ParPath);
						if (Int32.TryParse((string)root.Element("SyncComplete"), out int intAllTimer))
						{
							iniData["TIMER"]["ALL"] = intAllTimer.ToString();
							_parser.WriteFile(ParConnectConfig.ParPath, iniData);
						}
						if (Int32.TryParse((string)root.Element("SyncBills"), out int intBillsTimer))
						{
							iniData["TIMER"]["BILLS"] = intBillsTimer.ToString();
							_parser.WriteFile(ParConnectConfig.ParPath, iniData);
						}
					}

					#endregion end parconnect.cnf


					return true;
				}
				catch (Exception exe)
				{
					
					Log.Write(exe, false, true, "", "Errore");
					return false;
				}
		}

		public static bool EnableWriteLog_Setting()
		{
			try
			{
				var _parCreadentials = new SettingsINI.IniSettingsManager().IniReader();
				// Convert.ToBoolean turns a null EnableLog into false, so a missing or unreadable
				// ENABLE_LOG turns logging off.
				return Convert.ToBoolean(_parCreadentials.EnableLog);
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
                var _parCreadentials = new SettingsINI.IniSettingsManager().IniReader();
                // A null or non-positive AddDayList gives 7: 0 gives 7 and 14 gives 14.
                // Convert.ToInt16 maps null to 0.
                return Convert.ToInt16(_parCreadentials.AddDayList) <= 0 ?  7:
                    Convert.ToInt16(_parCreadentials.AddDayList);
            }
            catch (Exception)
            {

                // Reached, for example, when AddDayList is above the Int16 range, because
                // Convert.ToInt16 then throws.
                return 1;
            }
        }

		/// <summary>
		/// Scrive la configurazione su file xml.
		/// </summary>
		/// <param name="st">The st.</param>
		private static ResultValidation StoreValue(Settings st)
		{
			try
			{
				// XmlTextWriter creates or truncates the file, so the XML is rewritten in full.
				// ReadSettings looks elements up by name, so their order here does not matter.
				XmlTextWriter writer = new XmlTextWriter(ConnectFE.FileName, Encoding.UTF8);
				writer.WriteStartDocument(true);
				writer.Formatting = Formatting.Indented;
				writer.Indentation = 2;
				writer.WriteStartElement("Configuration");
				writer.WriteStartElement("SyncComplete");
				writer.WriteString(st.SyncComplete.ToString());
				writer.WriteEndElement();
				writer.WriteStartElement("SyncBills");
				writer.WriteString(st.SyncBills.ToString());
				writer.WriteEndElement();
				writer.WriteStartElement("SyncEventBack");
				writer.WriteString(st.SyncEventBack.ToString());
				writer.WriteEndElement();
				writer.WriteStartElement("SyncPopUp");
				writer.WriteString(st.SyncPopUp.ToString());
				writer.WriteEndElement();
				writer.WriteStartElement("StopFrom");
				writer.WriteString(st.StopFrom.ToString());
				writer.WriteEndElement();
				writer.WriteStartElement("StopTo");
				writer.WriteString(st.StopTo.ToString());
				writer.WriteEndElement();
				writer.WriteEndElement();
				writer.WriteEndDocument();
				writer.Close();
                #region ParConnect.cnf StopFrom StopTo Seting
                // The INI is updated only after the XML is closed. An exception here leaves the
                // new XML saved, the INI unchanged and Status false.
                var iniData = _parser.ReadFile(ParConnectConfig.ParPath);
				iniData["PARAMETRI"]["STOP_FROM"] = st.StopFrom.ToString();
				iniData["PARAMETRI"]["STOP_TO"] = st.StopTo.ToString();
				_parser.WriteFile(ParConnectConfig.ParPath, iniData);
                #endregion
				
                return new ResultValidation { Status = true, };
			}
			catch (Exception exe)
			{
				Log.Write(exe, false, true, "", "Errore");
				return new ResultValidation { Status = false };
			}
		}
		#endregion Methods
    }

	#endregion Properties Get-Set

}
