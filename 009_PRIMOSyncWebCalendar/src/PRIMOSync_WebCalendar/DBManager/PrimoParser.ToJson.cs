/*
 * Turns the application's data objects into indented JSON text with Newtonsoft.Json: operator
 * worktime, resources, treatments, customers with their subscriptions and data sheets, account and
 * owner details, machine and PC addresses, calendar events, and section and division settings.
 * Each method works on its own, with no state shared between them: it creates a StringBuilder,
 * writes tokens through a JsonTextWriter wrapped around a StringWriter on that builder, and
 * returns the builder's text. Several methods turn flat lists or table rows into nested JSON by
 * remembering the previous row's key in local variables. Those inputs must arrive sorted by that
 * key, because equal keys are merged only when they sit next to each other.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using System.Net.NetworkInformation;
using System.Data;

using PRIMOGetWeb.DBManager;

namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {
        /// <summary>
        /// Groups the worktime entries by their date key and numbers the entries inside each group
        /// "0", "1", and so on, each holding a "first" and a "second" interval with start_time and
        /// end_time. Entries with the same date must be adjacent. For example, dates A, A, B give
        /// A:{0,1} and B:{0}, but A, B, A opens the A key a second time.
        /// </summary>
        public string WorkOperator_ToJSON(List<OperatorWorktime> pWorktime)
        {
            StringBuilder sb = new StringBuilder();
            // The writer appends through the StringWriter into sb, so sb.ToString() returns
            // everything written so far; every method below uses the same setup.
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WritePropertyName("worktime");
            writer.WriteStartObject();
            writer.WritePropertyName("normal");
            writer.WriteStartObject();
            string whre = string.Empty;
            string swhre = string.Empty;
            int i = 0;
            if (pWorktime.Count > 0)
            {
                for (int j = 0; j < pWorktime.Count; j++)
                {
                    // Key for the current entry. It is compared with swhre, the previous entry's
                    // key, to decide whether a new date group starts.
                    whre = string.Format(pWorktime[j].WorkFromDate.ToString(), "yyyy-MM-dd");
                    // A new group starts on the first entry or when the key changes. The previous
                    // date object is closed first, then the new one is opened and the per-date
                    // counter goes back to 0.
                    if (swhre != whre || j == 0)
                    {
                        if (j > 0)
                        {
                            writer.WriteEndObject(); //write end date
                        }
                        writer.WritePropertyName(whre);
                        writer.WriteStartObject(); //write start date
                        i = 0;
                    }
                    // The position of the entry within its date group becomes the property name,
                    // so a date's entries appear as "0", "1", "2" in list order.
                    writer.WritePropertyName(i.ToString());
                    writer.WriteStartObject(); //write start work

                    writer.WritePropertyName("first");
                    writer.WriteStartObject(); //write start work 1
                    writer.WritePropertyName("start_time");
                    writer.WriteValue(pWorktime[j].Work_StartFrom_1);
                    writer.WritePropertyName("end_time");
                    writer.WriteValue(pWorktime[j].Work_StartTo_1);
                    writer.WriteEndObject(); // write end work 1

                    writer.WritePropertyName("second");
                    writer.WriteStartObject(); //write start work 2
                    writer.WritePropertyName("start_time");
                    writer.WriteValue(pWorktime[j].Work_StartFrom_2);
                    writer.WritePropertyName("end_time");
                    writer.WriteValue(pWorktime[j].Work_StartTo_2);
                    writer.WriteEndObject(); // write end work 2

                    writer.WriteEndObject(); //write end work
                    // The key is remembered so the next entry can detect a date change.
                    swhre = whre;
                    i += 1;
                }
            }
            // Closes the innermost open object: the last date group when entries exist, otherwise
            // the "normal" object.
            writer.WriteEndObject(); //write end worktime

            // With entries present, this second close ends "normal", which the previous line could
            // not reach because the last date group was still open.
            if (pWorktime.Count > 0)
            {
                writer.WriteEndObject(); //write end date
            }

            return sb.ToString();
        }

        /// <summary>
        /// Writes {"info":{code, description, color, active, SortValue}} for one resource. The code
        /// is written as its ToString text.
        /// </summary>
        public string Resources_ToJSON(Risorse pRisorse, List<RisorseSection> pRisorseSection)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();
            writer.WritePropertyName("info");
            writer.WriteStartObject();
            writer.WritePropertyName("code");
            writer.WriteValue(pRisorse.Code.ToString());
            writer.WritePropertyName("description");
            writer.WriteValue(pRisorse.Description);
            writer.WritePropertyName("color");
            writer.WriteValue(pRisorse.Color);
            writer.WritePropertyName("active");
            writer.WriteValue(pRisorse.Active);
            writer.WritePropertyName("SortValue");
            writer.WriteValue(pRisorse.SortValue);
            writer.WriteEndObject();
            writer.WriteEndObject();

            return sb.ToString();
        }

        /// <summary>
        /// Writes {"info":{...}} for one treatment: its codes, descriptions, price, duration, wait
        /// time, web visibility, active flag and sort value, followed by a "specialist" array of
        /// specialist strings.
        /// </summary>
        public string Treatments_ToJSON(Treatments pTreatments, List<string> pListSpecialist)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();
            writer.WritePropertyName("info");
            writer.WriteStartObject();
            writer.WritePropertyName("code");
            writer.WriteValue(pTreatments.Code);
            writer.WritePropertyName("description");
            writer.WriteValue(pTreatments.Description);
            writer.WritePropertyName("description2");
            writer.WriteValue(pTreatments.Description2);
            writer.WritePropertyName("price");
            writer.WriteValue(pTreatments.Price);
            writer.WritePropertyName("duration");
            writer.WriteValue(pTreatments.Duration);
            writer.WritePropertyName("waittime");
            writer.WriteValue(pTreatments.WaitTime);
            writer.WritePropertyName("VisibleOnWeb");
            writer.WriteValue(pTreatments.VisibleOnWeb);
            writer.WritePropertyName("active");
            writer.WriteValue(pTreatments.Active);
            writer.WritePropertyName("SortValue");
            writer.WriteValue(pTreatments.SortValue);
            writer.WritePropertyName("specialist");
            writer.WriteStartArray();
            if (pListSpecialist.Count > 0)
            {
                for (int i = 0; i < pListSpecialist.Count(); i ++)
                {
                    // Only entries exactly equal to the empty string are skipped. A null entry
                    // passes this test and is written as JSON null. The array itself is always
                    // written, even when empty.
                    if (pListSpecialist[i] != "") {
                        writer.WriteValue(pListSpecialist[i]);
                    }
                }
            }
            writer.WriteEndArray();
            writer.WriteEndObject();
            writer.WriteEndObject();

            return sb.ToString();
        }

        /// <summary>
        /// Builds one customer document under "info": personal and contact fields, a telephone
        /// array, an optional fidelity object, web access fields, an optional subscription_list,
        /// prepaid objects, and a CustDataSheet array built from the data-sheet table.
        /// Subscriptions are grouped by SubscriptionSerial, and data-sheet rows by STSERIAL, then
        /// STCODVOC, then OTORDINE, so both inputs must be sorted by those keys.
        /// </summary>
        public string Customers_ToJSON(Customers pCustomers, CustomersFidelity pCustFidelity, List<CustomersTelephone> pCustTelephones, List<CustomersPrepaid> pCustPrepaid, List<CustomersSubscription> pCustSubscription, DataTable pDTCustomerSkedeTecniche)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            // Serial of the previous subscription row; 0 means no subscription object has been
            // opened yet. A row whose serial is 0 therefore never opens its own object.
            long lserial = 0;
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();

            writer.WritePropertyName("info");
            writer.WriteStartObject();

            writer.WritePropertyName("code");
            writer.WriteValue(pCustomers.Code);
            writer.WritePropertyName("description");
            writer.WriteValue(pCustomers.Description);
            writer.WritePropertyName("name");
            writer.WriteValue(pCustomers.Name);
            writer.WritePropertyName("surname");
            writer.WriteValue(pCustomers.Surname);
            writer.WritePropertyName("fiscalcode");
            writer.WriteValue(pCustomers.FiscalCode);
            writer.WritePropertyName("alias");
            writer.WriteValue(pCustomers.Alias);
            writer.WritePropertyName("dateofbirth");
            writer.WriteValue(pCustomers.DateOfBirth);
            writer.WritePropertyName("sex");
            writer.WriteValue(pCustomers.Sex);
            writer.WritePropertyName("address");
            writer.WriteValue(pCustomers.Address);
            writer.WritePropertyName("postalcode");
            writer.WriteValue(pCustomers.PostalCode);
            writer.WritePropertyName("city");
            writer.WriteValue(pCustomers.City);
            writer.WritePropertyName("area");
            writer.WriteValue(pCustomers.Area);
            writer.WritePropertyName("telephone");
            writer.WriteStartArray();
            if (pCustTelephones.Count > 0)
            {
                for (int i = 0; i < pCustTelephones.Count(); i++)
                {
                    // Empty telephone strings are left out of the array, but the "telephone" array
                    // is always present.
                    if (pCustTelephones[i].Telephone != "") { 
                        writer.WriteValue(pCustTelephones[i].Telephone);
                    }
                }
            }
            writer.WriteEndArray();
            writer.WritePropertyName("mobile");
            writer.WriteValue(pCustomers.Mobile);
            writer.WritePropertyName("email");
            writer.WriteValue(pCustomers.Email);
            writer.WritePropertyName("facebook");
            writer.WriteValue(pCustomers.Facebook);
            writer.WritePropertyName("twitter");
            writer.WriteValue(pCustomers.Twitter);
            writer.WritePropertyName("skype");
            writer.WriteValue(pCustomers.Skype);
            writer.WritePropertyName("website");
            writer.WriteValue(pCustomers.WebSite);
            writer.WritePropertyName("active");
            writer.WriteValue(pCustomers.Active);
            writer.WritePropertyName("preferred_operator");
            writer.WriteValue(pCustomers.Preferred_Operator);

            // The fidelity object is written only when the card number is not empty. Reading
            // Length requires FidelityNumber to be non-null.
            if (pCustFidelity.FidelityNumber.Length > 0 && pCustFidelity.FidelityNumber != "")
            {
                writer.WritePropertyName("fidelity");
                writer.WriteStartObject();

                writer.WritePropertyName("number");
                writer.WriteValue(pCustFidelity.FidelityNumber);
                writer.WritePropertyName("date_start");
                writer.WriteValue(pCustFidelity.FidelityStartDate);
                writer.WritePropertyName("date_end");
                writer.WriteValue(pCustFidelity.FidelityEndDate);
                writer.WritePropertyName("points");
                writer.WriteValue(pCustFidelity.FidelityPoint);

                writer.WriteEndObject();
            }
            writer.WritePropertyName("web_access");
            writer.WriteValue(pCustomers.Web_Access);
            writer.WritePropertyName("web_pin");
            writer.WriteValue(pCustomers.Web_Pin);

            // Each run of rows with the same SubscriptionSerial becomes one object holding the
            // document fields and a "treatments" array with one entry per row. For serials 5, 5,
            // 7: row 0 opens object 5 and its array, row 1 adds to it and closes the array because
            // the next serial differs, and row 2 closes object 5 and opens object 7.
            if (pCustSubscription.Count > 0)
            {
                writer.WritePropertyName("subscription_list");
                writer.WriteStartArray();
                for (int i = 0; i < pCustSubscription.Count(); i++)
                {
                    // On a serial change, the previous subscription object is closed, but only
                    // after the first group, since lserial is still 0 on the first row.
                    if (lserial != pCustSubscription[i].SubscriptionSerial && lserial != 0)
                    {
                        writer.WriteEndObject();
                    }
                    if (lserial != pCustSubscription[i].SubscriptionSerial)
                    {
                        writer.WriteStartObject();
                        writer.WritePropertyName("doc_number");
                        writer.WriteValue(pCustSubscription[i].SubscriptionNumber);
                        writer.WritePropertyName("doc_date");
                        writer.WriteValue(pCustSubscription[i].SubscriptionDate);

                        writer.WritePropertyName("validity_from");
                        writer.WriteValue(pCustSubscription[i].SubscriptionStartValidity);
                        writer.WritePropertyName("validity_to");
                        writer.WriteValue(pCustSubscription[i].SubscriptionEndValidity);
                    }

                    // The treatments array is opened only for the first row of each serial. Later
                    // rows of the same serial append to it.
                    if (lserial != pCustSubscription[i].SubscriptionSerial)
                    {
                        writer.WritePropertyName("treatments");
                        writer.WriteStartArray();
                    }

                    writer.WriteStartObject();

                    writer.WritePropertyName("treatment");
                    writer.WriteValue(pCustSubscription[i].SubscriptionTreatment);
                    writer.WritePropertyName("treatment_id");
                    writer.WriteValue(pCustSubscription[i].SubscriptionID);
                    writer.WritePropertyName("treatment_qty");
                    writer.WriteValue(pCustSubscription[i].SubscriptionTotalTreatment);
                    writer.WritePropertyName("treatment_qtyused");
                    writer.WriteValue(pCustSubscription[i].SubscriptionUsedTreatment);
                    writer.WritePropertyName("treatment_qtytouse");
                    writer.WriteValue(pCustSubscription[i].SubscriptionToUseTreatment);

                    writer.WriteEndObject();
                    if (i < pCustSubscription.Count() - 1)
                    {
                        if (pCustSubscription[i + 1].SubscriptionSerial != pCustSubscription[i].SubscriptionSerial)
                        {
                            writer.WriteEndArray();
                        }
                    }
                    else
                    {
                        writer.WriteEndArray();
                    }
                    lserial = pCustSubscription[i].SubscriptionSerial;
                }
                // Newtonsoft closes every still-open container down to the nearest array, so this
                // one call ends both the last subscription object and subscription_list.
                writer.WriteEndArray();
            }
            if (pCustPrepaid.Count > 0)
            {
                // Each prepaid entry writes a "prepaid" object with its total, used and remaining
                // amounts.
                for (int i = 0; i < pCustPrepaid.Count(); i++)
                {
                    writer.WritePropertyName("prepaid");
                    writer.WriteStartObject();

                    writer.WritePropertyName("total_amount");
                    writer.WriteValue(pCustPrepaid[i].PrepaidTotalAmount);
                    writer.WritePropertyName("used_amount");
                    writer.WriteValue(pCustPrepaid[i].PrepaidUsedAmount);
                    writer.WritePropertyName("touse_amount");
                    writer.WriteValue(pCustPrepaid[i].PrepaidToUseAmount);

                    writer.WriteEndObject();
                }
            }

            // DATA SHEET
            writer.WritePropertyName("CustDataSheet");
            // Each STSERIAL run becomes one root object: {DataScheet, Category,
            // CategoryList:{Voices:{<CTORDINE>:{Description, Subitem:{<OTORDINE>:[option,
            // note]}}}}}. Rows must be ordered by STSERIAL, then STCODVOC, then OTORDINE for the
            // grouping below to nest correctly.
            writer.WriteStartArray();
            if (pDTCustomerSkedeTecniche.Rows.Count > 0)
            {
                // These hold the previous row's serial, voice code and option number. A value of 0
                // means there is no previous one, so the first row of a sheet always counts as a
                // change.
                long bSeriale = 0;
                short bCodVoc = 0;
                short bOrdine = 0;
               
                ///Category
                foreach (DataRow row in pDTCustomerSkedeTecniche.Rows)
                {
                    // The (int) unboxing casts require these columns to hold Int32 values; DBNull
                    // or any other numeric type throws InvalidCastException. When the serial
                    // changes, five objects from the previous sheet are closed: Subitem, the voice
                    // object, Voices, CategoryList and the root.
                    if (bSeriale != (int)row["STSERIAL"] && bSeriale != 0)
                    {
                        bCodVoc = 0;
                        bOrdine = 0;
                        //write end category
                        writer.WriteEndObject();
                        //write end voice
                        writer.WriteEndObject();
                        //write end subitem
                        writer.WriteEndObject();
                        // write end date
                        writer.WriteEndObject();
                        // write end root
                        writer.WriteEndObject();
                    }
                    if (bSeriale != (int)row["STSERIAL"])
                    { 
                        //write start root
                        writer.WriteStartObject();
                        writer.WritePropertyName("DataScheet");
                        // The "/" in the custom format is replaced by the current culture's date
                        // separator, so the text can differ between machines.
                        writer.WriteValue(Convert.ToDateTime(row["ST__DATA"]).ToString("dd/MM/yyyy"));
                        writer.WritePropertyName("Category");
                        if (!row.IsNull("CTDESCRI"))
                        {   
                            // Removes every backslash-quote pair. The second pass catches pairs
                            // created by the first removal: "\\\"\"" becomes "\\\"" and then "".
                            writer.WriteValue(row["CTDESCRI"].ToString().Replace("\\\"", "").Replace("\\\"", ""));
                        }
                        else
                        {
                            writer.WriteValue("");
                        }
                        
                        //write start category
                        writer.WritePropertyName("CategoryList");
                        writer.WriteStartObject();
                        // write start voice
                        writer.WritePropertyName("Voices");
                        writer.WriteStartObject();
                    }
                    if (((bSeriale == (int)row["STSERIAL"] || bSeriale == 0) && (bCodVoc != (int)row["STCODVOC"] || bCodVoc == 0)) || (bSeriale != (int)row["STSERIAL"] || bSeriale == 0) && (bCodVoc != (int)row["STCODVOC"] || bCodVoc == 0))
                    {
                        // When moving to another voice within the same sheet, this closes the
                        // previous voice's Subitem.
                        if (bCodVoc > 0 && bCodVoc != (int)row["STCODVOC"])
                        {
                            //write end subitem
                            writer.WriteEndObject();
                        }
                        // When the voice changed and both trackers are non-zero, this closes the
                        // previous voice's own object. At the first row of a sheet, both trackers
                        // are 0, so nothing closes.
                        if (bOrdine != Convert.ToInt16((int)row["OTORDINE"]) || (bCodVoc != (int)row["STCODVOC"] && bCodVoc != 0 && bOrdine != 0))
                        {
                            if (bCodVoc != 0 && bOrdine != 0)
                            {
                                // write end subitem
                                writer.WriteEndObject();
                            }
                        }

                        //write start voice
                        writer.WritePropertyName(Convert.ToString((int)row["CTORDINE"]));
                        // The voice object is keyed by CTORDINE, not by STCODVOC. Two voices
                        // sharing a CTORDINE within one sheet therefore produce the same property
                        // name.
                        writer.WriteStartObject();
                        writer.WritePropertyName("Description");

                        if (!row.IsNull("VTDESVOC"))
                        {
                            writer.WriteValue(row["VTDESVOC"].ToString().Replace("\\\"", "").Replace("\\\"", ""));
                        }
                        else
                        {
                            writer.WriteValue("");
                        }
                        if (bOrdine == 0 || bCodVoc != Convert.ToInt16((int)row["STCODVOC"]))
                        {
                            //write start subitem
                            writer.WritePropertyName("Subitem");
                            writer.WriteStartObject();
                            bOrdine = Convert.ToInt16((int)row["OTORDINE"]);
                        }
                        writer.WritePropertyName(Convert.ToString((int)row["OTORDINE"]));
                        // Each option is a two-item array: the option description and the note,
                        // with "" standing in for a database null.
                        writer.WriteStartArray();

                        if (!row.IsNull("OTDESOPZ"))
                        {
                            writer.WriteValue(row["OTDESOPZ"].ToString().Replace("\\\"", "").Replace("\\\"", ""));
                            
                        }
                        else
                        {
                            writer.WriteValue("");
                        }

                        if (!row.IsNull("ST__NOTE"))
                        {
                            writer.WriteValue(row["ST__NOTE"].ToString().Replace("\\\"", "").Replace("\\\"", ""));
                        }
                        else
                        {
                            writer.WriteValue("");
                        }

                        writer.WriteEndArray();
                    }
                    // Within the same voice, a row with a new OTORDINE adds another option array
                    // to the Subitem that is still open. A row repeating both the voice and the
                    // option writes nothing.
                    if (bOrdine != Convert.ToInt16((int)row["OTORDINE"]))
                    {
                        writer.WritePropertyName(Convert.ToString((int)row["OTORDINE"]));
                        writer.WriteStartArray();

                        if (!row.IsNull("OTDESOPZ"))
                        {
                            writer.WriteValue(row["OTDESOPZ"].ToString().Replace("\\\"", "").Replace("\\\"", ""));
                        }
                        else
                        {
                            writer.WriteValue("");
                        }

                        if (!row.IsNull("ST__NOTE"))
                        {
                            writer.WriteValue(row["ST__NOTE"].ToString().Replace("\\\"", "").Replace("\\\"", ""));
                        }
                        else
                        {
                            writer.WriteValue("");
                        }
                        
                        writer.WriteEndArray();
                    }
                    // Save this row's keys for comparison with the next one. Convert.ToInt16
                    // throws OverflowException for values outside −32768 to 32767.
                    bSeriale = (int)row["STSERIAL"];
                    bCodVoc = Convert.ToInt16((int)row["STCODVOC"]);
                    bOrdine = Convert.ToInt16((int)row["OTORDINE"]);
                }
            }
            // Closing the array also closes whatever objects of the last sheet are still open,
            // since Newtonsoft completes every inner container first.
            writer.WriteEndArray();

            // Closes "info"; the next line closes the outermost object.
            writer.WriteEndObject();

            writer.WriteEndObject();

            return sb.ToString();
        }

        /// <summary>
        /// Writes {"Email": account, "Password": password} exactly as given.
        /// </summary>
        public string UserCompany_ToJSON(string pAccount, string pPswUser)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();
            writer.WritePropertyName("Email");
            writer.WriteValue(pAccount);
            writer.WritePropertyName("Password");
            writer.WriteValue(pPswUser);
            writer.WriteEndObject();

            return sb.ToString();
            
        }

        /// <summary>
        /// Writes one property per MAC address, each holding the same IPv6 and IPv4 values plus the
        /// optional version strings. The outer object stays empty when no address has text.
        /// </summary>
        public string MachineInformation_ToJSON(MacchinaPC_Azienda pMachineInfo, string pIPV6, string pIPV4)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();

            for (int i = 0; i < pMachineInfo.PC_MacAddress.Count; i++)
            {
                // Addresses whose text is empty are skipped, so no property with an empty name is
                // written.
                if (pMachineInfo.PC_MacAddress[i].ToString() != string.Empty)
                {
                    writer.WritePropertyName(pMachineInfo.PC_MacAddress[i].ToString());
                    writer.WriteStartObject();

                    writer.WritePropertyName("ipv6_local_addr");
                    writer.WriteValue(pIPV6);
                    writer.WritePropertyName("ipv4_local_addr");
                    writer.WriteValue(pIPV4);

                    // A version is included only when its text is not empty. The check is repeated
                    // for every MAC but gives the same result each time.
                    if (pMachineInfo.PCPrimoExe_Version.ToString() != string.Empty)
                    {
                        writer.WritePropertyName("primo_version");
                        writer.WriteValue(pMachineInfo.PCPrimoExe_Version.ToString());
                    }

                    if (pMachineInfo.PCExe_Version.ToString() != string.Empty)
                    {
                        writer.WritePropertyName("getweb_version");
                        writer.WriteValue(pMachineInfo.PCExe_Version.ToString());
                    }
                    writer.WriteEndObject();
                }
            }

            writer.WriteEndObject();

            

            return sb.ToString();

        }

        /// <summary>
        /// Writes {"owner": account}.
        /// </summary>
        public string OwnerCompany_ToJSON(string pAccount)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();
            writer.WritePropertyName("owner");
            writer.WriteValue(pAccount);
            writer.WriteEndObject();

            return sb.ToString();
        }

        /// <summary>
        /// Writes one calendar event as a flat object. When pIsUpdForError is true, the whole body
        /// is just {"Blocked":"0"}.
        /// </summary>
        public string Events_ToJSON(EventsCalendar pEvents, string pMethod, bool pIsUpdForError)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();

            if (pIsUpdForError == false)
            { 
                writer.WritePropertyName("EventId");
                writer.WriteValue(pEvents.EventID);
                writer.WritePropertyName("ServerEventId");
                writer.WriteValue(pEvents.Server_EventID);
                writer.WritePropertyName("StartDateTime");
                // Both times use day/month/year with 24-hour time. "/" and ":" follow the current
                // culture's separators.
                writer.WriteValue(pEvents.Row_StartDateTime.ToString("dd/MM/yyyy HH:mm:ss"));
                writer.WritePropertyName("EndDateTime");
                writer.WriteValue(pEvents.Row_EndDateTime.ToString("dd/MM/yyyy HH:mm:ss"));
                writer.WritePropertyName("Duration");
                writer.WriteValue(pEvents.Treatment_Duration);
                // A zero operator code is written as the JSON string "0", while other codes are
                // written as numbers, so readers must accept both types. The resource code below
                // follows the same rule.
                if (pEvents.Operator_Code != 0)
                {
                    writer.WritePropertyName("OperatorCode");
                    writer.WriteValue(pEvents.Operator_Code);
                }
                else
                {
                    writer.WritePropertyName("OperatorCode");
                    writer.WriteValue("0");
                }
                if (pEvents.Resourse_Code != 0)
                {
                    writer.WritePropertyName("ResourceCode");
                    writer.WriteValue(pEvents.Resourse_Code);
                }
                else
                {
                    writer.WritePropertyName("ResourceCode");
                    writer.WriteValue("0");
                }

                // Both branches write "CustomerId". A non-empty code is written as is, and a null
                // code also takes the first branch and becomes JSON null. The treatment id and
                // note follow the same pattern.
                if (pEvents.Customer_Code != "")
                {
                    writer.WritePropertyName("CustomerId");
                    writer.WriteValue(pEvents.Customer_Code);
                }
                else
                {
                    writer.WritePropertyName("CustomerId");
                    writer.WriteValue("");
                }
                if (pEvents.Treatment_Code != "")
                {
                    writer.WritePropertyName("TreatmentId");
                    writer.WriteValue(pEvents.Treatment_Code);
                }
                else
                {
                    writer.WritePropertyName("TreatmentId");
                    writer.WriteValue("");
                }

                writer.WritePropertyName("Quantity");
                writer.WriteValue(pEvents.Treatment_Qty);
                writer.WritePropertyName("State");
                writer.WriteValue(pEvents.State);

                if (pEvents.EventNote != "")
                {
                    writer.WritePropertyName("EventNote");
                    writer.WriteValue(pEvents.EventNote);
                }
                else
                {
                    writer.WritePropertyName("EventNote");
                    writer.WriteValue("");
                }

            }
            else 
            {
                writer.WritePropertyName("Blocked");
                writer.WriteValue("0");
            }


            writer.WriteEndObject();

            return sb.ToString();
        }

        /// <summary>
        /// When pOnlyInfo is true, writes an "info" object with the section's code, description,
        /// scale time, hide flag and three settings mapped from numeric codes to names. Otherwise
        /// writes "business_hours" with all seven days. Both branches close their inner object and
        /// the root.
        /// </summary>
        public string SectionInfo_ToJSON(SectionCompany pSectionCompany, SectionWortime pSectionWorktime, bool pOnlyInfo, bool pHideEventsClose)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));

            string lviewtype = "";
            string ltimeview = "";
            string lcolorview = "";

            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();

            if (pOnlyInfo == true) { 
                writer.WritePropertyName("info");
                writer.WriteStartObject();
                writer.WritePropertyName("code");
                writer.WriteValue(pSectionCompany.Code);
                writer.WritePropertyName("description");
                writer.WriteValue(pSectionCompany.Description);
                writer.WritePropertyName("scaletime");
                writer.WriteValue(pSectionCompany.ScaleTime);
                writer.WritePropertyName("hide_completed");
                writer.WriteValue(pHideEventsClose);
                writer.WritePropertyName("viewtype");
                // "0" maps to day, "1" to operator, "2" to resource, and any other value falls
                // back to operator.
                switch (pSectionCompany.ViewType) {
                    case "0":
                        // DAY
                        lviewtype = "day";
                        break;
                    case "1":
                        // OPERATOR
                        lviewtype = "operator";
                        break;
                    case "2":
                        // RESOURCE
                        lviewtype = "resource";
                        break;
                    default:
                        lviewtype = "operator";
                    break;
                }
                writer.WriteValue(lviewtype);
                writer.WritePropertyName("timeview");
                // Both "1" and "2" map to agendaWeek, and an unknown code falls back to agendaDay.
                switch (pSectionCompany.TimeView) {
                    case "0":
                        // DAY
                        ltimeview = "agendaDay";
                        break;
                    case "1":
                        // WEEK
                        ltimeview = "agendaWeek";
                        break;
                    case "2":
                        //  BUSINESS_WEEK
                        ltimeview = "agendaWeek";
                        break;
                    case "3":
                        // MONTH
                        ltimeview = "month";
                        break;
                    default:
                        ltimeview = "agendaDay";
                    break;
                }
                writer.WriteValue(ltimeview);
                writer.WritePropertyName("colorview");
                // Only "2" selects resource coloring; "1" and every other value give operator.
                switch (pSectionCompany.ColorView)
                {
                    case "1":
                        lcolorview = "operator";
                        break;
                    case "2":
                        lcolorview = "resource";
                        break;
                    default:
                        lcolorview = "operator";
                    break;
                }
                writer.WriteValue(lcolorview);
                writer.WriteEndObject();
                writer.WriteEndObject();

            }else {

                writer.WritePropertyName("business_hours");
                writer.WriteStartObject();
                // The output keys always follow this fixed order, from sun to sat, whatever order
                // DayWork uses.
                List<string> day_alllist = new List<string>() { "sun", "mon", "tue", "wed", "thu", "fri", "sat" };
                List<string> day_list = new List<string>();
                
                for (int i = 0; i < pSectionWorktime.DayWork.Count; i++)
                {
                    // A day is matched by the first three letters of its lowercased text; "Monday"
                    // becomes "mon". Text shorter than three characters makes Substring throw
                    // ArgumentOutOfRangeException.
                    string day_str = pSectionWorktime.DayWork[i].ToString().ToLower();
                    day_list.Add(day_str.Substring(0, 3));
                }

                for (int i = 0; i < day_alllist.Count; i++) 
                {
                    // A working day gets a one-element array with the section's start and end
                    // time; any other day gets an empty array. All seven keys are written either
                    // way.
                    if (day_list.Contains(day_alllist[i]))
                    {
                        writer.WritePropertyName(day_alllist[i]);
                        writer.WriteStartArray();

                        writer.WriteStartObject();
                        writer.WritePropertyName("start");
                        writer.WriteValue(pSectionWorktime.StartTime);
                        writer.WritePropertyName("end");
                        writer.WriteValue(pSectionWorktime.EndTime);
                        writer.WriteEndObject();

                        writer.WriteEndArray();
                    }
                    else 
                    {
                        writer.WritePropertyName(day_alllist[i]);
                        writer.WriteStartArray();
                        writer.WriteEndArray();
                    }
                } 

                writer.WriteEndObject();

                writer.WriteEndObject();
            }
            

            return sb.ToString();

        }

        /// <summary>
        /// Writes {"info":{division fields, "Sms":{...}}}. Each field is included only when its
        /// string is not empty, and Length requires every one of them to be non-null.
        /// </summary>
        public string DivisionInfo_ToJSON(Company pDivisionCompany)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
        
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();

            writer.WritePropertyName("info");
            writer.WriteStartObject();

            if (pDivisionCompany.C_Description.Length > 0)
            {
                writer.WritePropertyName("division_name");
                writer.WriteValue(pDivisionCompany.C_Description);
            }

            if (pDivisionCompany.C_Address.Length > 0)
            {
                writer.WritePropertyName("division_addr");
                writer.WriteValue(pDivisionCompany.C_Address);
            }

            if (pDivisionCompany.C_PostalCode.Length > 0)
            {
                writer.WritePropertyName("division_postal_code");
                writer.WriteValue(pDivisionCompany.C_PostalCode);
            }

            if (pDivisionCompany.C_City.Length > 0)
            {
                writer.WritePropertyName("division_city");
                writer.WriteValue(pDivisionCompany.C_City);
            }

            if (pDivisionCompany.C_Area.Length > 0)
            {
                writer.WritePropertyName("division_area");
                writer.WriteValue(pDivisionCompany.C_Area);
            }

            if (pDivisionCompany.C_Email.Length > 0)
            {
                writer.WritePropertyName("division_email");
                writer.WriteValue(pDivisionCompany.C_Email);
            }

            // The Sms object is always written, even when none of its fields are set.
            writer.WritePropertyName("Sms");
            writer.WriteStartObject();

            if (pDivisionCompany.C_SmsEnable.Length > 0)
            {
                writer.WritePropertyName("enable");
                // Only "1" gives true; any other non-empty value, such as "2", gives false.
                writer.WriteValue((pDivisionCompany.C_SmsEnable == "1" ? true : false));
            }

            if (pDivisionCompany.C_SmsUser.Length > 0)
            {
                writer.WritePropertyName("user");
                writer.WriteValue(pDivisionCompany.C_SmsUser);
            }

            if (pDivisionCompany.C_SmsPsw.Length > 0)
            {
                writer.WritePropertyName("psw");
                writer.WriteValue(pDivisionCompany.C_SmsPsw);
            }

            if (pDivisionCompany.C_SmsSender.Length > 0)
            {
                writer.WritePropertyName("sender");
                writer.WriteValue(pDivisionCompany.C_SmsSender);
            }

            if (pDivisionCompany.C_SmsPrefix.Length > 0)
            {
                writer.WritePropertyName("prefix");
                writer.WriteValue(pDivisionCompany.C_SmsPrefix);
            }

            if (pDivisionCompany.C_SmsLenAlias.Length > 0)
            {
                writer.WritePropertyName("lenalias");
                writer.WriteValue(pDivisionCompany.C_SmsLenAlias);
            }

            if (pDivisionCompany.C_SmsCreditoEstero.Length > 0)
            {
                writer.WritePropertyName("creditoestero");
                // Unlike "enable", this flag is false only for "0"; any other non-empty value,
                // such as "2", gives true.
                writer.WriteValue((pDivisionCompany.C_SmsCreditoEstero == "0" ? false : true));
            }
            
            if (pDivisionCompany.C_SmsBirthTxt.Length > 0)
            {
                writer.WritePropertyName("birthtxt");
                writer.WriteValue(pDivisionCompany.C_SmsBirthTxt);
            }

            if (pDivisionCompany.C_SmsBirthSendHour.Length > 0)
            {
                writer.WritePropertyName("birthsendhour");
                writer.WriteValue(pDivisionCompany.C_SmsBirthSendHour);
            }

            if (pDivisionCompany.C_SmsBirthDayVerify.Length > 0)
            {
                writer.WritePropertyName("birthdayverify");
                writer.WriteValue(pDivisionCompany.C_SmsBirthDayVerify);
            }

            if (pDivisionCompany.C_SmsBirthLastVerify.Length > 0)
            {
                writer.WritePropertyName("birthlastverify");
                writer.WriteValue(pDivisionCompany.C_SmsBirthLastVerify);
            }

            if (pDivisionCompany.C_SmsReminder.Length > 0)
            {
                writer.WritePropertyName("reminder");
                writer.WriteValue(pDivisionCompany.C_SmsReminder);
            }

            if (pDivisionCompany.C_SmsHourReminder.Length > 0)
            {
                writer.WritePropertyName("hourreminder");
                writer.WriteValue(pDivisionCompany.C_SmsHourReminder);
            }

            writer.WriteEndObject();

            writer.WriteEndObject();

            writer.WriteEndObject();

            return sb.ToString();

        }

        /// <summary>
        /// Writes {"MacAddress", "IPV6", "IPV4"} for one PC. The MacAddress value is the ToString
        /// text of PC_MacAddress.
        /// </summary>
        public string PCAzienda_ToJSON(MacchinaPC_Azienda pPCAzienda)
        {
            StringBuilder sb = new StringBuilder();
            JsonWriter writer = new JsonTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
            writer.WriteStartObject();
            writer.WritePropertyName("MacAddress");
            writer.WriteValue(pPCAzienda.PC_MacAddress.ToString());
            writer.WritePropertyName("IPV6");
            writer.WriteValue(pPCAzienda.PC_IPv6);
            writer.WritePropertyName("IPV4");
            writer.WriteValue(pPCAzienda.PC_IPv4);
            writer.WriteEndObject();

            return sb.ToString();

        }

    }
}
