using TelmeRen.Utils.Lib;
using System;
using System.Data.SqlClient;
using System.Data.SQLite;
using System.IO;
using System.Windows.Forms;
using TelmeRen.Parse;

namespace TelmeRen.Parser
{
    /// <summary>
    /// Parsing db di primo
    /// </summary>
   class CyvevioDB:CyvevioParser
    {

        /// <summary>
        /// Set by Start; empty until it has run.
        /// </summary>
        public static string myParGenConfig = "";
        public static string MainPathApp = "";
        public static string MainPathExe = "";

        /// <summary>
        /// Metodo di avvio del parsing del DB
        /// </summary>
        /// <remarks>Effettua il parssing del DB di primo dentista.
        /// Utilizza il file di configurazione del database Primo(ParGen.cnf) e l'eseguibile dell'applicativo Primo.</remarks>
        /// <returns><code>true</code> se il parsing di tutte le tabella desiderate avviene senza errori.
        /// <code>false</code> se il parsing di almeno una tabella fallisce.
        /// </returns>
        public static bool Start()
        {

            try
            {
                var pCurrentPath = Application.ExecutablePath;
                var cCurrentPath = new FileInfo(Application.ExecutablePath).DirectoryName;

                var cParentPath = Directory.GetParent(cCurrentPath);

                // Provisional value, always overwritten by one of the branches below.
                myParGenConfig = Convert.ToString(Directory.GetParent(Application.StartupPath));
                // The main application folder is taken as two levels above this executable's
                // folder.
                MainPathApp = Convert.ToString(cParentPath.Parent.FullName);
                pCurrentPath = Convert.ToString(cParentPath.Parent.FullName) + "\\Primo.exe";
                MainPathExe = pCurrentPath;

                // A ParGen.cnf beside this executable takes priority over the one in the main
                // application folder.
                if (File.Exists(Convert.ToString(Application.StartupPath + "\\ParGen.cnf")))
                {
                    myParGenConfig = Convert.ToString(Application.StartupPath + "\\ParGen.cnf");
                }
                else
                {
                    myParGenConfig = Convert.ToString(cParentPath.Parent.FullName) + "\\ParGen.cnf";
                }

                // Parsing runs only when Primo.exe exists in the main folder; the configuration
                // file's presence is not checked.
                if (File.Exists(pCurrentPath))
                {
                    return ParseDB();
                }
                else
                {
                    Log.Write("Primo.exe non presente!", false);
                    return false;
                }
            }
            catch (Exception ex)
            {

                // Any exception, including path errors near a drive root where Parent is null, is
                // logged and reported as false.
                Log.Write(ex,false);
                return false;
            }

        }
    }
}
