using System.Xml.Serialization;

namespace PRIMOSync_WebCalendar.DBManager
{
    /// <summary>
    /// Each summary names the local column the property is filled from.
    /// </summary>
    public class Treatments
    {
        /// <summary>
        /// ARTIPART + ARCODICE
        /// </summary>
        public string Code { get; set; }

        /// <summary>
        /// ARDESCRI
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// ARDESCR2
        /// </summary>
        public string Description2 { get; set; }

        /// <summary>
        /// ARPRZVE1
        /// </summary>
        public float Price { get; set; }

        /// <summary>
        /// ARDURAT1
        /// </summary>
        public int Duration { get; set; }

        /// <summary>
        /// ARTIMEOUT
        /// </summary>
        public int WaitTime { get; set; }

        /// <summary>
        /// ARDISLIS
        /// </summary>
        public bool Active { get; set; }

        /// <summary>
        /// if flag NOINMINIMALE doesn't exists = true
        /// </summary>
        public bool VisibleOnWeb { get; set; }


        /// <summary>
        /// Sort order, with no source column named.
        /// </summary>
        public int SortValue { get; set; }

    }


    /// <summary>
    /// Holds only the specialist code linked to a treatment.
    /// </summary>
    public class Treatments_Specialists
    {
        public string CodeSpecialist { get; set; }

    }
}
