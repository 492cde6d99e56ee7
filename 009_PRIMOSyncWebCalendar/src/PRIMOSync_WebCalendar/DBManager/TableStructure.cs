/*
 * Groups plain record types nested in one container class, each carrying a table key and a WSDT
 * string, most with a token or action field as well. They hold no logic and only carry values. The
 * parser's update and insert lists are typed by these nested classes.
 */
using System;
using System.Xml.Serialization;


namespace PRIMOSync_WebCalendar.DBManager
{
    public class TableStructure
    {
        #region OPERATORI

        public class objOPERATORI
        {
            public int OPCODICE { get; set; }
            public string WSDT { get; set; }
            public string OP_TOKEN { get; set; }
        }

        #endregion

        #region RISORSE

        public class objRISORSE
        {
            public int RSCODICE { get; set; }
            public string WSDT { get; set; }
            public string RS_TOKEN { get; set; }
        }

        #endregion

        #region PLANNING

        /// <summary>
        /// Unlike the operator and resource records, the planning key is text, and there is no
        /// token field.
        /// </summary>
        public class objPLANNING
        {
            public string PLCODICE { get; set; }
            public string WSDT { get; set; }
        }

        #endregion

        #region TRATTAMENTI

        /// <summary>
        /// The key is split across two text fields, ARTIPART and ARCODICE.
        /// </summary>
        public class objTRATTAMENTI
        {
            public string ARTIPART { get; set; }
            public string ARCODICE { get; set; }
            public string WSDT { get; set; }
            public string TR_TOKEN { get; set; }
        }

        #endregion

        #region CLIENTI

        /// <summary>
        /// Client and contact records carry an Action string beside the key.
        /// </summary>
        public class objCLIENTI
        {
            public string ANCODICE { get; set; }
            public string WSDT { get; set; }
            public string TOKEN { get; set; }
            public string INSTALLATIONTOKEN { get; set; }
            public string SUPERUSER { get; set; }
            public string PSW_SUPERUSR { get; set; }
            public string ANWMACHINE { get; set; }
            public string Action { get; set; }
        }

        #endregion

        #region CONTACTS

        public class objCONTACTS
        {
            public string ANCODICE { get; set; }
            public string WEBCODE { get; set; }
            public string WSDT { get; set; }
            public string Action { get; set; }
        }

        #endregion

        #region EVENTI - TABELLA STAGING

        public class objEVENTI
        {
            public int EventID { get; set; }
            public int EvRow_ID { get; set; }
            /// <summary>
            /// Nullable, so an event row can have no value here, while EventID and EvRow_ID default
            /// to 0 when unset.
            /// </summary>
            public int? W_EVENTID { get; set; }
            public string WSDT { get; set; }
            /// <summary>
            /// Defaults to false when not set.
            /// </summary>
            public bool DeletedTable { get; set; }
        }
        #endregion
    }
}
