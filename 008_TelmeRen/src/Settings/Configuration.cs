/*
 * Moves the app's settings between the shared view model, an XML file and an INI file.
 * StoreSettings validates the screen values and gathers them into a Settings object; StoreValue
 * rewrites the whole XML file, then copies the stop hours and log values into the INI.
 * ReadSettings does the reverse, taking stop hours from the INI and falling back to the XML, whose
 * values it then copies into the INI. The smaller readers return one value each, with a fixed
 * default on failure. File names are relative, so they resolve against the current directory.
 */
using System;
using System.Windows;
using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Utils.Lib;
using IniParser.Model;
using System.Xml;
using System.Linq;
using System.Data.SQLite;
using TelmeRen.GeneralHelper;
using TelmeRen.Resources.UI.Controls.Models;
using ExportGoogleCalendar.SettingsIni;
using MahApps.Metro.Controls.Dialogs;
using Microsoft.Win32;
using System.IO;
using System.Windows.Media;
using System.Text;
using System.Xml.Linq;
using Log = TelmeRen.Utils.Lib.Log;

namespace TelmeRen.Settings
{
    class Configuration
    {

        /// <summary>
        /// Returns 0 when the XML file is missing. There is no try here: a missing or non-numeric
        /// SyncRange element makes the cast throw to the caller.
        /// </summary>
        public static int GetSyncRange
        {
            get
            {
                if (!File.Exists(TelmeRen.FileName))
                {
                    return 0;
                }

                var settings = XDocument.Load(TelmeRen.FileName);
                var config = settings.Element("Configuration");


                return (int)config.Element("SyncRange");

            }
        }

        /// <summary>
        /// Checks the email first: on failure the field turns red and a failed result with a
        /// message returns before anything is written. Otherwise the screen values go into a
        /// Settings object, and StoreValue's result is returned.
        /// </summary>
        public static ResultValidation StoreSettings()
        {
            var config = new Settings();

            var email = ViewModelClass.Instance.SyncEmail;
            var isEmailValid = GeneralHelper.Helper.ValidateEmail(email);

            if (isEmailValid)
            {
                config.SyncEmail = email;
                MainWindow.AppWindow.CSettings.SyncEmail.BorderBrush = Brushes.Green;
            }
            else
            {
                MainWindow.AppWindow.CSettings.SyncEmail.BorderBrush = Brushes.Red;
                return new ResultValidation { Status = false, Info = "Email non valida!" };
            }

            // With no category selected the first one in the list is used; an empty list makes
            // First throw out of this method, since nothing here catches it.
            if (ViewModelClass.Instance.SelectedCategory != null)
            {
                config.EventCategory = new Category
                {
                    CategoryName = ViewModelClass.Instance.SelectedCategory.CategoryName,
                    ColorNumber = ViewModelClass.Instance.SelectedCategory.ColorNumber,
                    HexValue = ViewModelClass.Instance.SelectedCategory.HexValue
                };
            }
            else
            {
                var dCat = ViewModelClass.Instance.Categories.First();
                config.EventCategory = new Category
                {
                    HexValue = dCat.HexValue,
                    CategoryName = dCat.CategoryName,
                    ColorNumber = dCat.ColorNumber
                };
            }

            // Stores false unless the view model value is exactly true; the same mapping is used
            // for the other flags below.
            config.SyncEventBack = ViewModelClass.Instance.SyncEventBack == true ? true : false;
            config.SyncRange = ViewModelClass.Instance.SyncRange;
            config.SyncPopUp = ViewModelClass.Instance.PopupEnabled == true ? true : false;
            config.StopFrom = ViewModelClass.Instance.StopFrom;
            config.StopTo = ViewModelClass.Instance.StopTo;
            config.DeleteCloseEv = ViewModelClass.Instance.DeletedCloseEventEnabled == true ? true : false;
            // The screen has no log settings: the values in use are written back.
            config.EnableLog = EnableWriteLog_Setting();
            // A zero or negative ADDDAY_LIST reads back as 7, so saving writes 7 to both files.
            config.AddDayList = NumberDayListLog_Setting();


            // These view model values are refreshed before the files are written, and stay
            // refreshed even if the write then fails.
            ViewModelClass.Instance.NextSynchronization = MainWindow.AppWindow.CScheduler.GetNextSync();
            ViewModelClass.Instance.SynchronizationRange = MainWindow.AppWindow.CScheduler.GetSyncRange();

            return StoreValue(config);
        }


