/*
 * Adds an async extension that reads an HTTP response body as text and parses it into an
 * ExceptionResponse.
 */
using System.Net.Http;
using System.Threading.Tasks;
using Newtonsoft.Json;

namespace ConnectorFE.DBManager
{
    public static class HttpResponseMessageExtension
    {
        //https://docs.microsoft.com/en-us/aspnet/web-api/overview/advanced/calling-a-web-api-from-a-net-client
        public static async Task<ExceptionResponse> ExceptionResponse(this HttpResponseMessage httpResponseMessage)
        {
            // The full body is buffered into one string before parsing, and a body that is not
            // valid JSON makes the deserializer throw.
            return JsonConvert.DeserializeObject<ExceptionResponse>(await httpResponseMessage.Content.ReadAsStringAsync());
        }
    }
}
