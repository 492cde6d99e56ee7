/*
 * Static helpers for machine identification and file handling. They list MAC and non-loopback IP
 * addresses, rewrite the case of a file's text, and read a version string from a file or from this
 * assembly. The methods share no state. ConvertFileInUpperCase logs its errors and rethrows them,
 * while the other methods let exceptions propagate.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Reflection;

namespace ConnectorFE.Utils.Lib
{
    public class UtilityFunc
    {
        #region PUBLIC METHODS

        /// <summary>
        /// Ottieni tutti gli indirizzi Mac del pc
        /// </summary>
        public static List<string> GetMACAddress()
        {
            NetworkInterface[] nic = NetworkInterface.GetAllNetworkInterfaces();
            List<string> lsiNAT = new List<string>();

            for (int i = 0; i < nic.Length; i++)
            {
                IPInterfaceProperties results = nic[i].GetIPProperties();

                // Interfaces with no hardware address, such as loopback, give an empty string and
                // are skipped. Other addresses appear as uppercase hex with no separators, such as
                // 001A2B3C4D5E.
                if (nic[i].GetPhysicalAddress().ToString() != string.Empty)
                    lsiNAT.Add(nic[i].GetPhysicalAddress().ToString());
            }

            return lsiNAT.ToList();
        }

        /// <summary>
        /// Ottieni tutti gli indirizzi IP
        /// </summary>
        public static IEnumerable<IPAddress> GetIpAddress()
        {
            string hostName = Dns.GetHostName();

            // Resolves this machine's own host name, so both IPv4 and IPv6 addresses can come
            // back; only loopback addresses are removed.
            return Dns.GetHostEntry(hostName).AddressList.Where(ip => !IPAddress.IsLoopback(ip)).ToList();
        }

        public static void ConvertFileInUpperCase(string pFileName)
        {
            try
            {
                if (File.Exists(pFileName))
                {
                    string fileContents = File.ReadAllText(pFileName);
                    Log.Write(null, false, false, "File.ReadAllText(pFileName) " + pFileName, "ConvertFileInUpperCase-log");
                    // Only the exact text [Azienda] changes; other case forms and the rest of the
                    // file stay as they are.
                    fileContents = fileContents.Replace("[Azienda]", "[AZIENDA]");
                    Log.Write(null, false, false, "File.WriteAllText(pFileName) 1 "+ fileContents, "ConvertFileInUpperCase-log");
                    File.WriteAllText(pFileName, fileContents);
                    Log.Write(null, false, false, "File.WriteAllText(pFileName) 2 " + fileContents, "ConvertFileInUpperCase-log");
                }
            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (ConvertFileInUpperCase Proc.) - Lettura configurazione Primo", "ERRORE");
                throw;
            }
        }

        public static void ConvertFileInLowerCase(string pFileName)
        {
            if (File.Exists(pFileName))
            {
                string fileContents = File.ReadAllText(pFileName);
                // Lowercases the whole file, values included, not only section names.
                fileContents = fileContents.ToLower().ToString();
                File.WriteAllText(pFileName, fileContents);

            }
        }
        
        public static string GetFileExeVersion(string pPathFileName, bool pPrimoExe)
        {
            string vRetVal = string.Empty;

            if (pPrimoExe)
            {
                // Reads the version resource of the given file; pPathFileName is used only on this
                // branch.
                vRetVal = FileVersionInfo.GetVersionInfo(pPathFileName).FileVersion;
            }
            else
            {
                AssemblyName executingAssembly = new AssemblyName(System.Reflection.Assembly.GetExecutingAssembly().FullName);
                vRetVal = executingAssembly.Version.ToString();
            }

            return vRetVal;
        }

        #endregion
    }
}
