/*
 * Gives each test a SQLite file named Primo.mdb in its own temp folder, created by running the
 * whole stubs/Primo/primo.sql script at construction. Exec and Scalar each open and close their
 * own connection per call, so no connection is kept between calls. Dispose clears the connection
 * pool before deleting the folder.
 */
using System;
using System.IO;
using Mono.Data.Sqlite;

namespace ExportGoogleEventClass.Tests
{
    /// <summary>A Primo database file made from stubs/Primo/primo.sql, deleted on Dispose.</summary>
    public sealed class PrimoDb : IDisposable
    {
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "egdb_" + Guid.NewGuid().ToString("N"));
        public string Path_ => Path.Combine(Dir, "Primo.mdb");

        public PrimoDb()
        {
            Directory.CreateDirectory(Dir);
            // The script is found five levels above the test output folder, so this path depends
            // on where the build puts its output.
            var sql = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "Primo", "primo.sql");
            Exec(File.ReadAllText(sql));
        }

        public void Exec(string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + Path_))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) cmd.ExecuteNonQuery();
            }
        }

        public object Scalar(string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + Path_))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) return cmd.ExecuteScalar();
            }
        }

        public void Dispose()
        {
            // Pooled connections may still hold the file; clearing the pool first lets the folder
            // be deleted.
            SqliteConnection.ClearAllPools();
            Directory.Delete(Dir, true);
        }
    }
}
