/*
 * Saves a JSON string as a file under ExportFile in the current directory, named jex_ plus a
 * suffix and a timestamp. It logs the start and end of each save through Log.Write.
 */
using Newtonsoft.Json;
using System;
using System.IO;
using System.Net.Http;
using System.Security.Cryptography;

namespace PRIMOSync_WebCalendar.Utils.Lib
{
    public class WFileManager
    {

        private static string _pathJsonFile = Environment.CurrentDirectory + "\\ExportFile";
        private static string _JsonFileName = _pathJsonFile + '\\' + "jex_";
        /// <summary>
        /// Computed once when the class is first used, so every save in a run shares this
        /// timestamp, and a second save with the same suffix replaces the first.
        /// </summary>
        private static string _JsonSuffixDate = Convert.ToString(DateTime.Today.Year) + '.' + Convert.ToString(DateTime.Today.Month) + '.' +
                                  Convert.ToString(DateTime.Today.Day) + "h_" + Convert.ToString(DateTime.Now.Hour) + '.' +
                                  Convert.ToString(DateTime.Now.Minute) + '.' + Convert.ToString(DateTime.Now.Second) + ".json";


        public static void SaveJsonFile(string pStrJson, string pSuffixFileName)
        {
            string lFullPathJsonName = _JsonFileName + pSuffixFileName + "." + _JsonSuffixDate;

            try
            {
                Log.Write(null, false, false, " START - Save JSON File - [  ]", "< JSON >");

                if (!Directory.Exists(_pathJsonFile))
                {
                    Directory.CreateDirectory("ExportFile");
                }

                if (File.Exists(lFullPathJsonName))
                {
                    File.Delete(lFullPathJsonName);
                }

                if (!File.Exists(lFullPathJsonName))
                {
                    StreamWriter logWrter = new StreamWriter(File.Create(lFullPathJsonName));
                    logWrter.WriteLine(pStrJson);
                    logWrter.Dispose();
                }

                Log.Write(null, false, false, " END - Save JSON File - [  ]", "< JSON >");
            }
            catch (Exception e)
            {
                // Errors are printed and rethrown, so the END log line is written only when the
                // save succeeds.
                Console.WriteLine(e.Message);
                throw;
            }
        }

    }
}
