/*
 * Carries one calendar event row: event-level and row-level IDs and time ranges, the operator,
 * resource and section it uses, the customer and treatment booked, and its state and note. The
 * class has no logic; unset DateTime fields hold DateTime.MinValue and unset strings are null.
 */
namespace PRIMOSync_WebCalendar.DBManager
{
    public class EventsCalendar
    {
        public long EventID_Mast { get; set; }
        public long EventID { get; set; }
        public long Server_EventID { get; set; }
        public System.DateTime StartDateTime { get; set; }
        public System.DateTime EndDateTime { get; set; }
        /// <summary>
        /// Row times are stored apart from the event times, and nothing here keeps them inside the
        /// event range.
        /// </summary>
        public System.DateTime Row_StartDateTime { get; set; }
        public System.DateTime Row_EndDateTime { get; set; }
        public string DescriptionEvent { get; set; }
        public int RowEvent { get; set; }
        public int Operator_Code { get; set; }
        public int Resourse_Code { get; set; }
        public string Section_Code { get; set; }
        public string Customer_Type { get; set; } //Single, Subscription, Prepaid
        public string Customer_Code { get; set; }
        public string RowType { get; set; } //Service, Item, PrimoService
        public string Treatment_Code { get; set; }
        public int Treatment_Qty { get; set; }
        public int Treatment_Duration { get; set; }
        public int Treatment_RowID { get; set; }
        public string State { get; set; }
        public string EventNote { get; set; }

    }
}
