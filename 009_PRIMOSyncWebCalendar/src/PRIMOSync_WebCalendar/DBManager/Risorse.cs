/*
 * Plain data shapes for a resource (code, description, color, active flag, sort order) and for a
 * section code, with no logic.
 */
using System.Xml.Serialization;

namespace PRIMOSync_WebCalendar.DBManager
{
    public class Risorse
    {

        public int Code { get; set; }

        public string Description { get; set; }

        public string Color { get; set; }

        public bool Active { get; set; }

        public int SortValue { get; set; }

    }


    public class RisorseSection
    {
        public string Section_Code { get; set; }
    }
}
