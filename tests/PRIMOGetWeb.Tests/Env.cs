using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using Mono.Data.Sqlite;
using PRIMOSync_WebCalendar;
using PRIMOSync_WebCalendar.DBManager;
using PRIMOSync_WebCalendar.Utils.Lib;
using Xunit;

namespace PRIMOGetWeb.Tests
{
    [CollectionDefinition("cwd", DisableParallelization = true)]
    public class CwdCollection : ICollectionFixture<CwdCollection.Cleanup>
    {
        public sealed class Cleanup : IDisposable
        {
            public void Dispose() { try { Directory.Delete(Env.Root, true); } catch { } }
        }
    }

    /// <summary>
    /// One Primo root for the whole run, laid out as the program expects (ROOT\Primo.exe,
    /// ROOT\ParGen.cnf, ROOT\DB\Primo.mdb, ROOT\PRIMOGetWeb\bin\...); the current directory is the
    /// program's folder, as when it runs (Log, LogEvents and its config files are read from there).
    /// </summary>
    static class Env
    {
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "pgw_" + Guid.NewGuid().ToString("N"));
        public static readonly string Bin = Path.Combine(Root, "PRIMOGetWeb", "bin");
        public static readonly string Repo;

        static Env()
        {
            var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!File.Exists(Path.Combine(d.FullName, "stubs", "Primo", "primo.sql"))) d = d.Parent;
            Repo = d.FullName;
            Directory.CreateDirectory(Path.Combine(Bin, "DB"));
            foreach (var f in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
                File.Copy(f, Path.Combine(Bin, Path.GetFileName(f)));
            File.Copy(Path.Combine(Bin, "Primo.exe"), Path.Combine(Root, "Primo.exe"));
            File.WriteAllText(Path.Combine(Root, "ParGen.cnf"), File.ReadAllText(Path.Combine(Repo, "stubs", "Primo", "ParGen.cnf")).Replace("@ROOT@", Root));
            Environment.CurrentDirectory = Bin;
            // Opens this process's X display before any program of the tests: the X server resets when its
            // last client leaves, and a connection made during the reset fails.
            new System.Windows.Forms.Control().Dispose();
        }

        public static string Db => Path.Combine(Root, "DB", "Primo.mdb");
        public static string TempDb => Path.Combine(Bin, "DB", "WebPlan.mdb");

        /// <summary>A new SQLite file with the CREATE statements of a schema file, then sql.</summary>
        public static void MakeDb(string path, string schema, string sql = "")
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            if (File.Exists(path)) File.Delete(path);
            using (var c = new SqliteConnection("Data Source=" + path))
            {
                c.Open();
                var text = string.Join("\n", File.ReadAllLines(Path.Combine(Repo, schema)).Select(l => l.IndexOf("--") < 0 ? l : l.Substring(0, l.IndexOf("--"))));
                var creates = string.Concat(text.Split(';').Where(t => t.Trim().StartsWith("CREATE")).Select(t => t + ";"));
                using (var cmd = new SqliteCommand(creates + sql, c)) cmd.ExecuteNonQuery();
            }
        }

        public static object Scalar(string db, string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + db))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) return cmd.ExecuteScalar();
            }
        }

        /// <summary>
        /// The state ParseDB leaves once the company is active: both databases connected, the
        /// company read, the web address set, and a knock within the hour.
        /// </summary>
        public static void Activated(Web web, string sql = "")
        {
            MakeDb(Db, "stubs/Primo/primo.sql", sql);
            MakeDb(TempDb, "009_PRIMOSyncWebCalendar/src/WebPlan.sql");
            ConfigLibrary.PUBLIC_ENV = web.Uri;
            PrimoParser.TypeDB = "0";
            PrimoParser.MOD_OFFICE = "F";
            typeof(PrimoParser).GetField("lastAzienda", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, "START");
            var data = (WDataManager)typeof(PrimoParser).GetField("accessoDatabase", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            data.ConnectData(Db);
            data.ConnectTempData(TempDb);
            PrimoParser.DatiAzienda = data.ReturnIDAZIENDA(data.m_ConnectionLocal, "START");
            PrimoParser.nomeFileDatabaseTemp = TempDb;
            FrmSyncWebCalendar.LastHourKnock = DateTime.Now;
        }

        public static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        public static object Call(object target, string method, params object[] args) =>
            target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).Invoke(target, args);

        public static T Field<T>(object target, string name) =>
            (T)target.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(target);
    }

    /// <summary>The Primo web stand-in (stubs/PrimoWeb/primoweb.py) on a free port with its own data folder.</summary>
    sealed class Web : IDisposable
    {
        public readonly int Port = Env.FreePort();
        public readonly string Data = Path.Combine(Env.Root, "web_" + Guid.NewGuid().ToString("N"));
        readonly Process proc;

        public Web()
        {
            var psi = new ProcessStartInfo("python3", $"\"{Path.Combine(Env.Repo, "stubs", "PrimoWeb", "primoweb.py")}\" --port {Port} --data \"{Data}\"")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            proc = Process.Start(psi);
            proc.ErrorDataReceived += (s, e) => { if (e.Data != null) lock (Requests) Requests.Add(e.Data); };
            proc.BeginErrorReadLine();
            Assert.StartsWith("primoweb ready", proc.StandardOutput.ReadLine());
        }

        public readonly System.Collections.Generic.List<string> Requests = new System.Collections.Generic.List<string>();

        public string Uri => $"http://127.0.0.1:{Port}/";

        public Newtonsoft.Json.Linq.JObject Store =>
            Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(Data, "store.json")));

        public void Dispose()
        {
            try { proc.Kill(); proc.WaitForExit(5000); } catch { }
        }
    }
}
