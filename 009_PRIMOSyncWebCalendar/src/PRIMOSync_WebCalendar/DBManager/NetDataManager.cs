/*
 * Sends JSON requests to a REST endpoint and turns each outcome into a positional list of strings.
 * It also declares plain data shapes for operator records, weekly work hours, per-date hour
 * exceptions and pauses. InizializeNetManager fills an APIStructure with the base URI from
 * ConfigLibrary and a token, then copies both into public fields that callers can pass to
 * CallAPI_SendData. CallAPI_SendData creates a new HttpClient for each call and blocks until the
 * chosen request finishes. The first entry of its result is OK, KO or ERR.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Linq;
using System.Net.Http;
using System.Text;
using PRIMOSync_WebCalendar.Utils.Lib;
using System.Net;

namespace PRIMOSync_WebCalendar.DBManager
{
    #region NETDATAMANAGER CLASS

    public class NetDataManager
    {
        #region CLASS VARIABLE

        /// <summary>
        /// Written only by InizializeNetManager, which then copies its URI and token into the
        /// public fields below.
        /// </summary>
        private APIStructure structureApi = new APIStructure();

        public string _adminToken = "YOUR_ADMIN_TOKEN";
        /// <summary>
        /// Set when the object is constructed, so the URI is readable even before
        /// InizializeNetManager runs.
        /// </summary>
        public string _mainUri = ConfigLibrary.PUBLIC_ENV.ToString();

        #endregion

        #region CLASS FUNCTION

        /// <summary>
        /// Always returns true. Calling it resets both public fields, overwriting any value a
        /// caller assigned.
        /// </summary>
        public bool InizializeNetManager()
        {

            structureApi.Main_URI = ConfigLibrary.PUBLIC_ENV.ToString();   
            structureApi.Admin_Token = "YOUR_ADMIN_TOKEN"; //ADMIN_TOKEN;

            _mainUri = structureApi.Main_URI;
            _adminToken = structureApi.Admin_Token;
            return true;
        }


        /// <summary>
        /// Result layout on success or HTTP failure: [0] OK or KO, [1] header value or empty (KO
        /// uses "---"), [2] status code name, [3] reason phrase, [4] response body or empty.
        /// pJsonData is sent only for POST and PUT; GET and DELETE ignore it.
        /// </summary>
        public List<string> CallAPI_SendData(string pJsonData, string pUriAPI, string pToken, string pId, string pclientHeader, string pHttpMethod, bool pGetTokenDetails)
        {
            HttpResponseMessage response = null;
            List<string> _retList = new List<string>();
            string myUri = pUriAPI;
            Dictionary<string, string> headers = null;

            // Logs the request before sending, so a call that hangs still leaves a trace of its
            // verb and URI.
            Log.Write(null, false, false, " - " + pHttpMethod + " - [ " + pUriAPI + " ]", "< API >");
            try
            {
                using (var client = new HttpClient())
                {
                    client.DefaultRequestHeaders.Accept.Clear();

                    // Only the exact string "company" selects the company-token header. Any other
                    // value, null included, sends pToken as admin-token.
                    if (pclientHeader != "company")
                    {
                        client.DefaultRequestHeaders.Add("admin-token", pToken);
                    }
                    else
                    {
                        client.DefaultRequestHeaders.Add("company-token", pToken);
                    }

                    // The verb is matched case-insensitively, so "post" becomes POST. An unmatched
                    // verb leaves response null, and the next line then throws into the general
                    // catch, which reports InternalServerError.
                    switch (pHttpMethod.ToString().ToUpper())
                    {
                        case ("GET"):
                            // Result blocks the calling thread, and any task failure arrives
                            // wrapped in an AggregateException. That is why the general catch
                            // looks two levels down the inner-exception chain for a message.
                            response = client.GetAsync(myUri).Result;
                            break;

                        case ("POST"):
                            response = client.PostAsync(myUri, new StringContent(pJsonData, Encoding.UTF8, "application/json")).Result;
                            break;

                        case ("PUT"):
                            response = client.PutAsync(myUri, new StringContent(pJsonData, Encoding.UTF8, "application/json")).Result;
                            break;

                        case ("DELETE"):
                            response = client.DeleteAsync(myUri).Result;
                            break;
                    }


                    if (response.IsSuccessStatusCode)
                    {
                        _retList.Add("OK");

                        // headers is declared null above, so with the code as shown this branch is
                        // skipped and slot 1 gets an empty string.
                        if (headers != null && headers.Any())
                        {
                            var itemVal = headers.FirstOrDefault().Value;
                            if (itemVal.Length > 0)
                            {
                                _retList.Add(itemVal);
                            }
                            else
                            {
                                _retList.Add("");
                            }
                        }
                        else
                        {
                            // No Header to Add
                            _retList.Add("");
                        }

                        //Next Step generate exception on exact response code
                        response.EnsureSuccessStatusCode();

                        //API Response Content Read
                        var myContent = response.Content.ReadAsStringAsync().Result;
                        _retList.Add(response.StatusCode.ToString()); //API Status Code
                        _retList.Add(response.ReasonPhrase.ToString()); //API Reason Phrase

                        // An empty body still adds an entry, so a successful result always has
                        // five entries.
                        if (myContent.ToString().Length > 0)
                        {
                            _retList.Add(myContent.ToString());
                        }
                        else
                        {
                            _retList.Add("");
                        }

                    }
                    else
                    {
                        // A non-success status is not an exception. The body is still read, so
                        // server error details reach the caller in slot 4.
                        _retList.Add("KO");
                        _retList.Add("---");
                        _retList.Add(response.StatusCode.ToString());
                        _retList.Add(response.ReasonPhrase.ToString());

                        var myContent = response.Content.ReadAsStringAsync().Result;

                        
                        if (myContent.ToString().Length > 0)
                        {
                            _retList.Add(myContent.ToString());
                        }
                        else
                        {
                            _retList.Add("");
                        }
                    }

                    client.Dispose();

                }
            }
            catch (HttpRequestException e)
            {
                // This catch adds four entries: the message in slots 1 and 3, and an empty slot 2.
                _retList.Add("ERR");
                _retList.Add(e.Message.ToString());
                _retList.Add("");
                _retList.Add(e.Message.ToString());
                Log.Write(e, true, true, pHttpMethod + "--" + _retList[1] + " - -" + myUri, "< API ERRORE >");
            }
            catch (WebException e)
            {
                // Slot 2 holds the text "No Connection" instead of a status code. The final log
                // line reads that text as the status.
                _retList.Add("ERR");
                _retList.Add(e.Message.ToString());
                _retList.Add("No Connection");
                _retList.Add(string.Format("RestHttpClient.SendRequest failed: {0}", e));
                _retList.Add(e.InnerException?.InnerException?.Message ?? e.Message);
                Log.Write(e, true, true, pHttpMethod + "--" + _retList[1] + " - StatusCode: " + _retList[2] + "**Reason Phrase: " + _retList[3] + "-" + myUri, "< API ERRORE >");

            }
            catch (ArgumentNullException e)
            {
                // Adds five entries, with empty status, reason and body, so index-based readers
                // still find five slots.
                _retList.Add("ERR");
                _retList.Add(e.Message.ToString());
                _retList.Add("");
                _retList.Add("");
                _retList.Add("");
                Log.Write(e, true, true, pHttpMethod + "--" + _retList[1] + " - NO StatusCode** NO Reason Phrase -" + myUri, "< API ERRORE >");
            }

            catch (Exception e)
            {

                _retList.Add("ERR");
                _retList.Add(e.Message.ToString());

                // Creates a response only as a holder for the synthetic 500 status and the reason
                // message. It is never sent.
                if (response == null)
                {
                    response = new HttpResponseMessage();
                }

                response.StatusCode = HttpStatusCode.InternalServerError;
                response.ReasonPhrase = e.InnerException?.InnerException?.Message ?? e.Message;

                _retList.Add(response.StatusCode.ToString());
                _retList.Add(response.ReasonPhrase.ToString());
                _retList.Add("");
                Log.Write(e, true, true, pHttpMethod + "--" + _retList[1] + " - StatusCode: " + _retList[2] + "**Reason Phrase: " + _retList[3] + "-" + myUri, "< API ERRORE >");

            }

            // Every path above adds at least four entries, so index 2 exists here. It holds the
            // status name, an empty string, or "No Connection", depending on the path.
            Log.Write(null, false, false, " - " + pHttpMethod + "-" + _retList[2] + " - [ " + pUriAPI + " - Status Code: " + _retList[2] + " ]", "< API >");
            return _retList;
        }


        #endregion





    }

    #endregion


    #region OPERATORI CLASS

    /// <summary>
    /// Plain data shape with no logic. Properties are filled by whoever deserializes or builds it.
    /// </summary>
    public class Operatori
    {
        public int Code { get; set; }
        public string Description { get; set; }
        public string Operatore_Section { get; set; }
        public string Color { get; set; }
        public bool Active { get; set; }
        public bool ViewInCalendar { get; set; }
        public int SortValue { get; set; }
        public bool AvailableForBooking { get; set; }

    }

    #endregion OPERATORI CLASS

    #region OPERATORWORKTIME CLASS

    /// <summary>
    /// One row per working day, with up to two time windows (pairs 1 and 2). Dates and times are
    /// kept as strings, so no format is checked here.
    /// </summary>
    public class OperatorWorktime
    {
        public string WorkFromDate { get; set; }
        public string Work_DayNumber { get; set; }
        public string Work_StartFrom_1 { get; set; }
        public string Work_StartTo_1 { get; set; }
        public string Work_StartFrom_2 { get; set; }
        public string Work_StartTo_2 { get; set; } 
    
    }
    #endregion OPERATORWORKTIME CLASS

    #region OPERATOREXCEPTIONS CLASS

    /// <summary>
    /// Per-date override of working hours, using the same two-window layout as OperatorWorktime.
    /// The properties are declared out of pair order, which affects only JSON field order.
    /// </summary>
    public class OperatorExceptions
    {
        public string ExpDate { get; set; }
        public string StartFrom_1 { get; set; }
        public string StartTo_2 { get; set; }
        public string StartFrom_2 { get; set; }
        public string StartTo_1 { get; set; }
    }

    #endregion OPERATOREXCEPTION CLASS

    #region OPERATOR PAUSE

    /// <summary>
    /// A single break on one date, with start and end kept as unvalidated strings.
    /// </summary>
    public class OperatorPause
    {
        public string PauseDate { get; set; }
        public string PauseFrom { get; set; }
        public string PauseTo { get; set; }
    }

    #endregion
    
}
