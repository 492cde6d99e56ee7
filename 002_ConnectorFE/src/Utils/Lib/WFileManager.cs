/*
 * Writes a JSON string to a new file in an ExportFile folder under the working directory, with an
 * IN_j_ prefix for imports and jex_ otherwise. The timestamp in the name is set once, when the
 * class is first used, so all files in one run share it. Errors are printed to the console and
 * rethrown.
 */
#region Namespaces

using System;
using System.IO;

#endregion

namespace ConnectorFE.Utils.Lib
{
    public class WFileManager
    {
        #region Constant & Declarations

        private static string _pathJsonFile = Environment.CurrentDirectory + @"\ExportFile";
        private static string _JsonFileName = _pathJsonFile + @"\jex_";

        /// <summary>
        /// The parts are not zero-padded: 9 minutes and 5 seconds give .9.5 before .json.
        /// </summary>
        private static string _JsonSuffixDate = Convert.ToString(DateTime.Today.Year) + "." + Convert.ToString(DateTime.Today.Month) + "." + Convert.ToString(DateTime.Today.Day) + "h" + "_" + Convert.ToString(DateTime.Now.Hour) + "." + Convert.ToString(DateTime.Now.Minute) + "." + Convert.ToString(DateTime.Now.Second) + ".json";
        private static string _JsonFileNameImportPassive = _pathJsonFile + @"\IN_j_";

        #endregion


        #region Public Methods

        public static void SaveJsonFile(string pStrJson, string pSuffixFileName, bool pIsImport)
        {
            string vFileName = "";

            // Example: an import with suffix X gives ExportFile\IN_j_X. followed by the timestamp.
            if ((pIsImport))
                vFileName = _JsonFileNameImportPassive + pSuffixFileName + "." + _JsonSuffixDate;
            else
                vFileName = _JsonFileName + pSuffixFileName + "." + _JsonSuffixDate;


            try
            {

                Log.Write(null, false, false, " START - Save JSON File - [  ]", "< JSON >");

                if (!Directory.Exists(_pathJsonFile))
                {
                    Directory.CreateDirectory("ExportFile");
                }

                // Deleting first means a second save with the same suffix in one run replaces the
                // earlier file.
                if (File.Exists(vFileName))
                {
                    File.Delete(vFileName);
                }

                if (!File.Exists(vFileName))
                {

                    StreamWriter sw = new StreamWriter(File.Create(vFileName));
                    sw.WriteLine(pStrJson);
                    sw.Dispose();

                }


                Log.Write(null, false, false, " END - Save JSON File - [  ]", "< JSON >");
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                throw;
            }
        }




        #endregion
    }
}