        /// <summary>
        /// Loads TelmeRen.config into the view model; if any required element is missing the cast
        /// throws and false is returned. The stop hours come from the INI file first, and the XML
        /// is used only when either INI value is missing.
        /// </summary>
        public static bool ReadSettings()
        {
            try
            {
                if (!File.Exists(TelmeRen.FileName))
                {
                    return false;
                }

                var settings = XDocument.Load(TelmeRen.FileName);
                var config = settings.Element("Configuration");

                // Each of these casts throws when its element is missing, which lands in the catch
                // and returns false. The bool casts accept the True and False text that StoreValue
                // writes, because XElement lowercases the value before converting.
                var _currentSettings = new Settings
                {
                    SyncRange = (int)config.Element("SyncRange"),
                    SyncEmail = (string)config.Element("SyncEmail"),
                    SyncEventBack = (bool)config.Element("SyncEventBack"),
                    SyncPopUp = (bool)config.Element("SyncPopUp"),
                    DeleteCloseEv = (bool)config.Element("DeleteCloseEv")
                };

                // String casts do not throw: a missing category element leaves that property null.
                _currentSettings.EventCategory = new Category
                {
                    CategoryName = (string)config.Element("CategoryName"),
                    ColorNumber = (string)config.Element("ColorNumber"),
                    HexValue = (string)config.Element("HexValue")
                };

                ViewModelClass.Instance.SyncRange = _currentSettings.SyncRange;
                ViewModelClass.Instance.SyncEventBack = _currentSettings.SyncEventBack == true ? true : false;
                ViewModelClass.Instance.SyncEmail = _currentSettings.SyncEmail;
                ViewModelClass.Instance.SelectedCategory = _currentSettings.EventCategory;
                ViewModelClass.Instance.PopupEnabled = _currentSettings.SyncPopUp == true ? true : false;

                // The same range is also kept as text, so 30 becomes "30".
                ViewModelClass.Instance.SynchronizationRange = _currentSettings.SyncRange.ToString();
                ViewModelClass.Instance.DeletedCloseEventEnabled = _currentSettings.DeleteCloseEv == true ? true : false;

                //Importo impostazione per data/ora stop
           

                var pr = new IniSettingsManager();
                IniSettingsManager.ParSyncro _parSyncro = pr.IniReader();

                // When the INI has both stop hours they win, and the XML stop values are not read
                // at all.
                if (_parSyncro.stop_from != null && _parSyncro.stop_to != null)
                {
                    ViewModelClass.Instance.StopFrom = _parSyncro.stop_from;
                    ViewModelClass.Instance.StopTo = _parSyncro.stop_to;


                }
                else
                {
                    // Each parsed XML stop hour is also written into the INI, so the next read
                    // takes the INI path.
                    IniData data = _parser.ReadFile(ParSyncroConfig.ParPath);


                    TimeSpan ret;
                    // A null stop hour is saved by StoreValue as an empty element, so TryParse
                    // fails and neither the view model nor the INI changes for it; a value of
                    // 22:00 is written back as 22:00:00.
                    bool t = TimeSpan.TryParse((string)config.Element("StopFrom"), out ret);
                    if (t)
                    {
                        ViewModelClass.Instance.StopFrom = ret;
                        data["PARAMETRI"]["STOP_FROM"] = ret.ToString();
                        _parser.WriteFile(ParSyncroConfig.ParPath, data);

                    }

                    t = TimeSpan.TryParse((string)config.Element("StopTo"), out ret);
                    if (t)
                    {
                        ViewModelClass.Instance.StopTo = ret;
                        data["PARAMETRI"]["STOP_TO"] = ret.ToString();
                        _parser.WriteFile(ParSyncroConfig.ParPath, data);

                    }

                }


                return true;
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
                return false;
            }
        }


        /// <summary>
        /// Returns the value stored in DeleteCloseEv; false when the file cannot be read.
        /// </summary>
        public static bool Read_CloseEvent_Settings()
        {
            try
            {
                if (!File.Exists(TelmeRen.FileName))
                    return false;

                var settings = XDocument.Load(TelmeRen.FileName);
                var config = settings.Element("Configuration");

                // Also false when the element is missing or not a boolean, because the cast throws
                // into the catch.
                var _currentSettings = new Settings
                {
                    DeleteCloseEv = (bool)config.Element("DeleteCloseEv")
                };

                return _currentSettings.DeleteCloseEv;
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
                return false;
            }
        }


        /// <summary>
        /// Reads EnableLog through IniSettingsManager; any exception gives false, and unlike the
        /// other readers it is not logged.
        /// </summary>
        public static bool EnableWriteLog_Setting()
        {
            try
            {

                var pr = new IniSettingsManager();
                IniSettingsManager.ParSyncro _parSyncro = pr.IniReader();
                bool _enableWriteLog = (Convert.ToBoolean(_parSyncro.EnableLog) ==true ? true :false);
                return _enableWriteLog;
            }
            catch (Exception ex)
            {
                return false;
            }


        }


