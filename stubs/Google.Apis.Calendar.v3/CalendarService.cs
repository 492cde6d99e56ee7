// Stand-in for the Google.Apis.Calendar.v3 client library (not served): only the members that
// 008_TelmeRen calls. Built on the served Google.Apis BaseClientService; the requests call the
// Calendar v3 REST paths (calendars/{calendarId}/events, users/me/calendarList).
using System.Collections.Generic;
using Google.Apis.Discovery;
using Google.Apis.Requests;
using Google.Apis.Services;
using Google.Apis.Util;

namespace Google.Apis.Calendar.v3
{
    /// <summary>
    /// Imitates part of the Calendar v3 service. Each resource method passes a REST path and an
    /// HTTP verb into the shared base request. That base request registers the calendarId and
    /// eventId path parameters and, for event lists, six query parameters. The library's request
    /// classes accept more options than these, such as paging tokens.
    /// </summary>
    public class CalendarService : BaseClientService
    {
        public CalendarService(Initializer initializer) : base(initializer)
        {
            Events = new EventsResource(this);
            CalendarList = new CalendarListResource(this);
        }

        public override IList<string> Features => new string[0];
        public override string Name => "calendar";
        public override string BaseUri => BaseUriOverride ?? "https://www.googleapis.com/calendar/v3/";
        public override string BasePath => "calendar/v3/";
        public override string BatchUri => BaseUri.Replace("calendar/v3/", "batch/calendar/v3");
        public override string BatchPath => "batch/calendar/v3";

        public virtual EventsResource Events { get; }
        public virtual CalendarListResource CalendarList { get; }

        public class Scope
        {
            public static string Calendar = "https://www.googleapis.com/auth/calendar";
            /// <summary>
            /// Only two scopes are defined here, while the library's Scope class lists more, such
            /// as an events scope.
            /// </summary>
            public static string CalendarReadonly = "https://www.googleapis.com/auth/calendar.readonly";
        }
    }

    /// <summary>A Calendar request: its REST path, HTTP method and path/query parameters.</summary>
    public abstract class CalendarBaseServiceRequest<TResponse> : ClientServiceRequest<TResponse>
    {
        private readonly string _method, _path;

        protected CalendarBaseServiceRequest(IClientService service, string method, string path) : base(service)
        {
            _method = method;
            _path = path;
        }

        /// <summary>
        /// MethodName here is the REST path, whereas the library's generated requests give a short
        /// method name such as insert or list.
        /// </summary>
        public override string MethodName => _path;
        public override string HttpMethod => _method;
        public override string RestPath => _path;

        protected void AddParameter(string name, string type)
        {
            RequestParameters.Add(name, new Parameter { Name = name, IsRequired = type == "path", ParameterType = type });
        }
    }

    public class EventsResource
    {
        private readonly IClientService _service;
        private const string EventPath = "calendars/{calendarId}/events/{eventId}";

        public EventsResource(IClientService service)
        {
            _service = service;
        }

        public virtual EventRequest Insert(Data.Event body, string calendarId) => new EventRequest(_service, "POST", "calendars/{calendarId}/events", calendarId, null, body);
        public virtual EventRequest Update(Data.Event body, string calendarId, string eventId) => new EventRequest(_service, "PUT", EventPath, calendarId, eventId, body);
        public virtual EventRequest Get(string calendarId, string eventId) => new EventRequest(_service, "GET", EventPath, calendarId, eventId, null);
        public virtual DeleteRequest Delete(string calendarId, string eventId) => new DeleteRequest(_service, calendarId, eventId);
        public virtual ListRequest List(string calendarId) => new ListRequest(_service, calendarId);

        /// <summary>Insert, Update and Get: answer with the event.</summary>
        public class EventRequest : CalendarBaseServiceRequest<Data.Event>
        {
            private readonly Data.Event _body;

            public EventRequest(IClientService service, string method, string path, string calendarId, string eventId, Data.Event body)
                : base(service, method, path)
            {
                CalendarId = calendarId;
                EventId = eventId;
                _body = body;
                InitParameters();
            }

            [RequestParameter("calendarId", RequestParameterType.Path)]
            public virtual string CalendarId { get; private set; }

            [RequestParameter("eventId", RequestParameterType.Path)]
            public virtual string EventId { get; private set; }

            protected override object GetBody() => _body;

            protected override void InitParameters()
            {
                base.InitParameters();
                AddParameter("calendarId", "path");
                if (EventId != null) AddParameter("eventId", "path");
            }
        }

        public class DeleteRequest : CalendarBaseServiceRequest<string>
        {
            public DeleteRequest(IClientService service, string calendarId, string eventId) : base(service, "DELETE", EventPath)
            {
                CalendarId = calendarId;
                EventId = eventId;
                InitParameters();
            }

            [RequestParameter("calendarId", RequestParameterType.Path)]
            public virtual string CalendarId { get; private set; }

            [RequestParameter("eventId", RequestParameterType.Path)]
            public virtual string EventId { get; private set; }

            protected override void InitParameters()
            {
                base.InitParameters();
                AddParameter("calendarId", "path");
                AddParameter("eventId", "path");
            }
        }

        public class ListRequest : CalendarBaseServiceRequest<Data.Events>
        {
            public ListRequest(IClientService service, string calendarId) : base(service, "GET", "calendars/{calendarId}/events")
            {
                CalendarId = calendarId;
                InitParameters();
            }

            [RequestParameter("calendarId", RequestParameterType.Path)]
            public virtual string CalendarId { get; private set; }

            [RequestParameter("timeMin", RequestParameterType.Query)]
            public virtual System.DateTime? TimeMin { get; set; }

            [RequestParameter("timeMax", RequestParameterType.Query)]
            public virtual System.DateTime? TimeMax { get; set; }

            [RequestParameter("showDeleted", RequestParameterType.Query)]
            public virtual bool? ShowDeleted { get; set; }

            [RequestParameter("singleEvents", RequestParameterType.Query)]
            public virtual bool? SingleEvents { get; set; }

            [RequestParameter("maxResults", RequestParameterType.Query)]
            public virtual int? MaxResults { get; set; }

            [RequestParameter("orderBy", RequestParameterType.Query)]
            public virtual OrderByEnum? OrderBy { get; set; }

            public enum OrderByEnum
            {
                /// <summary>
                /// Only StartTime exists here, while the library's enum also has Updated.
                /// </summary>
                [StringValue("startTime")] StartTime = 0
            }

            protected override void InitParameters()
            {
                base.InitParameters();
                AddParameter("calendarId", "path");
                foreach (var name in new[] { "timeMin", "timeMax", "showDeleted", "singleEvents", "maxResults", "orderBy" })
                    AddParameter(name, "query");
            }
        }
    }

    public class CalendarListResource
    {
        private readonly IClientService _service;

        public CalendarListResource(IClientService service)
        {
            _service = service;
        }

        public virtual ListRequest List() => new ListRequest(_service);

        public class ListRequest : CalendarBaseServiceRequest<Data.CalendarList>
        {
            /// <summary>
            /// This list request takes no query parameters, unlike the library's, which accepts
            /// paging and filtering options.
            /// </summary>
            public ListRequest(IClientService service) : base(service, "GET", "users/me/calendarList")
            {
                InitParameters();
            }
        }
    }
}
