using System;

namespace TelmeRen.Calendar
{
    /// <summary>
    /// One staged appointment read from SyncroEvents: Id is the Google event id (SyncroGoogleID),
    /// SyncroOperation "0" inserts or updates it, "1" deletes it.
    /// </summary>
    public struct CalendarEvent
    {
        public string Id;
        public string EventId;
        public DateTime StartDate;
        public TimeSpan StartTime;
        public DateTime EndDate;
        public TimeSpan EndTime;
        public string Subject;
        public string Description;
        public string Location;
        public string Operatore;
        public string Risorse;
        public DateTime LastUpdated;
        public string SyncroOperation;
    }

    /// <summary>What Google Calendar holds for an event id.</summary>
    public struct EventInfo
    {
        public bool Exist;
        public bool Deleted;
        public DateTime LastUpdated;
    }
}
