/*
 * Two plain entity classes with auto-properties and no behavior: Azienda holds one record of text
 * fields plus two short-typed fields, and MacchinaPC_Azienda collects the host's network addresses
 * and two version strings. Values are neither validated nor defaulted, so strings start as null
 * and shorts start at 0.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace PRIMOGetWeb.DBManager
{
    /// <summary>
    /// Entinty Azienda
    /// </summary>
    public class Azienda
    {
        public string IDAzienda { get; set; }
        public string AZWToken { get; set; }
        public string AZWMachine { get; set; }
        public string AZWSUsr { get; set; }
        public string AZWUPS { get; set; }
        public string MsgToPrimo { get; set; }
        public short AZHideEvents { get; set; }
        public string AZRAGAZI { get; set; }
        public string AZINDAZI { get; set; }
        public string AZLOCAZI { get; set; }
        public string AZCAPAZI { get; set; }
        public string AZPROAZI { get; set; }
        public string AZPIVAZI { get; set; }
        public string AZCODFISAZI { get; set; }
        public string AZTELEFO { get; set; }
        public string AZTELFAX { get; set; }
        public string AZINDWEB { get; set; }
        public string AZ_EMAIL { get; set; }
        public string AZRIFERI { get; set; }
        public string AZTIPATT { get; set; }
        /// <summary>
        /// DB Version
        /// </summary>
        public string AZVERDB { get; set; }

        /// <summary>
        /// Disattivate the sync box web
        /// </summary>
        public string AZSYNCROWEB { get; set; }

        /// <summary>
        /// Active/Diactivate this pc by sync woco APP
        /// </summary>
        public string AZSYNCROAPP { get; set; }

        public short AZLENCOD { get; set; }
    }

    /// <summary>
    /// Entinty common MacAddres and IPSocket
    /// </summary>
    public class MacchinaPC_Azienda
    {
        /// <summary>
        /// These are lists because one machine can report several addresses. Each stays null until
        /// it is assigned.
        /// </summary>
        public List<string> PC_MacAddress { get; set; }

        public List<string> PC_IPv6 { get; set; }

        public List<string> PC_IPv4 { get; set; }

        /// <summary>
        /// Version strings are free text, and this class enforces no format on them.
        /// </summary>
        public string PCPrimoExe_Version { get; set; }

        public string PCExe_Version { get; set; }

    }


}
