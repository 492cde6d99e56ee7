/*
 * Support for the mail tests: a per-test database that is also installed as the program's current
 * document, and a single-connection SMTP server on loopback that records the dialogue. The static
 * constructor finds the repository root once and starts the program's log next to the test
 * binaries. Each PrimoDb builds its tables from the CREATE statements of the shared SQL script,
 * adds one company, its COM_UNICA row and the test's own rows, then points App.CDocument at the
 * file. Because that document is static, Dispose resets it, and the tests that use it run serially
 * in the doc collection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using MailSender;
using MailSender.Utility;
using Mono.Data.Sqlite;
using Xunit;

namespace MailSender.Tests
{
    /// <summary>App.CDocument is one static document: the tests that set it run one after another.</summary>
    [CollectionDefinition("doc", DisableParallelization = true)]
    public class DocCollection { }

    /// <summary>
    /// A Primo database per test (the CREATE statements of stubs/Primo/primo.sql and the test's rows) as the
    /// current document, opened by the part through the Jet stand-in. The program's log goes next to the tests.
    /// </summary>
    sealed class PrimoDb : IDisposable
    {
        /// <summary>
        /// Repository root: the nearest ancestor of the test output folder that holds
        /// stubs/Primo/primo.sql.
        /// </summary>
        public static readonly string Repo;
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "ms_" + Guid.NewGuid().ToString("N"));
        public readonly string File;

        static PrimoDb()
        {
            // Walks up one parent at a time. If no ancestor holds the script, d becomes null and
            // the loop throws.
            var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!System.IO.File.Exists(Path.Combine(d.FullName, "stubs", "Primo", "primo.sql"))) d = d.Parent;
            Repo = d.FullName;
            PTLogManager.InitLogManager(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MLLogs.txt"), "10MB");
        }

        public PrimoDb(string rows)
        {
            Directory.CreateDirectory(Dir);
            File = Path.Combine(Dir, "Primo.mdb");
            // Cuts each line at its first --, so a comment line placed before a CREATE cannot stop
            // that statement from starting with CREATE.
            var text = string.Join("\n", System.IO.File.ReadAllLines(Path.Combine(Repo, "stubs", "Primo", "primo.sql"))
                .Select(l => l.IndexOf("--") < 0 ? l : l.Substring(0, l.IndexOf("--"))));
            // Splits the text on ; and keeps only statements that begin with CREATE, so the
            // script's own inserts are dropped. For example, "CREATE TABLE A(x);INSERT INTO A
            // VALUES(1);" becomes "CREATE TABLE A(x);".
            var creates = string.Join(";\n", text.Split(';').Select(s => s.Trim())
                .Where(s => s.StartsWith("CREATE", StringComparison.OrdinalIgnoreCase))) + ";";
            // Every database gets company START with a mail server, a port and authentication off,
            // plus one COM_UNICA row with CUINTERN 1, which the connectivity check reads.
            Exec(creates + "INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI, AZMAILINDMITT, AZMAILSMTP, AZMAILPORTA, AZMAILAUTENT, AZSMSUSR, AZSMSPSW) " +
                 "VALUES ('START', 'Studio Start', 'studio@start.example.com', '127.0.0.1', '25', 0, 'sms', 'smspwd');" +
                 "INSERT INTO COM_UNICA (CUCODAZI, CUINTERN) VALUES ('START', 1);" + rows);
            // CsDBType 0 and a connection string naming this file make the program open the test
            // database.
            App.CDocument = new CMSDocument
            {
                CsDBType = "0",
                CsConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + File + ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            };
        }

        public void Exec(string sql)
        {
            using (var c = new SqliteConnection("Data Source=" + File))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c)) cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns each row as an object array in column order, all read before the connection
        /// closes.
        /// </summary>
        public List<object[]> Rows(string sql)
        {
            var rows = new List<object[]>();
            using (var c = new SqliteConnection("Data Source=" + File))
            {
                c.Open();
                using (var cmd = new SqliteCommand(sql, c))
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) { var v = new object[r.FieldCount]; r.GetValues(v); rows.Add(v); }
            }
            return rows;
        }

        public void Dispose()
        {
            // Clears the static document first, so the next test does not start with it. A failed
            // delete is ignored and leaves the temp folder behind.
            App.CDocument = null;
            SqliteConnection.ClearAllPools();
            try { Directory.Delete(Dir, true); } catch { }
        }
    }

    /// <summary>A small SMTP listener on a free 127.0.0.1 port that keeps the commands and data it is sent.</summary>
    sealed class SmtpListener : IDisposable
    {
        /// <summary>
        /// Port 0 lets the OS pick a free port; Port reads it back once the listener has started.
        /// </summary>
        private readonly TcpListener m_cListener = new TcpListener(IPAddress.Loopback, 0);
        public readonly List<string> Lines = new List<string>();
        public int Port => ((IPEndPoint)m_cListener.LocalEndpoint).Port;

        public SmtpListener()
        {
            m_cListener.Start();
            // Serving runs on a background task, so the constructor returns as soon as the
            // listener is started.
            Task.Run(() => Serve());
        }

        private void Serve()
        {
            try
            {
                // Only one client is ever accepted. After QUIT, or when the client closes the
                // stream, Serve returns.
                using (var cClient = m_cListener.AcceptTcpClient())
                using (var cStream = cClient.GetStream())
                {
                    var cReader = new StreamReader(cStream, Encoding.ASCII);
                    var cWriter = new StreamWriter(cStream, Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" };
                    cWriter.WriteLine("220 localhost ready");
                    bool bData = false;
                    for (string csLine; (csLine = cReader.ReadLine()) != null;)
                    {
                        // Lines is written on the server task and read by Text on the test thread,
                        // hence the lock.
                        lock (Lines) Lines.Add(csLine);
                        // In DATA mode every line is only stored until a lone dot ends the message
                        // and is answered with 250.
                        if (bData) { if (csLine == ".") { bData = false; cWriter.WriteLine("250 queued"); } continue; }
                        // Only the first word decides the reply: DATA and QUIT get their own
                        // codes, and any other command gets 250.
                        string csCmd = csLine.Split(' ')[0].ToUpperInvariant();
                        if (csCmd == "DATA") { bData = true; cWriter.WriteLine("354 go on"); }
                        else if (csCmd == "QUIT") { cWriter.WriteLine("221 bye"); break; }
                        else cWriter.WriteLine("250 ok");
                    }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Takes the same lock as the server task, so the snapshot never reads the list while a
        /// line is being added.
        /// </summary>
        public string Text { get { lock (Lines) return string.Join("\n", Lines); } }

        /// <summary>
        /// Stopping the listener also makes a pending AcceptTcpClient throw, and Serve swallows
        /// that exception.
        /// </summary>
        public void Dispose() { m_cListener.Stop(); }
    }
}
