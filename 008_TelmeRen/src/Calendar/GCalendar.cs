using System;
using System.Collections.Generic;
using TelmeRen.Calendar.Helper;
using TelmeRen.Utils.Lib;

namespace TelmeRen.Calendar
{
    /// <summary>
    /// Pushes staged events to the primary Google calendar through GCalendarListHelper and counts
    /// what it did. Each counter is handed over once: reading it returns the count since the last
    /// read and starts it again from zero.
    /// </summary>
    public class GCalendar
    {
        private readonly GCalendarListHelper _helper = new GCalendarListHelper();
        private readonly int[] _counters = new int[6];

        private int Take(int index)
        {
            int value = _counters[index];
            _counters[index] = 0;
            return value;
        }

        protected int eventSync => Take(0);
        protected int eventAdded => Take(1);
        protected int eventUpdated => Take(2);
        protected int eventDeleted => Take(3);
        protected int eventConflict => Take(4);
        protected int eventSkip => Take(5);

        /// <summary>True when the user asked to stop the running synchronization.</summary>
        private static bool StopRequested => MainWindow.AppWindow != null && MainWindow.AppWindow.worker.CancellationPending;

        /// <summary>
        /// Adds the events Google does not have and updates the others; an event changed on Google
        /// after it was staged is counted as a conflict and overwritten with Primo's copy.
        /// Returns true when the run must stop.
        /// </summary>
        public bool SyncEvent(List<CalendarEvent> events)
        {
            foreach (var ev in events)
            {
                if (StopRequested) return true;

                EventInfo info = _helper.CheckExistence(ev.Id);
                bool done;
                if (!info.Exist)
                {
                    done = _helper.AddEvent(ev);
                    if (done) _counters[1]++;
                }
                else
                {
                    if (info.LastUpdated > ev.LastUpdated)
                    {
                        _counters[4]++;
                        Log.Write("Evento: " + ev.Id + " modificato su Google Calendar dopo l'ultima sincronizzazione.", false);
                    }
                    done = _helper.UpdateEvent(ev);
                    if (done) _counters[2]++;
                }

                if (done) _counters[0]++;
                else _counters[5]++;
            }
            return StopRequested;
        }

        /// <summary>Deletes the events from Google. Returns true when the run must stop.</summary>
        public bool RemoveEvent(List<CalendarEvent> events)
        {
            foreach (var ev in events)
            {
                if (StopRequested) return true;

                if (_helper.DeleteEvent(ev.Id))
                {
                    _counters[3]++;
                    _counters[0]++;
                }
                else
                {
                    _counters[5]++;
                }
            }
            return StopRequested;
        }

        /// <summary>Writes to the log the events from askDate-days to askDate+days.</summary>
        public void EventsList(DateTime askDate, int days)
        {
            _helper.EventsList(askDate, days);
        }
    }
}
