/*
 * Holds an error body: message, exception type and stack trace. InnerException nests the same
 * shape, so a chain of causes can be kept to any depth.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using Newtonsoft.Json;
namespace ConnectorFE.DBManager
{
    public class ExceptionResponse
    {
        public string Message { get; set; }
        public string ExceptionMessage { get; set; }
        public string ExceptionType { get; set; }
        public string StackTrace { get; set; }

        public ExceptionResponse InnerException { get; set; }
    }
}
