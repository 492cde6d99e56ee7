/*
 * Holds shared fixtures for the ConnectorFE tests. Env makes one temporary working folder and
 * makes it current on first use, builds SQLite databases from shipped schema files, reads single
 * values and finds free ports. Web runs primoweb.py under python3 on such a port and waits for its
 * ready line. CwdCollection runs the tests that use these one at a time and deletes the folder at
 * the end.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Mono.Data.Sqlite;
using Xunit;

namespace ConnectorFE.Tests
{
    /// <summary>
    /// The current directory is process-wide, so tests in this collection must not run in parallel.
    /// </summary>
    [CollectionDefinition("cwd", DisableParallelization = true)]
    public class CwdCollection : ICollectionFixture<CwdCollection.Cleanup>
    {
        public sealed class Cleanup : IDisposable
        {
            /// <summary>
            /// Runs once after the last test of the collection; a failed delete is ignored.
            /// </summary>
            public void Dispose() { try { Directory.Delete(Env.Dir, true); } catch { } }
        }
    }

    /// <summary>
    /// One working folder for the whole run (Log and ExportFile paths are fixed at first use),
    /// databases made from the shipped schemas, and the web stand-in on a free port.
    /// </summary>
    static class Env
    {
        public static readonly string Dir = Path.Combine(Path.GetTempPath(), "cfe_" + Guid.NewGuid().ToString("N"));
        public static readonly string Repo;

        /// <summary>
        /// Runs on first access to Env, so relative paths such as "ExportFile" resolve inside Dir
        /// from then on.
        /// </summary>
        static Env()
        {
            Directory.CreateDirectory(Dir);
            Environment.CurrentDirectory = Dir;
            var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!File.Exists(Path.Combine(d.FullName, "stubs", "Primo", "primo.sql"))) d = d.Parent;
            Repo = d.FullName;
        }

        public static string Src(string rel) => Path.Combine(Repo, rel);

        /// <summary>Creates an SQLite file with the CREATE statements of a schema file, then runs sql.</summary>
        public static string MakeDb(string path, string schema, string sql)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            // Deleting an existing file gives each call a database that holds only the schema plus
            // sql.
            if (File.Exists(path)) File.Delete(path);
            var text = string.Join("\n", File.ReadAllLines(Src(schema)).Select(l => l.IndexOf("--") < 0 ? l : l.Substring(0, l.IndexOf("--"))));
            var creates = string.Join(";\n", text.Split(';').Select(s => s.Trim())
                .Where(s => s.StartsWith("CREATE", StringComparison.OrdinalIgnoreCase))) + ";";
            using (var c = new SqliteConnection("Data Source=" + path))
            {
                c.Open();
                // The CREATE statements and sql run as one batch, with sql last.
                using (var cmd = new SqliteCommand(creates + sql, c)) cmd.ExecuteNonQuery();
            }
            return path;
        }

        /// <summary>
        /// Returns the first column of the first row, or null when the query returns no rows.
        /// </summary>
        public static object Scalar(string db, string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + db))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) return cmd.ExecuteScalar();
            }
        }

        /// <summary>
        /// The port is released before returning so the caller can bind it.
        /// </summary>
        public static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }
    }

    /// <summary>The Primo web stand-in (stubs/PrimoWeb/primoweb.py) on a free port with its own data folder.</summary>
    sealed class Web : IDisposable
    {
        public readonly int Port = Env.FreePort();
        public readonly string Data = Path.Combine(Env.Dir, "web_" + Guid.NewGuid().ToString("N"));
        readonly Process proc;

        public Web()
        {
            var psi = new ProcessStartInfo("python3", $"\"{Env.Src("stubs/PrimoWeb/primoweb.py")}\" --port {Port} --data \"{Data}\"")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            proc = Process.Start(psi);
            // Standard error is read asynchronously and discarded, so the script cannot block on a
            // full pipe.
            proc.ErrorDataReceived += (s, e) => { };
            proc.BeginErrorReadLine();
            // Blocks until the first stdout line; if the script exits first, ReadLine gives null
            // and the assertion fails.
            Assert.StartsWith("primoweb ready", proc.StandardOutput.ReadLine());
        }

        public string Uri => $"http://127.0.0.1:{Port}/";

        /// <summary>
        /// Creates Data/ebilling/id if it is missing and returns its full path.
        /// </summary>
        public string Company(string id) => Directory.CreateDirectory(Path.Combine(Data, "ebilling", id)).FullName;

        public void Dispose()
        {
            // Waits at most five seconds for the exit; errors are ignored.
            try { proc.Kill(); proc.WaitForExit(5000); } catch { }
        }
    }
}
