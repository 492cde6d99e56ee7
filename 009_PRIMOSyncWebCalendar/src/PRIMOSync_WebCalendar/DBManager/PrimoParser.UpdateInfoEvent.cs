/*
 * Builds an indented JSON object string from paired label and value lists, and holds the parser's
 * sync state. That state includes error and request-access text, a timestamp taken when the
 * instance is created, and per-table lists of records to update or insert. It also includes data
 * managers, database file names, company data and timer counters, which are static and shared by
 * every PrimoParser instance. The JSON method writes through a JsonTextWriter straight into a
 * StringBuilder and returns the builder's text once the object is closed.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {

        /// <summary>
        /// Writes one property per label, named pLabel[i] with value pInfo[i], so pInfo needs at
        /// least as many items as pLabel; extra values are ignored and an empty label list gives an
        /// empty object. Example: labels A, B with values 1, 2 give an object where A is "1" and B
        /// is "2", one property per line.
        /// </summary>
        public string UpdateInfoEvent_ToJSON(List<string> pInfo, List<string> pLabel)
        {


            StringBuilder sb = new StringBuilder();
            JsonWriter UpdateEvInfo = new JsonTextWriter(new System.IO.StringWriter(sb));
            UpdateEvInfo.Formatting = Newtonsoft.Json.Formatting.Indented;

            UpdateEvInfo.WriteStartObject();

            for (int i = 0; i < pLabel.Count; i++)
            {
                UpdateEvInfo.WritePropertyName(pLabel[i]);
                UpdateEvInfo.WriteValue(pInfo[i]);
            }

            // The closing brace is written only by this call, so reading sb before it would return
            // an unfinished object.
            UpdateEvInfo.WriteEndObject();
            return sb.ToString();
        }


        public string ConnectToServerError = "";
        public string NextRequestAccess = "";
        /// <summary>
        /// Set once when the instance is created, from the local clock, as year-month-day followed
        /// by 24-hour time to the second.
        /// </summary>
        string LastSyncroDatetime = string.Format("{0:yyyy-MM-dd HH:mm:ss}", DateTime.Now);


        /// <summary>
        /// These lists belong to each instance and start empty; the contacts list is named for
        /// insertion rather than update.
        /// </summary>
        public List<TableStructure.objOPERATORI> listOperatoriTOUpdate = new List<TableStructure.objOPERATORI>();
        public List<TableStructure.objRISORSE> listRisorseTOUpdate = new List<TableStructure.objRISORSE>();
        public List<TableStructure.objCLIENTI> listClientiTOUpdate = new List<TableStructure.objCLIENTI>();
        public List<TableStructure.objTRATTAMENTI> listTrattamentiTOUpdate = new List<TableStructure.objTRATTAMENTI>();
        public List<TableStructure.objEVENTI> listEventiTOUpdate = new List<TableStructure.objEVENTI>();
        public List<TableStructure.objPLANNING> listPlanningTOUpdate = new List<TableStructure.objPLANNING>(); //SEZIONE AGENDA
        public List<TableStructure.objCONTACTS> listContactTOInsert = new List<TableStructure.objCONTACTS>();
        /// <summary>
        /// Static, so every PrimoParser instance uses the same two data managers.
        /// </summary>
        private static WDataManager accessoDatabase = new WDataManager();
        private static NetDataManager accessoWeb = new NetDataManager();

        /// <summary>
        /// Static strings start empty and are shared by all instances.
        /// </summary>
        private static String nomeFileDatabaseLocale = "";
        public static String nomeFileDatabaseTemp = "";
        private static String lastAzienda = "";
        private static String LastCalendarSyncro = "";

        public static PRIMOGetWeb.DBManager.Azienda DatiAzienda = new PRIMOGetWeb.DBManager.Azienda();
        public static string TypeDB = "";
        public static string MOD_OFFICE = "";
        public static string MOD_DEMO = "";
        private static List<string> _resAPI = new List<string>();
        /// <summary>
        /// Kept as text, starting at "0".
        /// </summary>
        private static string IDDIVISIONE = "0";


        #region FUNCTIONS

        /// <summary>
        /// With Newtonsoft.Json, only ValueProperty is serialized, under that same name; JsonIgnore
        /// keeps LabelProperty on the object for code but out of the JSON.
        /// </summary>
        public class ExtraProperty
        {
            [JsonIgnore]
            public string LabelProperty { get; set; }

            [JsonProperty("ValueProperty")]
            public string ValueProperty { get; set; }
        }



        /// <summary>
        /// Static counters start at zero and are shared by all instances.
        /// </summary>
        public static int TimerSyncro = 0;
        public static int TimerSyncroEvents = 0;
        // The different numeric types, for comparison below.
        private static Type[] numeric = new Type[]{
            typeof(byte),
            typeof(decimal),
            typeof(double),
            typeof(short),
            typeof(int),
            typeof(sbyte),
            typeof(float),
            typeof(ushort),
            typeof(uint),
            typeof(ulong)
        };

        #endregion
    }
}
