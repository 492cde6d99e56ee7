using System;
using System.IO;
using Mono.Data.Sqlite;
using Xunit;

namespace TelmeRen.Tests
{
    /// <summary>
    /// The program reads its files from the current directory and keeps the paths it built the
    /// first time (log, staging file), so all tests share one program folder as current directory.
    /// The program's WPF application (its log goes through the dispatcher) is the WpfOnMono stand-in.
    /// </summary>
    public sealed class ProgramFolder : IDisposable
    {
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "telmeren_" + Guid.NewGuid().ToString("N"));
        private readonly string _oldDir = Environment.CurrentDirectory;
        private readonly System.Windows.Application _app = new System.Windows.Application();

        public ProgramFolder()
        {
            Directory.CreateDirectory(Path.Combine(Dir, "DB"));
            Environment.CurrentDirectory = Dir;
        }

        /// <summary>Makes a Primo database from stubs/Primo/primo.sql plus the given SQL.</summary>
        public string PrimoDb(string sql)
        {
            string file = Path.Combine(Dir, Guid.NewGuid().ToString("N") + ".mdb");
            string schema = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "Primo", "primo.sql");
            Exec(file, File.ReadAllText(schema) + sql);
            return file;
        }

        public static object Exec(string file, string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + file))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) return cmd.ExecuteScalar();
            }
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = _oldDir;
            _app.Shutdown();
            SqliteConnection.ClearAllPools();
            System.Data.SQLite.SQLiteConnection.ClearAllPools();
            try { Directory.Delete(Dir, true); } catch (IOException) { }
        }
    }

    [CollectionDefinition("Program folder")]
    public class ProgramFolderCollection : ICollectionFixture<ProgramFolder> { }
}
