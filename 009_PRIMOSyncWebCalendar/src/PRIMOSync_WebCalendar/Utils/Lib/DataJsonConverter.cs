/*
 * Json.NET converter that writes a DataTable as an object whose data array holds one array per
 * row, in column order and without column names. For rows A,B and C,D the output is
 * {"data":[["A","B"],["C","D"]]}. It is write-only: CanRead is false, so Json.NET never calls
 * ReadJson, and CanConvert accepts only the exact DataTable type, not subclasses.
 */
using System;
using System.Data;
using Newtonsoft.Json;

namespace PRIMOSync_WebCalendar.Utils.Lib
{
    public class DataJsonConverter : JsonConverter
    {
        public DataJsonConverter()
        { }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            writer.WriteStartObject();
            writer.WritePropertyName("data");
            writer.WriteStartArray();
            foreach (DataRow row in (value as DataTable).Rows)
            {
                writer.WriteStartArray();
                foreach (object item in row.ItemArray)
                {
                    writer.WriteValue(item);
                }
                writer.WriteEndArray();
            }
            writer.WriteEndArray();
            writer.WriteEndObject();
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            throw new NotSupportedException("Unnecessary because CanRead is false.");
        }

        public override bool CanRead
        {
            get { return false; }
        }

        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(DataTable);
        }
    }
}
