/*
 * Builds throwaway fixtures for the BralaVel tests. Env makes a fresh SQLite database from the
 * shared schema's CREATE statements plus the test's rows, installs it as App's process-wide
 * document and database manager, opens the connection, and copies an empty ptData.s3db to where
 * the program reads it. Gateway runs gateway.py under python3 on a free loopback port, points
 * SMSTREND_URL at it and waits until it accepts connections. SmtpListener answers SMTP sessions on
 * a loopback port with fixed replies and records every line it receives. Each type is meant for a
 * using block, and its Dispose undoes its global state and files.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using BralaVel.DbMngr;
using BralaVel.Utility;
using Mono.Data.Sqlite;
using Xunit;

namespace BralaVel.Tests
{
    /// <summary>App.g_cDoc and App.g_cDbMngr are process-wide, and ptData.s3db sits beside the program: one test at a time.</summary>
    [CollectionDefinition("app", DisableParallelization = true)]
    public class AppCollection { }

    /// <summary>
    /// A Primo database per test (the CREATE statements of stubs/Primo/primo.sql and the test's rows), opened by
    /// the part through the Jet stand-in as the current document, and the part's empty ptData.s3db copied
    /// beside the program. The program's log goes next to the tests.
    /// </summary>
    sealed class Env : IDisposable
    {
        /// <summary>
        /// Set once by the static constructor to the nearest ancestor of the base directory that
        /// holds stubs/Primo/primo.sql; Gateway also builds its script path from it.
        /// </summary>
        public static readonly string Repo;
        /// <summary>
        /// The GUID in "N" format (32 hex digits, no hyphens) gives each Env its own folder.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "bv_" + Guid.NewGuid().ToString("N"));
        // ptData.s3db where the program looks for it (BaseDirectory + name).
        public readonly string PrimoFile, PtData = AppDomain.CurrentDomain.BaseDirectory + "ptData.s3db";

        static Env()
        {
            // Climbs parent folders until the schema is found; if no ancestor has it, d becomes
            // null and the type initializer throws.
            var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!File.Exists(Path.Combine(d.FullName, "stubs", "Primo", "primo.sql"))) d = d.Parent;
            Repo = d.FullName;
            // Runs once per process, so every Env writes to the same PTLogs.txt beside the test
            // binaries.
            PTLogManager.InitLogManager(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PTLogs.txt"), "10MB");
        }

        /// <summary>
        /// rows runs in the same batch as the CREATE statements, after them, so it can insert into
        /// any schema table; an empty string leaves only empty tables.
        /// </summary>
        public Env(string rows)
        {
            Directory.CreateDirectory(Dir);
            PrimoFile = Path.Combine(Dir, "Primo.mdb");
            // Cuts each line at its first "--" so that a line comment cannot swallow the following
            // statement once the lines are joined; a "--" inside a string literal is cut too.
            var text = string.Join("\n", File.ReadAllLines(Path.Combine(Repo, "stubs", "Primo", "primo.sql"))
                .Select(l => l.IndexOf("--") < 0 ? l : l.Substring(0, l.IndexOf("--"))));
            // Only pieces starting with CREATE (any case) are kept; "CREATE TABLE A(x);INSERT INTO
            // A VALUES(1);" becomes "CREATE TABLE A(x);" followed by rows.
            Exec(PrimoFile, string.Join(";\n", text.Split(';').Select(s => s.Trim())
                .Where(s => s.StartsWith("CREATE", StringComparison.OrdinalIgnoreCase))) + ";" + rows);
            // Overwrite is on, so a copy left by an earlier test is replaced by the empty one.
            File.Copy(Path.Combine(Repo, "010_BralaVel", "src", "ptData.s3db"), PtData, true);
            // The connection string's Data Source is PrimoFile, so the manager opens the file just
            // built.
            App.g_cDoc = new CPTDocument
            {
                CsDBType = "0",
                CsConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + PrimoFile + ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            };
            App.g_cDbMngr = new CPTDBPrimoMngr();
            // A failed open fails the test in its constructor, before the test body runs.
            Assert.True(App.g_cDbMngr.OpenMsAccConnection());
        }

        /// <summary>
        /// Each call opens and disposes its own connection and runs the whole sql batch with one
        /// ExecuteNonQuery.
        /// </summary>
        public static void Exec(string file, string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + file))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns one object[] per row, with the values in select-list order; no matching rows
        /// gives an empty list.
        /// </summary>
        public static List<object[]> Rows(string file, string sql)
        {
            var rows = new List<object[]>();
            using (var c = new SqliteConnection("Data Source=" + file))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c))
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) { var v = new object[r.FieldCount]; r.GetValues(v); rows.Add(v); }
            }
            return rows;
        }

        public List<object[]> Primo(string sql) { return Rows(PrimoFile, sql); }

        public List<object[]> Local(string sql) { return Rows(PtData, sql); }

        /// <summary>
        /// Closes the manager's connection before clearing the globals, then clears the pools so no
        /// pooled handle keeps the files open; if the folder delete throws, the ptData delete is
        /// skipped and the error is ignored.
        /// </summary>
        public void Dispose()
        {
            App.g_cDbMngr.CloseMsAccConnection();
            App.g_cDoc = null;
            App.g_cDbMngr = null;
            SqliteConnection.ClearAllPools();
            try { Directory.Delete(Dir, true); File.Delete(PtData); } catch { }
        }
    }

    /// <summary>The SMS gateway stand-in (stubs/SMStrend/gateway.py) on a free 127.0.0.1 port, with the given accounts.</summary>
    sealed class Gateway : IDisposable
    {
        private readonly Process m_cProc;
        /// <summary>
        /// GetTempFileName creates an empty file right away; the constructor overwrites it with the
        /// accounts JSON.
        /// </summary>
        private readonly string m_csAccounts = Path.GetTempFileName();

        public Gateway(string csAccountsJson)
        {
            File.WriteAllText(m_csAccounts, csAccountsJson);
            var cFree = new TcpListener(IPAddress.Loopback, 0);
            cFree.Start();
            int nPort = ((IPEndPoint)cFree.LocalEndpoint).Port;
            cFree.Stop();
            // The script receives its quoted path, then the port, then the quoted accounts file
            // path.
            m_cProc = Process.Start(new ProcessStartInfo("python3", "\"" + Path.Combine(Env.Repo, "stubs", "SMStrend", "gateway.py") + "\" " + nPort + " \"" + m_csAccounts + "\"") { UseShellExecute = false });
            // This is process-wide, so the code under test reaches this script until Dispose
            // clears the variable.
            Environment.SetEnvironmentVariable("SMSTREND_URL", "http://127.0.0.1:" + nPort + "/");
            // Polls up to 100 times, 100 ms apart, and returns on the first connection that
            // succeeds.
            for (int i = 0; i < 100; i++)
            {
                try { using (new TcpClient("127.0.0.1", nPort)) return; }
                catch (SocketException) { Thread.Sleep(100); }
            }
            throw new Exception("gateway stand-in did not start");
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("SMSTREND_URL", null);
            // Waits for the exit so the process is gone before its accounts file is deleted;
            // errors such as an already exited process are ignored.
            try { m_cProc.Kill(); m_cProc.WaitForExit(); } catch { }
            File.Delete(m_csAccounts);
        }
    }

    /// <summary>A small SMTP listener on a free 127.0.0.1 port that keeps the lines of the sessions it is sent.</summary>
    sealed class SmtpListener : IDisposable
    {
        private readonly TcpListener m_cListener = new TcpListener(IPAddress.Loopback, 0);
        private readonly List<string> m_cLines = new List<string>();
        /// <summary>
        /// Reads the bound port, which is only meaningful after Start; the constructor has already
        /// started the listener.
        /// </summary>
        public int Port => ((IPEndPoint)m_cListener.LocalEndpoint).Port;

        public SmtpListener()
        {
            m_cListener.Start();
            // Serves clients one after another on a background task; the loop ends when Stop makes
            // AcceptTcpClient throw, and that exception is swallowed.
            Task.Run(() => { try { while (true) Serve(m_cListener.AcceptTcpClient()); } catch (Exception) { } });
        }

        private void Serve(TcpClient cClient)
        {
            using (cClient)
            using (var cStream = cClient.GetStream())
            {
                var cReader = new StreamReader(cStream, Encoding.ASCII);
                var cWriter = new StreamWriter(cStream, Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" };
                // The greeting goes out first, because SMTP clients wait for it before sending.
                cWriter.WriteLine("220 localhost ready");
                bool bData = false;
                for (string csLine; (csLine = cReader.ReadLine()) != null;)
                {
                    // Every line is recorded, including message body lines and the closing ".",
                    // under the lock that Text also takes from the test thread.
                    lock (m_cLines) m_cLines.Add(csLine);
                    // In data mode only a lone "." ends the message; body lines get no reply.
                    if (bData) { if (csLine == ".") { bData = false; cWriter.WriteLine("250 queued"); } continue; }
                    // The verb is the first space-separated token, upper-cased, so "mail FROM:<a>"
                    // gives "MAIL" and the default "250 ok".
                    string csCmd = csLine.Split(' ')[0].ToUpperInvariant();
                    if (csCmd == "DATA") { bData = true; cWriter.WriteLine("354 go on"); }
                    else if (csCmd == "QUIT") { cWriter.WriteLine("221 bye"); break; }
                    else cWriter.WriteLine("250 ok");
                }
            }
        }

        /// <summary>
        /// Returns a snapshot of all sessions' lines joined with "\n".
        /// </summary>
        public string Text { get { lock (m_cLines) return string.Join("\n", m_cLines); } }

        public void Dispose() { m_cListener.Stop(); }
    }
}
