/*
 * Plain data holders for company settings, agenda sections and work times, billing history, newly
 * registered contacts and a customer record with AN-prefixed fields. None of the classes has
 * behaviour. Every property is an auto-property and every constructor is empty, so nothing is set
 * beyond CLR defaults: null strings and lists, zero numbers and false flags. Hours, flags and
 * dates are kept as strings, so any parsing is left to the code that reads them.
 */
namespace PRIMOSync_WebCalendar.DBManager
{
    /// <summary>
    /// Every field is a string, including the SMS enable flag, the send hour and the reminder hour.
    /// Callers must parse and validate them, and an unset field is null rather than empty.
    /// </summary>
    public class Company
    {
        public string C_Code { get; set; }
        public string C_Description { get; set; }
        public string C_Address { get; set; }
        public string C_PostalCode { get; set; }
        public string C_Prov { get; set; }
        public string C_City { get; set; }
        public string C_Area { get; set; }
        public string C_Email { get; set; }
        public string C_Telephone { get; set; }
        public string C_SmsEnable { get; set; }
        public string C_SmsUser { get; set; }
        public string C_SmsPsw { get; set; }
        public string C_SmsSender { get; set; }
        public string C_SmsPrefix { get; set; }
        public string C_SmsLenAlias { get; set; }
        public string C_SmsCreditoEstero { get; set; }
        public string C_SmsBirthTxt { get; set; }
        public string C_SmsBirthSendHour { get; set; }
        public string C_SmsBirthDayVerify { get; set; }
        public string C_SmsBirthLastVerify { get; set; }
        public string C_SmsReminder { get; set; }
        public string C_SmsHourReminder { get; set; }

        public Company()
        {
        }
    }

    /// <summary>
    /// ScaleTime is the only numeric field; ViewType, TimeView and ColorView are free strings with
    /// no checking here.
    /// </summary>
    public class SectionCompany
    {
        public string Code { get; set; }
        public string Description { get; set; }
        public int ScaleTime { get; set; }
        public string ViewType { get; set; }
        public string TimeView { get; set; }
        public string ColorView { get; set; }
        public SectionCompany()
        {
        }
    }

    /// <summary>
    /// DayWork starts null because the constructor does not create the list, so code that adds days
    /// must assign a list first.
    /// </summary>
    public class SectionWortime
    {
        public System.Collections.Generic.List<string> DayWork { get; set; }
        public string StartTime { get; set; }
        public string EndTime { get; set; }
        public SectionWortime()
        {
        }
    }

    /// <summary>
    /// Billed and Cashed are single-precision floats, which hold about seven significant digits;
    /// DateBill is a string, not a DateTime.
    /// </summary>
    public class DivisionBillHistory
    {
        public string DateBill { get; set; }
        public float Billed { get; set; }
        public float Cashed { get; set; }
        public DivisionBillHistory()
        {
        }
    }

    /// <summary>
    /// Pairs a REG_ID string with a NEW_ANCODICE code string; both start null.
    /// </summary>
    public class CompanyNewContacts
    {
        public string REG_ID { get; set; }
        public string NEW_ANCODICE { get; set; }
        public CompanyNewContacts()
        {
        }
    }

    /// <summary>
    /// Each AN-prefixed property has a same-named string column in the table built by
    /// CustomDataCustomers.CustomizeColumnsDataTable. WEBCODE_CONTACT and IsNew have no column
    /// there, and IsNew starts false.
    /// </summary>
    public class CustomersOffice
    {
        public string ANDESCRI { get; set; }
        public string ANDESCR2 { get; set; }
        public string ANLOCALI { get; set; }
        public string ANPROVIN { get; set; }
        public string ANTELEFO { get; set; }
        public string AN_EMAIL { get; set; }
        public string ANCODICE { get; set; }
        public string ANINDIRI { get; set; }
        public string AN___CAP { get; set; }
        public string ANTELFAX { get; set; }
        public string ANNUMCEL { get; set; }
        public string ANCODFIS { get; set; }
        public string ANPARIVA { get; set; }
        public string ANCODLIS { get; set; }
        public string ANINDWEB { get; set; }
        public string ANCAUTRA { get; set; }
        public string AN_PORTO { get; set; }
        public string ANSPEDIZ { get; set; }
        public string ANDATNAS { get; set; }
        public string ANFIDCAR { get; set; }
        public string ANDTRIFC { get; set; }
        public string ANDTSCFC { get; set; }
        public string ANPROFES { get; set; }
        public string ANSOCNET { get; set; }
        public string ANORIGIN { get; set; }
        public string ANFLOBSO { get; set; }
        public string ANPERS01 { get; set; }
        public string ANPERS02 { get; set; }
        public string ANPERS03 { get; set; }
        public string ANPERS04 { get; set; }
        public string ANPERS05 { get; set; }
        public string ANPERS06 { get; set; }
        public string ANPERS07 { get; set; }
        public string ANPERS08 { get; set; }
        public string ANPERS09 { get; set; }
        public string ANFATT_A { get; set; }
        public string ANTELEF2 { get; set; }
        public string ANDTSC_A { get; set; }
        public string ANDTSC_B { get; set; }
        public string WEBCODE_CONTACT { get; set; }
        public bool IsNew { get; set; }
        public CustomersOffice()
        {
        }
    }
}
