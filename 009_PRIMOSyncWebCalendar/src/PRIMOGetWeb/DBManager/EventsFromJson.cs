/*
 * Plain data classes with no logic, shaped for Json.NET: WebEventsClass wraps one EventsRow under
 * the key result, and EventsRow carries a nested Booking, with each of its fields bound by an
 * explicit JsonProperty name. EventsFromJson separately groups string identifiers into inserted,
 * deleted and modified lists.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace PRIMOGetWeb.DBManager
{
    /// <summary>
    /// Enveloppe for orginize the Inserted/Modified/Deleted funcions
    /// </summary>
    public class EventsFromJson
    {
        /// <summary>
        /// None of the three lists has an initializer, so each is null until it is assigned or
        /// filled by deserialization.
        /// </summary>
        public IList<string> Inserted { get; set; }

        public IList<string> Deleted { get; set; }

        /// <summary>
        /// Modified object
        /// </summary>
        public IList<string> Modified { get; set; }
    }

    public class WebEventsClass
    {
        /// <summary>
        /// No JsonProperty here, so Json.NET binds this property to the JSON key result.
        /// </summary>
        public EventsRow result { get; set; }
    }
    
    public class EventsRow
    {
        [JsonProperty("LocalEventId")]
        public int LocalEventId { get; set; }
        [JsonProperty("RemoteEventId")]
        public string RemoteEventId { get; set; }
        [JsonProperty("StartDateTime")]
        public DateTime StartDateTime { get; set; }
        [JsonProperty("Duration")]
        public double Duration { get; set; }
        [JsonProperty("OperatorCode")]
        public int OperatorCode { get; set; }
        [JsonProperty("ResourceCode")]
        public int ResourceCode { get; set; }
        [JsonProperty("CustomerId")]
        public string CustomerId { get; set; }
        [JsonProperty("TreatmentId")]
        public string TreatmentId { get; set; }
        [JsonProperty("Quantity")]
        public double Quantity { get; set; }
        [JsonProperty("State")]
        public string State { get; set; }
        [JsonProperty("SyncState")]
        public string SyncState { get; set; }
        [JsonProperty("Blocked")]
        public byte Blocked { get; set; }
        [JsonProperty("EventNote")]
        public string EventNote { get; set; }
        [JsonProperty("BookingId")]
        public int BookingId { get; set; }

        /// <summary>
        /// Stays null when the JSON has no Booking object.
        /// </summary>
        [JsonProperty("Booking")]
        public Booking Booking { get; set; }
    }

    public class Booking 
    {
        /// <summary>
        /// The search bounds are kept as raw strings and are not parsed into dates.
        /// </summary>
        [JsonProperty("SearchStart")]
        public string SearchStart { get; set; }

        [JsonProperty("SearchEnd")]
        public string SearchEnd { get; set; }

        [JsonProperty("Confirmed")]
        public byte Confirmed { get; set; }

        [JsonProperty("TotalPrice")]
        public int TotalPrice { get; set; }

        [JsonProperty("TotalMinutes")]
        public int TotalMinutes { get; set; }
    }
}
