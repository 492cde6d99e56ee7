/*
 * Carries one JSON string per entity property and a JsonData list. The list starts empty so
 * callers can add to it without a null check. The class has no behavior.
 */
using System.Collections.Generic;
using PRIMOSync_WebCalendar.Utils.Lib;
using System.Data.SqlClient;


namespace PRIMOSync_WebCalendar.DBManager
{
   public class ObjectJson
    {

        public string Operatori_Json { get; set; }
 
        public string Risorse_JSon { get; set; }
        

        public string Trattamenti_Json { get; set; }
        

        public string Clienti_Json { get; set; }
        
        public string Eventi_Json { get; set; }

        public List<string> JsonData = new List<string>();
     
        
    }

   


}
