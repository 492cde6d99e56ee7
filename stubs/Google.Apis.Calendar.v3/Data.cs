// Stand-in for the Google.Apis.Calendar.v3 data classes: the JSON fields 008_TelmeRen reads or sets.
using System.Collections.Generic;
using Google.Apis.Requests;
using Newtonsoft.Json;

namespace Google.Apis.Calendar.v3.Data
{
    /// <summary>
    /// Only these fields of the event resource are mapped; the library's Event has many more, such
    /// as attendees and recurrence, and Json.NET drops those here when it reads an event.
    /// </summary>
    public class Event : IDirectResponseSchema
    {
        [JsonProperty("id")] public virtual string Id { get; set; }
        [JsonProperty("iCalUID")] public virtual string ICalUID { get; set; }
        [JsonProperty("summary")] public virtual string Summary { get; set; }
        [JsonProperty("location")] public virtual string Location { get; set; }
        [JsonProperty("description")] public virtual string Description { get; set; }
        [JsonProperty("colorId")] public virtual string ColorId { get; set; }
        [JsonProperty("status")] public virtual string Status { get; set; }
        [JsonProperty("created")] public virtual System.DateTime? Created { get; set; }
        [JsonProperty("updated")] public virtual System.DateTime? Updated { get; set; }
        [JsonProperty("start")] public virtual EventDateTime Start { get; set; }
        [JsonProperty("end")] public virtual EventDateTime End { get; set; }
        [JsonProperty("etag")] public virtual string ETag { get; set; }
    }

    public class EventDateTime : IDirectResponseSchema
    {
        [JsonProperty("date")] public virtual string Date { get; set; }
        [JsonProperty("dateTime")] public virtual System.DateTime? DateTime { get; set; }
        [JsonProperty("timeZone")] public virtual string TimeZone { get; set; }
        public virtual string ETag { get; set; }
    }

    public class Events : IDirectResponseSchema
    {
        [JsonProperty("items")] public virtual IList<Event> Items { get; set; }
        [JsonProperty("etag")] public virtual string ETag { get; set; }
    }

    public class CalendarList : IDirectResponseSchema
    {
        [JsonProperty("etag")] public virtual string ETag { get; set; }
    }
}
