/*
 * Models an error body returned by an HTTP API and the admin token plus base URI for calling it.
 * Also adds an extension that reads a response body as that error shape.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using Newtonsoft.Json;
namespace PRIMOSync_WebCalendar.DBManager
{
    public class ExceptionResponse
    {
        public string Message { get; set; }
        public string ExceptionMessage { get; set; }
        public string ExceptionType { get; set; }
        public string StackTrace { get; set; }

        public ExceptionResponse InnerException { get; set; }
    }

    public class APIStructure
    {
        public string Admin_Token { get; set; }
        public string Main_URI { get; set; }
    }

    public static class HttpResponseMessageExtension
    {
        /// <summary>
        /// Reads the whole body as a string and maps it with Json.NET. Unknown keys are ignored, so
        /// a body of another shape yields null fields.
        /// </summary>
        public static async Task<ExceptionResponse> ExceptionResponse(this HttpResponseMessage httpResponseMessage)
        {
            return JsonConvert.DeserializeObject<ExceptionResponse>(await httpResponseMessage.Content.ReadAsStringAsync());
        }
    }
}
