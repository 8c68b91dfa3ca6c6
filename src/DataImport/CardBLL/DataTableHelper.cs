using System.Data;
using Newtonsoft.Json.Linq;

namespace DataImport.CardBLL
{
    public static class DataTableHelper
    {
        /// <summary>
        /// A JSON array of objects becomes one row per object, with one text column per property
        /// (in order of first appearance). A null value stays DBNull.
        /// </summary>
        public static DataTable JsonToTable(string json)
        {
            DataTable table = new DataTable();
            JArray array = JArray.Parse(json);
            foreach (JObject obj in array)
            {
                foreach (JProperty p in obj.Properties())
                {
                    if (!table.Columns.Contains(p.Name)) table.Columns.Add(p.Name, typeof(string));
                }
            }
            foreach (JObject obj in array)
            {
                DataRow row = table.NewRow();
                foreach (JProperty p in obj.Properties())
                {
                    if (p.Value.Type != JTokenType.Null)
                    {
                        row[p.Name] = p.Value.Type == JTokenType.String ? (string)p.Value : p.Value.ToString(Newtonsoft.Json.Formatting.None);
                    }
                }
                table.Rows.Add(row);
            }
            return table;
        }
    }
}
