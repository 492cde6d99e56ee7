/*
 * Finds the configuration file and the main executable relative to the running program, then hands
 * off to the inherited ParseDB. The paths are stored in static fields, so every PrimoDB instance
 * and any code reading these statics sees the values from the latest Start call.
 */
using System;
using System.Windows.Forms;
using System.IO;
using PRIMOSync_WebCalendar.Utils.Lib;
using System.Security.Cryptography;
using System.Runtime.Serialization.Json;
using System.Net.NetworkInformation;
using Newtonsoft.Json;
using System.Security.Cryptography.X509Certificates;

namespace PRIMOSync_WebCalendar.DBManager
{
    class PrimoDB : PrimoParser
    {
        #region VARIABLE AND PROPERTIES

        /// <summary>
        /// Static and overwritten by every Start call. Readers should call Start first.
        /// </summary>
        public static string myParGenConfig = "";
        public static string OnlyRootParGen = "";
        public static string MainPathApp = "";
        public static string MainPathExe = "";
        public static byte TentativiConnessione = 1;


        #endregion

        public bool Start()
        {
            try
            {

                string _FullPathFile = Application.ExecutablePath;

                // Working Folder is ...
                DirectoryInfo _workingDirectory = Directory.GetParent(new FileInfo(Application.ExecutablePath).DirectoryName);


                // Get Root of ParGen "ParGen.cnf" (CURRENT / PRIMO.EXE )
                // 1) Start
                myParGenConfig = Convert.ToString(Directory.GetParent(Application.StartupPath));

                // For an executable in C:\X\Y\Sync, _workingDirectory is C:\X\Y and its Parent is
                // C:\X. This gives MainPathApp = C:\X and MainPathExe = C:\X\Primo.exe.
                MainPathApp = Convert.ToString(_workingDirectory.Parent.FullName);
                string _myExe = Convert.ToString(_workingDirectory.Parent.FullName) + @"\" + "Primo.exe";
                MainPathExe = _myExe;

                // A ParGen.cnf next to the running executable takes precedence. Otherwise the path
                // points to the Primo.exe folder without checking that the file is there, and
                // ParseDB has to cope if it is missing.
                if (File.Exists(Convert.ToString(Application.StartupPath) + @"\" + "ParGen.cnf"))
                {
                    // The config is CURRENT EXE position
                    myParGenConfig = Convert.ToString(Application.StartupPath) + @"\" + "ParGen.cnf";
                    OnlyRootParGen = Convert.ToString(Application.StartupPath);
                }
                else
                {

                    // The config is into PRIMO.EXE Root
                    myParGenConfig = Convert.ToString(_workingDirectory.Parent.FullName) + @"\" + "ParGen.cnf";
                    OnlyRootParGen = Convert.ToString(_workingDirectory.Parent.FullName);
                }

                if (File.Exists(_myExe))
                {
                    // ParseDB runs only when Primo.exe exists, and its result becomes the result
                    // of Start.
                    return ParseDB();
                }
                else
                {
                    // Exit !!! NO Primo.EXE !!!
                    Log.Write("Primo.exe non presente!", false);

                    return false;
                }


            }
            catch (Exception ex)
            {
                // Any failure while resolving paths, including a null Parent when the folder is
                // too close to the drive root, is logged and reported as false instead of being
                // thrown.
                Log.Write(ex, false, true, "ERRORE: (Start Proc.) - Lettura file configurazione", "ERRORE");
                return false;

            }
        }
    }
}
