/*
 * Pulls booking changes from the web service for every planning calendar and applies them to the
 * local temporary store, sending event identifiers back when the local apply fails. For each
 * calendar, it first loads new customers, then GETs a list of pending events. For each pending
 * event, it PUTs a per-event block request and deserializes the returned event into an EventsRow
 * and an optional Booking. It saves that JSON to a file and passes both objects to
 * InsertEventTempFromWeb. The method returns the last non-zero NextSync value seen, 0 when none
 * was seen, or -1 if any exception ends the run.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using PRIMOGetWeb.DBManager;
using PRIMOSync_WebCalendar.DBManager;
using PRIMOSync_WebCalendar.Utils.Lib;
using Newtonsoft.Json.Linq;

namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {
        /// <summary>
        /// PARSING DELLE PRENOTAZIONI PROVENIENTI DA INTERNET
        /// </summary>
        /// <param name="pWebData">CLASSE DI ACCESSO AL WEB</param>
        /// <param name="pSyncrDateTime">DATA E ORA SYNCRO</param>
        public short RequestWebEventi_Imp(NetDataManager pWebData, bool pWithDataTime, string pSyncrDateTime)
        {
            // Stays 0 unless some event row carries a non-zero NextSync; a later row overwrites an
            // earlier one, across all calendars.
            short vResult = 0;
            try
            {

                // The lists hold the responses from CallAPI_SendData, where element 0 is the
                // status ("OK" on success) and element 4 is the response body.
                List<string> vListMessage = new List<string>();
                List<string> vListMessageNew = new List<string>();
                List<string> vJsonString = new List<string>();
                string vUri = string.Empty;
                string vNomeFile = string.Empty;

                // prendo il calendario per il quale ci si vuole collegare
                DataTable vCalendari = (TypeDB == "0") ? GetPlanningCompany(accessoDatabase.m_ConnectionLocal) : GetPlanningCompany_SQL(accessoDatabase.m_ConnectionSQL);

                // Each calendar row is handled on its own, but an exception in any of them leaves
                // the loop and skips the remaining calendars.
                foreach (DataRow item in vCalendari.Rows)
                {
                    //carico i nuovi clienti
                    vUri = pWebData._mainUri + "customer/updates/primo/" + DatiAzienda.IDAzienda + "/" + "0";
                    // New web customers are loaded before the events of this calendar, so bookings
                    // that refer to them can find them in the temporary database.
                    InsertNewCustomerFromWeb(accessoDatabase.m_ConnectTemp, vUri, pWebData);
                    // Carico le Prenotazioni
                    vUri = (pWebData._mainUri + "event/primo_desktop_sync/primo/" + DatiAzienda.IDAzienda + "/" + DatiAzienda.IDAzienda + "/" + item["PLCODICE"].ToString());
                    // The GET is addressed by the company ID, given twice, and the calendar's
                    // PLCODICE, and returns the list of events still to be synchronised.
                    vListMessage = pWebData.CallAPI_SendData("", vUri, DatiAzienda.AZWToken, "", "company", "GET", false);
                    // Both the status and a non-empty body are required; on failure this calendar
                    // is skipped and nothing is disposed for it.
                    if (vListMessage[0] == "OK" && vListMessage[4].Length > 0)
                    {
                        DataTable appoDT = GetDataTableFromJsonString(vListMessage[4].ToString());
                        // Quotes become apostrophes and brackets and braces are stripped only for
                        // the log line; the original JSON is what gets parsed.
                        Log.Write(null, false, false, " ------ WEB Json Result ------ [---- " + vListMessage[4].ToString().Replace("\"", "'").Replace("[", "").Replace("]", "").Replace("{", "").Replace("}", "") + " ----", "< API >");
                        if (appoDT.Rows.Count > 0)
                        {
                            foreach (DataRow dr in appoDT.Rows)
                            {
                                // Rows typed "nothing" trigger no web call but can still supply a
                                // NextSync value in the else branch below.
                                if (dr["TypeEvents"].ToString() != "nothing") //Parte se c'e' da esegugire
                                {
                                    // These unboxing casts need the column to hold exactly Int16,
                                    // Position exactly byte and IDEvent exactly long; any other
                                    // boxed type throws and the whole run returns -1.
                                    if ((Int16)dr["NextSync"] != 0)
                                    {
                                        vResult = (Int16)dr["NextSync"];
                                    }
                                    Log.Write(null, false, false, " ------WEB ------ [---- " + dr["TypeEvents"].ToString() + " :  " + dr["IDEvent"].ToString() + " ----", "< API >");

                                    //***** parte che legge e processa i Rersource *****/
                                    // CONTROLLO SE SI DEVE AGGIUNGERE UNA NUOVA PRENOTAZIONE

                                    if ((byte)dr["Position"] == 3)
                                    {
                                        // For an insert (Position 3), the web event ID goes in the
                                        // last path segment and the one before it is "0".
                                        vUri = pWebData._mainUri + "event/primo_desktop_block/primo/" + DatiAzienda.IDAzienda + "/" + DatiAzienda.IDAzienda + "/" + item["PLCODICE"].ToString() + "/" + "0" + "/" + (long)dr["IDEvent"];
                                    }
                                    // SE SI DEVE MODIFICARE O ANCORA
                                    else if ((byte)dr["Position"] < 3)
                                    {
                                        // For Position 1 (delete) or 2 (modify), the event ID
                                        // moves one segment earlier and the last segment is "0".
                                        // For example, IDEvent 57 ends the path with ".../57/0"
                                        // here, against ".../0/57" for an insert.
                                        vUri = pWebData._mainUri + "event/primo_desktop_block/primo/" + DatiAzienda.IDAzienda + "/" + DatiAzienda.IDAzienda + "/" + item["PLCODICE"].ToString() + "/" + (long)dr["IDEvent"] + "/" + "0";
                                    }

                                    //legge le prenotazioni dal web
                                    vListMessageNew = pWebData.CallAPI_SendData("", vUri, DatiAzienda.AZWToken, "", "company", "PUT", false);
                                    // Only a successful PUT with a body is processed; otherwise
                                    // the event is dropped for this run without any further call.
                                    if (vListMessageNew[0] == "OK" && vListMessageNew[4].Length > 0)
                                    {
                                        string vJsonStringModify = vListMessageNew[4].ToString();

                                        // Each field below is read by name from the dynamic
                                        // object; a missing or non-convertible value for a numeric
                                        // field makes the conversion throw, which lands in the
                                        // catch.
                                        dynamic obj = Newtonsoft.Json.JsonConvert.DeserializeObject(vJsonStringModify);

                                        int localEventId = obj.LocalEventId;
                                        string remoteEventId = obj.RemoteEventId;
                                        System.DateTime fromDateTime = obj.StartDateTime;
                                        byte blocked = obj.Blocked;
                                        int assetId = obj.BookingId;
                                        string customerId = obj.CustomerId;
                                        double duration = obj.Duration;
                                        string eventNote = obj.EventNote;
                                        int operatorCode = obj.OperatorCode;
                                        int resourceCode = obj.ResourceCode;
                                        string treatmentId = obj.TreatmentId;
                                        double quantity = obj.Quantity;
                                        string syncState = obj.SyncState;
                                        string state = obj.State;

                                        // The object initialiser block only groups the copies; the
                                        // same values could be set on any new EventsRow.
                                        EventsRow vBookModify = new EventsRow();
                                        {
                                            vBookModify.LocalEventId = localEventId;
                                            vBookModify.RemoteEventId = remoteEventId;
                                            vBookModify.StartDateTime = fromDateTime;
                                            vBookModify.Blocked = blocked;
                                            vBookModify.BookingId = assetId;
                                            vBookModify.CustomerId = customerId;
                                            vBookModify.Duration = duration;
                                            vBookModify.EventNote = eventNote;
                                            vBookModify.OperatorCode = operatorCode;
                                            vBookModify.ResourceCode = resourceCode;
                                            vBookModify.TreatmentId = treatmentId;
                                            vBookModify.Quantity = quantity;
                                            vBookModify.SyncState = syncState;
                                            vBookModify.State = state;
                                        }

                                        //SALVO SU FILE JSON
                                        //I : Insert - M: Modify - D: Delete - P: Primo - W: Web
                                        string MyStr = "";

                                        // Insert
                                        if ((byte)dr["Position"] == 3)
                                        {
                                            // LocalEventId follows "W" and RemoteEventId follows
                                            // "P". For example, LocalEventId 15 and RemoteEventId
                                            // "230" give "Ins_W15_P230_".
                                            MyStr = "Ins_W" + vBookModify.LocalEventId.ToString() + "_P" + vBookModify.RemoteEventId.ToString() + "_";
                                            vNomeFile = MyStr;
                                        }
                                        // Modify
                                        else if ((byte)dr["Position"] == 2)
                                        {
                                            MyStr = "Mod_W" + vBookModify.LocalEventId.ToString() + "_P" + vBookModify.RemoteEventId.ToString() + "_";
                                            vNomeFile = MyStr;
                                        }
                                        // Delete
                                        else if ((byte)dr["Position"] == 1)
                                        {
                                            MyStr = "Del_W" + vBookModify.LocalEventId.ToString() + "_P" + vBookModify.RemoteEventId.ToString() + "_";
                                            vNomeFile = MyStr;
                                        }
                                        // The body was already checked non-empty, so the JSON is
                                        // saved under the prefix chosen by Position.
                                        if (vJsonStringModify != null)
                                        {
                                            Log.SaveJsonFile(vJsonStringModify, vNomeFile,false);
                                        }
                                        // Clearing the name keeps the next event from reusing this
                                        // prefix if its Position matches none of the three cases.
                                        vNomeFile = "";

                                        // Converto Json
                                        Booking vJsonBookingModify = null;
                                        // The Booking stays null when the JSON has no Booking
                                        // object, and InsertEventTempFromWeb receives that null.
                                        if (obj.Booking != null)
                                        {
                                            Booking vBookingModify = new Booking();
                                            {
                                                vBookingModify.SearchStart = obj.Booking.SearchStart;
                                                vBookingModify.SearchEnd = obj.Booking.SearchEnd;
                                                vBookingModify.Confirmed = obj.Booking.Confirmed;
                                                vBookingModify.TotalPrice = obj.Booking.TotalPrice;
                                                vBookingModify.TotalMinutes = obj.Booking.TotalMinutes;
                                            }
                                            vJsonBookingModify = vBookingModify;

                                            // A booking ID of 0 means no linked booking, so only
                                            // non-zero IDs are logged.
                                            if (vBookModify.BookingId != 0)
                                                Log.Write(null, false, false, " ------WEB BOOKING ID ------ [---- " + vBookModify.BookingId.ToString() + " :  " + dr["IDEvent"].ToString() + " ----", "< API >");
                                        }

                                        //MODIFICO LETTO DA WEB SU PRIMO
                                            if (vBookModify != null && !InsertEventTempFromWeb(vBookModify, vJsonBookingModify, accessoDatabase.m_ConnectTemp, item["PLCODICE"].ToString(), (byte)dr["Position"]))
                                            {
                                                // This branch runs when InsertEventTempFromWeb
                                                // returns false, and reports the event identifiers
                                                // back to the web with a PUT.
                                                string vMessageType = "PUT";
                                                EventsCalendar vEventNew = new EventsCalendar();

                                                // An empty RemoteEventId maps to EventID 0. A
                                                // non-numeric one makes Convert.ToInt64 throw and
                                                // ends the run with -1.
                                                if (vBookModify.RemoteEventId.Length > 0)
                                                {
                                                    vEventNew.EventID = Convert.ToInt64(vBookModify.RemoteEventId);
                                                }
                                                else if (vBookModify.RemoteEventId.Length == 0)
                                                {
                                                    vEventNew.EventID = 0;
                                                }

                                                // The web's LocalEventId becomes the server-side ID
                                                // and RemoteEventId becomes the local EventID, so
                                                // the two IDs swap roles in the reply.
                                                vEventNew.Server_EventID = vBookModify.LocalEventId;
                                                vEventNew.StartDateTime = vBookModify.StartDateTime;
                                                // An empty JSON string from Events_ToJSON means
                                                // nothing is sent for this event.
                                                string vjsonString2 = Events_ToJSON(vEventNew, vMessageType, true);
                                                if (vjsonString2.Length > 0)
                                                {
                                                    // Both IDs are cast to int for the path, so an
                                                    // EventID above int range would wrap in the URL
                                                    // while the untruncated value is still passed as the
                                                    // fourth argument.
                                                    vUri = pWebData._mainUri + "event/primo_desktop_info/primo/" + DatiAzienda.IDAzienda + "/" + DatiAzienda.IDAzienda + "/" + item["PLCODICE"].ToString() + "/" + (int)vEventNew.EventID + "/" + (int)vEventNew.Server_EventID;
                                                    // INVIO AD INTERNET
                                                    if (pWebData.CallAPI_SendData(vjsonString2, vUri, DatiAzienda.AZWToken, vEventNew.EventID.ToString(), "company", vMessageType, false)[0] == "OK")
                                                    {
                                                        // Only a successful send clears the object; a failed
                                                        // send is not retried in this run.
                                                        vEventNew = null;
                                                    }
                                                }
                                            }
                                    }
                                }
                                else if ((Int16)dr["NextSync"] != 0)
                                {
                                    // An event that needs no action can still postpone or schedule
                                    // the next sync through its NextSync value.
                                    vResult = (Int16)dr["NextSync"];
                                }
                            }
                        }
                        //EVENTSBASE
                        appoDT.Dispose();
                        // The events table is released here only on the successful GET path, after
                        // all its rows are processed.
                        appoDT = null;
                    }
                }
                //CALENDARIDT
                vCalendari.Dispose();
                // Calendars are disposed only when every calendar finished without an exception;
                // otherwise the catch is reached first.
                vCalendari = null;
            }
            catch (Exception ex)
            {
                string vErrore = "errore: " + ex.Message;
                // The exception object goes to the log together with a fixed message naming this
                // method.
                Log.Write(ex, false, true, "ERRORE: (RequestWebEventi_Imp - Proc.) - Errore in Request WebEvents", "ERRORE");
                vResult = -1;
            }
            // Callers get -1 on error, otherwise the last non-zero NextSync, or 0.
            return vResult;
        }
    }
}
