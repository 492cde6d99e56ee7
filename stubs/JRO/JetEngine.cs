// Stand-in for JRO.JetEngine (Microsoft Jet and Replication Objects 2.6, a Windows COM library),
// which mono can't create. CompactDatabase compacts the database of the Jet stand-in (an SQLite
// file) into a new file with VACUUM INTO, as Jet writes a compacted copy; like Jet, it fails when
// the destination already exists.
using System;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace JRO
{
    public class JetEngine
    {
        public void CompactDatabase(string SourceConnection, string Destconnection)
        {
            string src = DataSource(SourceConnection), dst = DataSource(Destconnection);
            if (!File.Exists(src)) throw new FileNotFoundException("Could not find file '" + src + "'.", src);
            if (File.Exists(dst)) throw new IOException("Database '" + dst + "' already exists.");
            using (var conn = new SqliteConnection("Data Source=" + src))
            using (var cmd = conn.CreateCommand())
            {
                conn.Open();
                cmd.CommandText = "VACUUM INTO @dst";
                cmd.Parameters.AddWithValue("@dst", dst);
                cmd.ExecuteNonQuery();
            }
        }

        static string DataSource(string connection)
        {
            Match m = Regex.Match(connection ?? "", @"Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ArgumentException("No Data Source in the connection string.");
            return m.Groups[1].Value.Trim().Replace('\\', '/');
        }
    }
}
