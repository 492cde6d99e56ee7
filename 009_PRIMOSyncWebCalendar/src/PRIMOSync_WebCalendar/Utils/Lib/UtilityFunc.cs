/*
 * Static helpers with no shared state. They turn a packed colour integer into an RRGGBB hex
 * string, list MAC and non-loopback IP addresses of this machine, and rewrite a text file in
 * place. They also report a file or assembly version and map a code to a product-line label.
 */
using System;
using System.Net;
using System.Net.NetworkInformation;
using System.Linq;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.IO;
using System.Diagnostics;
using Newtonsoft.Json;
using System.Data;
using System.Net.Http;

namespace PRIMOSync_WebCalendar.Utils.Lib
{
    public class UtilityFunc
    {
        /// <summary>
        /// Reads red from the low byte, green from the next and blue from the third, dropping
        /// higher bits. Each channel is hex-formatted and padded to two digits, so 0x123456 gives
        /// "563412" and 255 gives "FF0000".
        /// </summary>
        public static string ConvertColorToHEX(int pRGBColor)
        {
            string strReturnValue = string.Empty;

            var c = Color.FromArgb(pRGBColor & 0xff, (pRGBColor >> 8) & 0xff, (pRGBColor >> 16) & 0xff);

            var hexRed = string.Format("{0:X}", c.R);
            hexRed = hexRed.Length == 1 ? "0" + hexRed : hexRed;
            var hexGreen = string.Format("{0:X}", c.G);
            hexGreen = hexGreen.Length == 1 ? "0" + hexGreen : hexGreen;
            var hexBlue = string.Format("{0:X}", c.B);
            hexBlue = hexBlue.Length == 1 ? "0" + hexBlue : hexBlue;


            var hex = hexRed + hexGreen + hexBlue;

            return hex;
        }


        /// <summary>
        /// Collects each interface's physical address as a hex string, skipping interfaces whose
        /// address text is empty.
        /// </summary>
        public static List<string> GetMACAddress()
        {
            NetworkInterface[] nics = NetworkInterface.GetAllNetworkInterfaces();

            List<string> lMACNetwork = new List<string>();

            foreach (NetworkInterface netInterface in nics)
            {
                IPInterfaceProperties ipProps = netInterface.GetIPProperties();

                if (netInterface.GetPhysicalAddress().ToString() != String.Empty)
                {
                    lMACNetwork.Add(netInterface.GetPhysicalAddress().ToString());
                }
            }

            return lMACNetwork.ToList();
        }

        public static IEnumerable<IPAddress> GetIpAddress()
        {
            var host = Dns.GetHostEntry(Dns.GetHostName());
            // Keeps every resolved address of the local host name except loopback, IPv4 and IPv6
            // alike; a DNS failure throws to the caller.
            return host.AddressList.Where(ip => !IPAddress.IsLoopback(ip)).ToList();
        }

        /// <summary>
        /// Only replaces the exact token [Azienda] with [AZIENDA] and leaves the rest of the text
        /// as it is; a missing file is left alone.
        /// </summary>
        public static void ConvertFileInUpperCase(string pFileName)
        {

            if (File.Exists(pFileName))
            {
                string text = File.ReadAllText(pFileName);
                text = text.Replace("[Azienda]", "[AZIENDA]");
                File.WriteAllText(pFileName, text);
            }
        }

        /// <summary>
        /// Lower-cases the whole file using the current culture's rules; does nothing when the file
        /// is missing.
        /// </summary>
        public static void ConvertFileInLowerCase(string pFileName)
        {

            if (File.Exists(pFileName))
            {
                string text = File.ReadAllText(pFileName);
                text = text.ToLower().ToString();
                File.WriteAllText(pFileName, text);
            }
        }


        /// <summary>
        /// With pPrimoExe true it reads the FileVersion resource of the given file, which is null
        /// when the file has none. With false the path is ignored and this assembly's version is
        /// returned.
        /// </summary>
        public static string GetFileExeVersion(string pPathFileName, bool pPrimoExe)
        {
            string lSTRFileVersion = string.Empty;
            if (pPrimoExe)
            {
                lSTRFileVersion = FileVersionInfo.GetVersionInfo(pPathFileName).FileVersion;
            }
            else
            {
                var lfileName = new AssemblyName(Assembly.GetExecutingAssembly().FullName);
                lSTRFileVersion = lfileName.Version.ToString();
            }

            return lSTRFileVersion;
        }

        /// <summary>
        /// Matches exactly and case-sensitively against five codes; any other value, including an
        /// empty string, gives ALTRO. A null code throws because Length is read first.
        /// </summary>
        public static string GetVersionSoftwareCompany(string pCodListino)
        {
            string lSoftwareVersion = "";

            if (pCodListino.Length > 0)
            {
                if (pCodListino == "PRMDR")
                {
                    lSoftwareVersion = "Primo-Doctor";
                }
                else if (pCodListino == "PRMBW")
                {
                    lSoftwareVersion = "Primo-Beauty-Wellness";
                }
                else if (pCodListino == "PRMFD")
                {
                    lSoftwareVersion = "Primo-Food";
                }
                else if (pCodListino == "PRMHA")
                {
                    lSoftwareVersion = "Primo-Hair";
                }
                else if (pCodListino == "PRMPS")
                {
                    lSoftwareVersion = "Primo-POS";
                }
                else
                {
                    lSoftwareVersion = "ALTRO";
                };
            }
            else
            {
                lSoftwareVersion = "ALTRO";
            }
            return lSoftwareVersion;
        }


    }

}
