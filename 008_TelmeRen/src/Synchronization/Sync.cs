using TelmeRen.GeneralHelper;
using TelmeRen.Calendar;
using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Settings;
using TelmeRen.Utils.Lib;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SQLite;

namespace TelmeRen.Synchronization
{
    /// <summary>
    /// Reads pending rows from the local SyncroEvents table and pushes them to Google Calendar
    /// through the inherited operations.
    /// </summary>
    class Sync:GCalendar
    {

        /// <summary>
        /// Avvia la sincronizzazione.
        /// </summary>
        /// <remarks> 
        /// Richiama <see cref="RetrieveEvents(string, bool)">RetrieveEvents</see> per leggere dalla tabella SyncroEvents gli appuntamenti da inserire o modificare e quelli da eliminare.
        /// </remarks>
        /// <param name="worker"></param>
        /// <param name="e"></param>
        public  void StartSync(BackgroundWorker worker, DoWorkEventArgs e)
        {
            List<CalendarEvent> eventsToInsertOrUpdate = new List<CalendarEvent>();
            List<CalendarEvent> eventsToDelete = new List<CalendarEvent>();

            var NoEvent = true;

            // Without the database file nothing is read and no summary is logged.
            if (!Helper.CheckDbExistence()) return;

			//Legge le sole appuntamenti da inserire o modificare.
			eventsToInsertOrUpdate = RetrieveEvents("SyncroEvents", false);
			var writeLog = Configuration.EnableWriteLog_Setting();
			var days = Configuration.NumberDayListLog_Setting();

			if (writeLog)
			{
				Log.Write("WRITE (eventsToInsertOrUpdate) N.: " + eventsToInsertOrUpdate.Count.ToString(), false);
			}

            //Se ci sono eventi pendenti effettua le relative operazioni.
			if (eventsToInsertOrUpdate.Count > 0)
            {
                NoEvent = false;
                // A true result is treated as a request to stop: deletions are skipped and the
                // worker is marked cancelled.
                if (SyncEvent(eventsToInsertOrUpdate))
                {
                    e.Cancel = true;
                    return;
                }
            }

            //Legge le sole appuntamenti da eliminare.
            eventsToDelete = RetrieveEvents("SyncroEvents", true);
			if (writeLog)
			{
				Log.Write("WRITE (eventsToDelete) N.: " + eventsToDelete.Count.ToString(), false);
			}

			//Se ci sono eventi pendenti effettua le relative operazioni.
			if (eventsToDelete.Count > 0)
            {
                NoEvent = false;
                if (RemoveEvent(eventsToDelete))
                {
                    e.Cancel = true;
                    return;
                }
            }

            //Se non ci sono eventi da sincronizzare lo registra nel log.
            if (NoEvent)
            {
                Log.Write("Non ci sono eventi da sincronizzare.", false);
            }

			//Scrittura LOG delle prossime attività.
			if(writeLog)
			{
				// Writes the upcoming events for the configured number of days from now.
				EventsList(DateTime.Now, days);
			}
		}

        /// <summary>
        /// Legge i record dalla tabella specificata. 
        /// </summary>
        /// <param name="tableName">Nome della tabella.</param>
        /// <param name="delete">Leggi dalla tabella (true-false): </param>
        /// <returns></returns>
        private  List<CalendarEvent> RetrieveEvents(string tableName, bool delete=false)
        {
            try
            {
                var events = new List<CalendarEvent>();
                using (var conn = new SQLiteConnection(DbConfig.ConnStr))
                {
                    conn.Open();
                    var q = "";

                    // SyncroOperation 0 marks rows to insert or update, 1 rows to delete.
                    if(!delete)
                        q = "SELECT * FROM " + tableName + " WHERE SyncroOperation = 0";
                    else
                        q = "SELECT * FROM " + tableName + " WHERE SyncroOperation = 1";

                    
                    var cmd = new SQLiteCommand(q, conn);
                    var rdr = cmd.ExecuteReader();
                    while (rdr.Read())
                    {
                        CalendarEvent calEvent = default(CalendarEvent);
                        calEvent.Id = rdr["SyncroGoogleID"].ToString();
                        calEvent.EventId = rdr["EventId"].ToString();
                        calEvent.StartDate = (DateTime)rdr["StartDate"];
                        // The stored time is round-tripped through a DateTime to keep only the
                        // time of day, e.g. "1899-12-30 09:15:00" becomes 09:15:00.
                        calEvent.StartTime = TimeSpan.Parse(DateTime.Parse(rdr["StartTime"].ToString()).ToString("HH:mm:ss"));
                        calEvent.EndDate = (DateTime)rdr["EndDate"];
                        calEvent.EndTime = TimeSpan.Parse(DateTime.Parse(rdr["EndTime"].ToString()).ToString("HH:mm:ss"));

                        calEvent.Subject = rdr["Subject"].ToString();
                        // The Location column fills the event description while the location text
                        // is built from operator and resources.
                        calEvent.Description = rdr["Location"].ToString();
                        calEvent.Location = "OPERATORE: " + rdr["Operatore"].ToString() + Environment.NewLine +" RISORSE: " + rdr["Risorse"].ToString();
                        calEvent.Operatore = rdr["Operatore"].ToString();
                        calEvent.Risorse = rdr["Risorse"].ToString();


                        calEvent.LastUpdated = (DateTime)rdr["SyncroDateTime"];
                        calEvent.SyncroOperation = rdr["SyncroOperation"].ToString();

                        events.Add(calEvent);

                    }
                }
                return events;
            }
            catch (Exception ex)
            {
                Log.Write(ex,false);
                // Read errors are logged and reported as null, not as an empty list.
                return null;
            }

        }

		/// <summary>
		/// Aggiorna le Label con le statistiche.
		/// </summary>
		public void UpdateStat()
		{
			// Adds what the last run did to the totals shown: each count is handed over once.
			ViewModelClass.Instance.EventSync += eventSync;
			ViewModelClass.Instance.EventAdded += eventAdded;
			ViewModelClass.Instance.EventUpdated += eventUpdated;
			ViewModelClass.Instance.EventDeleted += eventDeleted;
			ViewModelClass.Instance.EventConflict += eventConflict;
			ViewModelClass.Instance.EventSkip += eventSkip;
		}
	}
}
