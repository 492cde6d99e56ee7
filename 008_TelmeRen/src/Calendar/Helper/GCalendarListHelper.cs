/*
 * Wraps Google Calendar v3 calls on the primary calendar of the account returned by
 * Auth.GoogleService: inserting, replacing, deleting, reading and listing events. Each method gets
 * its own service object, so no state is kept in the class between calls. Insert and update build
 * an Event from a CalendarEvent, with the colour of the category currently selected in
 * ViewModelClass.Instance and the Europe/Rome time zone. An HttpRequestException cancels the main
 * window's background worker and is logged, and the method returns a failure value (false, null or
 * a default EventInfo). Other exceptions are only logged, except in GetDeletedEntry, which catches
 * nothing.
 */
using Google.Apis.Calendar.v3;
using Google.Apis.Calendar.v3.Data;
using TelmeRen.Authentication;
using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Utils.Lib;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TelmeRen.Calendar.Helper
{
    public class GCalendarListHelper {

        /// <summary>
        /// Sends the CalendarEvent's own Id in the body, so the event is stored under that id
        /// rather than one Google generates. Any API rejection of the request ends in the general
        /// catch and returns false.
        /// </summary>
        public bool AddEvent(CalendarEvent @event)
        {
            try
            {
                var service = Auth.GoogleService();

                // The colour comes from the globally selected category, not from the event. If
                // SelectedCategory is null, the NullReferenceException is caught below and the
                // method returns false.
                string colorNumber = ViewModelClass.Instance.SelectedCategory.ColorNumber;

                var newEvent = new Event()
                {
                    Id = @event.Id,
                    Summary = @event.Subject,
                    Location = @event.Location,
                    Description = @event.Description,
                    ColorId = colorNumber,
                    Start = new EventDateTime()
                    {
                        DateTime = (@event.StartDate + @event.StartTime),
                        TimeZone = "Europe/Rome",
                    },
                    End = new EventDateTime()
                    {
                        DateTime = (@event.EndDate + @event.EndTime),
                        TimeZone = "Europe/Rome",
                    },

                };

                // The returned event is not read. Success means only that Execute did not throw.
                var recurringEvent = service.Events.Insert(newEvent, "primary").Execute();
                return true;

            }
            catch (System.Net.Http.HttpRequestException e)
            {
                // On a connection failure the main window's background worker is cancelled before
                // the error is logged, and the caller gets false.
                MainWindow.AppWindow.worker.CancelAsync();
                Log.Write(e, false);
                Log.Write("Connessione assente.", false);
                return false;
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
                return false;
            }

        }



        /// <summary>
        /// Returns true when the event was deleted, when it was already cancelled and when it was
        /// never found. It returns false only through the outer catch blocks.
        /// </summary>
        public bool DeleteEvent(String id)
        {
            try {
                // This runs the existence check first. Only a not-found answer reports the event
                // as absent; any other error reaches the catch blocks below.
                var service = Auth.GoogleService();

                // A default EventInfo has Exist and Deleted both false. It stays that way when the
                // Get call answers NotFound or Gone.
                EventInfo eventInfo = default(EventInfo);
                try
                {
                    var existing = service.Events.Get("primary", id).Execute();
                    eventInfo.Exist = true;
                    eventInfo.Deleted = existing.Status == "cancelled";
                }
                catch (Google.GoogleApiException gex)
                {
                    // Both 404 and 410 count as absent. Any other status is rethrown to the outer
                    // catch, so the method returns false.
                    if (gex.HttpStatusCode != System.Net.HttpStatusCode.NotFound
                        && gex.HttpStatusCode != System.Net.HttpStatusCode.Gone)
                    {
                        throw;
                    }
                }

                if (eventInfo.Exist)
                {
                    // An event whose Status is "cancelled" is already deleted on the server. No
                    // Delete request is sent for it, and the method still returns true.
                    if (!eventInfo.Deleted) {
                        service.Events.Delete("primary", id).Execute();
                        Log.Write("Evento: " + id + " rimosso con successo!", false);
                    }


                }
                else
                {
                    Log.Write("Evento: " + id + " non esistente su Google Calendar!", false);
                }

                return true;

            }
            catch (System.Net.Http.HttpRequestException e)
            {
                MainWindow.AppWindow.worker.CancelAsync();
                Log.Write(e, false);
                Log.Write("Connessione assente.", false);
                return false;
            }
            catch (Exception ex)
            {
               Log.Write(ex, false);
                return false;
            }

        }

        /// <summary>
        /// Update replaces the whole stored event with this object. Fields left unset here are not
        /// carried over from the old version. The id travels only as the path argument, not in the
        /// body.
        /// </summary>
        public Boolean UpdateEvent(CalendarEvent @event)
        {
            try
            {
                var service = Auth.GoogleService();

                string colorNumber = ViewModelClass.Instance.SelectedCategory.ColorNumber;

                var newEvent = new Event()
                {
                    Summary = @event.Subject,
                    Location = @event.Location,
                    Description = @event.Description,
                    ColorId = colorNumber,
                    Start = new EventDateTime()
                    {
                        DateTime = (@event.StartDate + @event.StartTime),
                        TimeZone = "Europe/Rome",
                    },
                    End = new EventDateTime()
                    {
                        DateTime = (@event.EndDate + @event.EndTime),
                        TimeZone = "Europe/Rome",
                    },

                };

                var recurringEvent = service.Events.Update(newEvent, "primary", @event.Id).Execute();
                return true;

            }
            catch (System.Net.Http.HttpRequestException e)
            {
                MainWindow.AppWindow.worker.CancelAsync();
                Log.Write(e, false);
                Log.Write("Connessione assente.", false);
                return false;
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
                return false;
            }
        }

        /// <summary>
        /// Writes events to the log and returns nothing. The window is askDate plus or minus
        /// numberDay days: askDate on the 10th with numberDay 3 queries from the 7th to the 13th.
        /// </summary>
        public void EventsList(DateTime askDate, int numberDay)
        {

            try {
                CalendarService service = Auth.GoogleService();

                DateTime from = askDate.AddDays(-numberDay);
                DateTime to = askDate.AddDays(numberDay);
                EventsResource.ListRequest request = service.Events.List("primary");
                request.TimeMin = from;
                request.TimeMax = to;
                // ShowDeleted includes cancelled events. SingleEvents expands recurring events
                // into their single instances, which ordering by StartTime requires. Only the
                // first page of at most 50 items is read.
                request.ShowDeleted = true;
                request.SingleEvents = true;
                request.MaxResults = 50;
                request.OrderBy = EventsResource.ListRequest.OrderByEnum.StartTime;

                var events = request.Execute();

                Log.Write("******** Eventi - Richiesta dal " + from + " al " + to + "", true);
                if (events.Items != null && events.Items.Count > 0)
                {
                    string text = "    *************************************** " + Environment.NewLine;

                    foreach (var eventItem in events.Items)
                    {
                        String when = eventItem.Start.DateTime.ToString();

                        // Each event's block starts from a fresh string.
                        text = "\t\t\t\t<<INIZIO>> *************************************** </>" + Environment.NewLine;
                        text += " /**ICalUID: " + eventItem.ICalUID.ToString() + " (ID: " + eventItem.Id.ToString() + ")" + Environment.NewLine;
                        text += " /**Created: " + eventItem.Created.ToString() + Environment.NewLine;
                        text += " /**Start: " + eventItem.Start.DateTime.ToString() + Environment.NewLine;
                        text += " /**End: " + eventItem.End.DateTime.ToString() + Environment.NewLine;
                        text += " /**Updated: " + eventItem.Updated.ToString() + Environment.NewLine;
                        // Summary, Description and Location are guarded against null. A null in
                        // the fields converted above them, or in Status, throws and ends the whole
                        // listing through the general catch.
                        text += " /**Status: " + eventItem.Status.ToString() + Environment.NewLine;
                        text += " /**Summary: " + (String.IsNullOrEmpty(eventItem.Summary) ? "" : eventItem.Summary.ToString()) + Environment.NewLine;
                        text += " /**Description: " + (String.IsNullOrEmpty(eventItem.Description) ? "" : eventItem.Description.ToString()) + Environment.NewLine;
                        text += " /**Location: " + (String.IsNullOrEmpty(eventItem.Location) ? "" : eventItem.Location.ToString()) + Environment.NewLine;

                        // All-day events carry Start.Date instead of Start.DateTime, so the date
                        // string is taken as a fallback.
                        if (String.IsNullOrEmpty(when))
                        {
                            when = eventItem.Start.Date;
                        }
                        if (String.IsNullOrEmpty(text))
                        {
                            text = " /**ICalUID:" + eventItem.ICalUID.ToString() + " (ID: " + eventItem.Id.ToString() + ")";
                        }
                        text += "\t\t\t\t <<//FINE>> *************************************** </>";

                        Log.Write(text + "", true);
                        text = "";
                    }
                    Log.Write("******** FINE Eventi - Richiesta dal " + from + " al " + to + ":", true);




                }
                else
                {
                    // Reached when Items is null or empty.
                    Log.Write("******** Nessun Evento nel periodo.", true);
                }


            }
            catch (System.Net.Http.HttpRequestException e)
            {
                MainWindow.AppWindow.worker.CancelAsync();
                Log.Write(e, false);
                Log.Write("Connessione assente.", true);
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
            }

        }


       
        /// <summary>
        /// Exist is true only when the Get call succeeds, and LastUpdated is copied from the
        /// server's Updated stamp. A cancelled status also sets Deleted.
        /// </summary>
        public EventInfo CheckExistence(String id)
        {
            try {
                var service = Auth.GoogleService();

                var query = service.CalendarList.List().Execute();

                var list = service.Events.Get("primary", id).Execute();

                EventInfo result = default(EventInfo);
                result.Exist = true;
                // A missing Updated value throws here and falls into the general catch.
                result.LastUpdated = list.Updated.Value;

                if (list.Status == "cancelled")
                {
                    result.Deleted = true;
                }

                return result;

            }
            catch (System.Net.Http.HttpRequestException e)
            {
                MainWindow.AppWindow.worker.CancelAsync();
                Log.Write(e, false);
                Log.Write("Connessione assente.", false);

                // A connection failure returns the same default, with Exist false, as a not-found
                // event or any other error.
                EventInfo result = default(EventInfo);
                return result;
                
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
                EventInfo result = default(EventInfo);
                result.Exist = false;

                return result;
            }
        }


        /// <summary>
        /// Returns null on every exception, a not-found id included. Callers cannot tell a missing
        /// event from a network failure.
        /// </summary>
        public Event GetEvent(String id)
        {
            try
            {
                var service = Auth.GoogleService();

                var list = service.Events.Get("primary", id).Execute();

                return list;

            }
            catch (System.Net.Http.HttpRequestException e)
            {
                MainWindow.AppWindow.worker.CancelAsync();
                Log.Write(e, false);
                Log.Write("Connessione assente.", false);
                return null;

            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
                return null;
            }
        }


        /// <summary>
        /// Lists the first page of primary-calendar events, cancelled ones included, and writes
        /// each id to the console. It prints further details only for one fixed id. There is no try
        /// block, so any exception reaches the caller.
        /// </summary>
        public void GetDeletedEntry()
        {
            
            var service = Auth.GoogleService();

            EventsResource.ListRequest request = service.Events.List("primary");
            request.ShowDeleted = true;

            var list = request.Execute();


            foreach (var listItem in list.Items)
            {
                Console.WriteLine(listItem.Id);

                if(listItem.Id == "d20160105fd19909")
                {
                    Console.WriteLine("Evento => [ID]" + listItem.Id);
                    Console.WriteLine("descrizione => "+listItem.Description);
                    // Start.Date is set only for all-day events. For timed events this prints an
                    // empty line.
                    Console.WriteLine(listItem.Start.Date);
                }
                

            }


        }

    }
}