        public static int NumberDayListLog_Setting()
        {
            try
            {

                var pr = new IniSettingsManager();
                IniSettingsManager.ParSyncro _parSyncro = pr.IniReader();
                // Zero or below becomes 7, anything else passes through: 0 or -3 give 7, 10 gives
                // 10. A value outside the Int16 range, such as 40000, throws and gives 1.
                int _numberDayList = (Convert.ToInt16(_parSyncro.AddDayList) <= 0 ? 7 : Convert.ToInt16(_parSyncro.AddDayList));
                return _numberDayList;
            }
            catch (Exception ex)
            {
                return 1;
            }


        }


        /// <summary>
        /// Rewrites TelmeRen.config from scratch with every field, then updates four INI keys. The
        /// two files are written in turn, so a failure between them leaves the XML new and the INI
        /// old.
        /// </summary>
        private static ResultValidation StoreValue(Settings st)
        {
            try
            {
                var xmlWriter = new XmlTextWriter("TelmeRen.config", Encoding.UTF8);

                // true marks the document standalone in the XML declaration.
                xmlWriter.WriteStartDocument(true);
                xmlWriter.Formatting = Formatting.Indented;
                xmlWriter.Indentation = 2;

                xmlWriter.WriteStartElement("Configuration");

                xmlWriter.WriteStartElement("SyncRange");
                xmlWriter.WriteString(st.SyncRange.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SyncEventBack");
                xmlWriter.WriteString(st.SyncEventBack.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SyncEmail");
                xmlWriter.WriteString(st.SyncEmail);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("CategoryName");
                xmlWriter.WriteString(st.EventCategory.CategoryName);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("ColorNumber");
                xmlWriter.WriteString(st.EventCategory.ColorNumber);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("HexValue");
                xmlWriter.WriteString(st.EventCategory.HexValue);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("SyncPopUp");
                xmlWriter.WriteString(st.SyncPopUp.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("DeleteCloseEv");
                xmlWriter.WriteString(st.DeleteCloseEv.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("StopFrom");
                // A null StopFrom or StopTo writes an empty element.
                xmlWriter.WriteString(st.StopFrom.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("StopTo");
                xmlWriter.WriteString(st.StopTo.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("EnableLog");
                xmlWriter.WriteString(st.EnableLog.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("AddDayList");
                xmlWriter.WriteString(st.AddDayList.ToString());
                xmlWriter.WriteEndElement();

                xmlWriter.WriteEndElement();
                xmlWriter.WriteEndDocument();
                xmlWriter.Close();


                //Salvo su Ini

                IniData data = _parser.ReadFile(ParSyncroConfig.ParPath);
                data["PARAMETRI"]["STOP_FROM"] = st.StopFrom.ToString();
                data["PARAMETRI"]["STOP_TO"] = st.StopTo.ToString();

                // Only the first letter is kept: true becomes T and false becomes F.
                data["PARAMETRI"]["ENABLE_LOG"] = st.EnableLog.ToString().Substring(0,1);
                data["PARAMETRI"]["ADDDAY_LIST"] = st.AddDayList.ToString();
                // Other INI keys survive because the file is read, changed and written back whole.
                _parser.WriteFile(ParSyncroConfig.ParPath, data);



                return new ResultValidation { Status = true };
            }
            catch (Exception e)
            {
                Log.Write(e, false);
                return new ResultValidation { Status = false };
            }

        }


        /// <summary>
        /// Builds new dialog settings on every get, with the affirmative and negative buttons
        /// labelled Sì and No.
        /// </summary>
        public static MetroDialogSettings DialogSettings
        {
            get
            {
                var settings = new MetroDialogSettings()
                {
                    AffirmativeButtonText = "Sì",
                    NegativeButtonText = "No"
                };
                return settings;
            }
        }

        /// <summary>
        /// One parser shared by every INI read and write in this class.
        /// </summary>
        static IniParser.FileIniDataParser _parser = new IniParser.FileIniDataParser();

        /// <summary>
        /// Holds the values saved to and loaded from TelmeRen.config; StopFrom and StopTo are null
        /// when no stop time has been set.
        /// </summary>
        public class Settings
        {
            public Category EventCategory { get; set; }
            public Boolean SyncEventBack { get; set; }
            public String SyncEmail { get; set; }
            public int SyncRange { get; set; }
            public Boolean SyncPopUp { get; set; }

            public TimeSpan? StopFrom { get; set; }

            public TimeSpan? StopTo { get; set; }
            public Boolean DeleteCloseEv { get; set; }
            public Boolean EnableLog { get; set; }
            /// <summary>
            /// Day count saved to ADDDAY_LIST; NumberDayListLog_Setting turns values of zero or
            /// below into 7.
            /// </summary>
            public int AddDayList { get; set; }
        }
    }
}
