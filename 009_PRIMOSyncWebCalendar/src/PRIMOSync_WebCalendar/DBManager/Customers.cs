/*
 * Describes customer data in two shapes: a column-only DataTable whose names match the AN-prefixed
 * fields of CustomersOffice, and object models for a customer with telephone, fidelity and
 * subscription details. It also models the list of customers arriving from the web. The classes
 * carry no logic; CustomizeColumnsDataTable is the only method, and it builds an empty table
 * schema on every call. Web customers come in a CustomersNew_List, where each Customers_NewFromWeb
 * joins an IdmUserId to an Info block of personal data.
 */
using System.Collections.Generic;

namespace PRIMOSync_WebCalendar.DBManager
{
    public static class CustomDataCustomers
    {
        /// <summary>
        /// Builds a new DataTable with 39 string columns and no rows or key on each call, so one
        /// caller can fill or change it without affecting another. Column order is fixed by this
        /// initializer, and anything that reads rows by position, as DataJsonConverter does, sees
        /// values in exactly this order.
        /// </summary>
        public static System.Data.DataTable CustomizeColumnsDataTable()
        {
            var newDtCustomers = new System.Data.DataTable()
                {
                    Columns = {
                            { "ANCODICE", typeof(string) },
                            { "ANDESCRI", typeof(string) },
                            { "ANDESCR2", typeof(string) },
                            { "ANINDIRI", typeof(string) },
                            { "AN___CAP", typeof(string) },
                            { "ANLOCALI", typeof(string) },
                            { "ANPROVIN", typeof(string) },
                            { "ANTELEFO", typeof(string) },
                            { "ANTELFAX", typeof(string) },
                            { "ANNUMCEL", typeof(string) },
                            { "ANCODFIS", typeof(string) },
                            { "ANPARIVA", typeof(string) },
                            { "ANCODLIS", typeof(string) },
                            { "ANINDWEB", typeof(string) },
                            { "AN_EMAIL", typeof(string) },
                            { "ANCAUTRA", typeof(string) },
                            { "AN_PORTO", typeof(string) },
                            { "ANSPEDIZ", typeof(string) },
                            { "ANDATNAS", typeof(string) },
                            { "ANFIDCAR", typeof(string) },
                            { "ANDTRIFC", typeof(string) },
                            { "ANDTSCFC", typeof(string) },
                            { "ANPROFES", typeof(string) },
                            { "ANSOCNET", typeof(string) },
                            { "ANORIGIN", typeof(string) },
                            { "ANFLOBSO", typeof(string) },
                            { "ANPERS01", typeof(string) },
                            { "ANPERS02", typeof(string) },
                            { "ANPERS03", typeof(string) },
                            { "ANPERS04", typeof(string) },
                            { "ANPERS05", typeof(string) },
                            { "ANPERS06", typeof(string) },
                            { "ANPERS07", typeof(string) },
                            { "ANPERS08", typeof(string) },
                            { "ANPERS09", typeof(string) },
                            { "ANFATT_A", typeof(string) },
                            { "ANTELEF2", typeof(string) },
                            { "ANDTSC_A", typeof(string) },
                            { "ANDTSC_B", typeof(string) },
                    }
                };

            return newDtCustomers;

        }
    }

    /// <summary>
    /// Customer record with dates and codes held as strings. The List-named members each hold one
    /// object, not a collection, and start null.
    /// </summary>
    public class Customers
    {
        public string Code { get; set; }
        public string Description { get; set; }

        public string Name { get; set; }
        public string Surname { get; set; }
        public string Alias { get; set; }
        public string FiscalCode { get; set; }
        public string DateOfBirth { get; set; }
        public string Sex { get; set; }
        public string Address { get; set; }

        public string PostalCode { get; set; }
        public string City { get; set; }
        public string Area { get; set; }

        public string Mobile { get; set; }
        public string Email { get; set; }
        public string Facebook { get; set; }
        public string Twitter { get; set; }
        public string Skype { get; set; }
        public string WebSite { get; set; }
        /// <summary>
        /// Preferred_Operator and Web_Access are ints that default to 0 when not set; Active
        /// defaults to false.
        /// </summary>
        public int Preferred_Operator { get; set; }
        public int Web_Access { get; set; }
        public string Web_Pin { get; set; }
        public bool Active { get; set; }

        public CustomersTelephone ListTelephone { get; set; }
        public CustomersFidelity ListFidelity { get; set; }
        public CustomersSubscription ListSubscription { get; set; }

        public string IdmUserId { get; set; }
    }
    public class CustomersTelephone
    {
        public string Telephone { get; set; }
    }
    public class CustomersFidelity
    {
        public string FidelityNumber { get; set; }
        public string FidelityStartDate { get; set; }
        public string FidelityEndDate { get; set; }
        public string FidelityPoint { get; set; }
    }
    /// <summary>
    /// Amounts are doubles, and Customers has no property of this type. The three amounts are
    /// separate values, and nothing here keeps them consistent with each other.
    /// </summary>
    public class CustomersPrepaid
    {
        public double PrepaidTotalAmount { get; set; }
        public double PrepaidUsedAmount { get; set; }
        public double PrepaidToUseAmount { get; set; }
    }
    /// <summary>
    /// SubscriptionSerial is a long, while SubscriptionNumber and SubscriptionID are strings. The
    /// validity bounds are nullable DateTimes, so a missing start or end is null. Treatment counts
    /// are shorts, capped at 32767.
    /// </summary>
    public class CustomersSubscription
    {
        public long SubscriptionSerial { get; set; }
        public string SubscriptionNumber { get; set; }
        public string SubscriptionDate { get; set; }
        public System.Nullable<System.DateTime> SubscriptionStartValidity { get; set; }
        public System.Nullable<System.DateTime> SubscriptionEndValidity { get; set; }
        public string SubscriptionID { get; set; }
        public string SubscriptionTreatment { get; set; }
        public short SubscriptionTotalTreatment { get; set; }
        public short SubscriptionUsedTreatment { get; set; }
        public short SubscriptionToUseTreatment { get; set; }
    }

    public class Customers_NewFromWeb
    {
        public string IdmUserId { get; set; }
        public Info Info { get; set; }
    }
    /// <summary>
    /// Personal data of a web customer. The property names use mixed casing (address, Dateofbirth);
    /// read with Json.NET's default settings, they still match JSON keys that differ only in case.
    /// </summary>
    public class Info
    {
        public string Code { get; set; }
        public string Name { get; set; }
        public string Surname { get; set; }
        public string Dateofbirth { get; set; }
        public string Sex { get; set; }
        public string address { get; set; }
        public string Postalcode { get; set; }
        public string City { get; set; }
        public string Area { get; set; }
        public string Telephone { get; set; }
        public string Email { get; set; }
        public string FiscalCode { get; set; }
        public string Mobile { get; set; }
    }
    /// <summary>
    /// NextTimeId is an int that starts at 0. Customers is an IList that stays null unless
    /// assigned, so consumers must check for null before iterating.
    /// </summary>
    public class CustomersNew_List
    {
        public int NextTimeId { get; set; }
        public IList<Customers_NewFromWeb> Customers { get; set; }
    }
}
