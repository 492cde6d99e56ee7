/*
 * Static helpers for the desktop program: checks for running processes, shortening text, asking
 * Windows whether an internet connection is present, forcing a WPF element to redraw, and building
 * a database connection string from a settings file. Methods that catch exceptions log them
 * through PTLogSupp and then throw them again, so callers still see every failure.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Forms;
using System.IO;
using BralaVel.Utility;
namespace BralaVel.Support
{
    public static class CPTSupport
    {    
        /// <summary>
        /// This is a no-op that Refresh queues so that the dispatcher has something to run.
        /// </summary>
        private static Action EmptyDelegate = delegate() { };
        
        [DllImportAttribute("wininet.dll")]
        private extern static bool InternetGetConnectedState(out int Description, int ReservedValue);
        public static bool IsProcessOpen(string name)
        {
            Process[] runnigprocess = Process.GetProcesses();
           foreach (Process process in runnigprocess)
            {
                    // The match is exact and case-sensitive against ProcessName, which has no
                    // ".exe" on the end.
                    if (process.ProcessName.Equals(name))
                {
                    return true;
                }
            }
            return false;
        }
     
       

        public static bool IsPrimoWorking()
        {
            try
            {
                if (CPTSupport.IsProcessOpen("Primo"))
                    return true;

                return false;
            }
            catch (Exception exp)
            {
                PTLogSupp.WriteLogException(exp);
                throw exp;
            }
        }

        public static string ResizeString(string csValue, int nLenght)
        {
            try
            {
                // For example, ("abcdef", 3) gives "abc...", so a shortened result is nLenght + 3
                // characters long. A null csValue throws here, and the error is logged and
                // rethrown.
                if (csValue.Length > nLenght)
                {
                    csValue = csValue.Remove(nLenght) + "...";
                }
                return csValue;
            }
            catch (Exception exp)
            {
                PTLogSupp.WriteLogException(exp);
                throw exp;
            }
        }

        public static bool IsConnectedToInternet()
        {
        int Desc;
        // This uses the wininet call; only its true/false result is kept, and the flags in Desc
        // are ignored.
        return InternetGetConnectedState(out Desc,0);
      
        }


        public static void Refresh(this UIElement uiElement)
        {
            // Invoke waits until the no-op has run at Render priority. Work already queued at that
            // priority or higher, including layout and rendering, runs before the method returns.
            uiElement.Dispatcher.Invoke(DispatcherPriority.Render, EmptyDelegate);
        }       

        public static bool GetConnString(ref string csConnString, ref string csDBType)
        {

            try
            {
                 string csCurrDirProgram = AppDomain.CurrentDomain.BaseDirectory;
                 // BaseDirectory ends with a separator, so the last character is cut off before
                 // climbing. For example, C:\A\B\C\ becomes C:\A\B\C, then C:\A\B, then C:\A, and
                 // the file read is C:\A\ParGen.cnf.
                 DirectoryInfo dirPadre = new DirectoryInfo(csCurrDirProgram.Remove(csCurrDirProgram.Length - 1, 1));
                 dirPadre = Directory.GetParent(dirPadre.FullName);
                 dirPadre = Directory.GetParent(dirPadre.FullName);
                 csCurrDirProgram = dirPadre.FullName + "\\ParGen.cnf";
                if (File.Exists(csCurrDirProgram) == false)
                    return false;

                IniFile ini = new IniFile( csCurrDirProgram);
                string csType = ini.IniReadValue("CONN_SQL", "TYPE");
                string csDbNameServer = string.Empty;
                string csNameDB = string.Empty;
                string csPasswordSA = string.Empty;
                // TYPE "1" means SQL Server with the sa login. Any other value, including an empty
                // one, is taken as a Jet/Access file path read from PATH_DB.
                if (csType == "1")
                {
                    csDbNameServer = (string)ini.IniReadValue("CONN_SQL", "NAME_SERVER");
                    csNameDB = (string)ini.IniReadValue("CONN_SQL", "NAME_DB_GEN");
                    csPasswordSA = (string)ini.IniReadValue("CONN_SQL", "PASSWORD_SA");
                    csConnString = "Data Source=" + csDbNameServer + ";Initial Catalog=" + csNameDB + ";User ID=sa;Password=" + csPasswordSA + ";Integrated Security=false;Persist Security Info=False;";
                    Debug.Assert(!string.IsNullOrEmpty(csConnString));
                }
                else
                {
                    csConnString = (string)ini.IniReadValue("CONN_SQL", "PATH_DB");

                    Debug.Assert(!string.IsNullOrEmpty(csConnString));

                    csConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + csConnString + ";Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;";
                }
                // The raw TYPE text is returned, so callers compare it with "1" in the same way.
                csDBType = csType;
                return true;
                 
            }
            catch (Exception ex)
            {
                 PTLogSupp.WriteLogException(ex);
                 throw ex;
            }
        }



    }
}
