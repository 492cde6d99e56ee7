/*
 * Runs the connector executable as its own mono child process inside a throwaway directory tree,
 * so that a program exit cannot end the test host. Layout builds that tree: a bin folder holding
 * the test output's assemblies and executable, configs pointed at a local Web listener, and the
 * two databases. Mono starts the child in bin with MONO_IOMAP set, so the backslash and mixed-case
 * paths the program uses still resolve. Each test waits up to a minute for the child to exit, then
 * checks its exit code, the INI file, or the log text that LogText gathers from bin\Log.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

namespace ConnectorFE.Tests
{
    /// <summary>
    /// Paths that end the program (Environment.Exit), run as child processes: ConnectorFE.exe in a
    /// Primo layout (root\Primo.exe, root\ParGen.cnf, root\DB\Primo.mdb, root\ConnectorFE\bin\...).
    /// </summary>
    [Collection("cwd")]
    public class ProgramTests
    {
        /// <summary>
        /// Returns the bin folder, which becomes the child's working directory. The root name
        /// carries a new Guid, so repeated or parallel runs get separate trees. withHost decides
        /// whether root gets a Primo.exe; the Close test leaves it out.
        /// </summary>
        static string Layout(Web web, bool withHost, string parConnect)
        {
            string root = Path.Combine(Env.Dir, "root_" + Guid.NewGuid().ToString("N")), bin = Path.Combine(root, "ConnectorFE", "bin");
            Directory.CreateDirectory(bin);
            string from = AppDomain.CurrentDomain.BaseDirectory;
            // Copies every DLL of the test output plus ConnectorFE.exe, so the child runs the same
            // build the tests reference.
            foreach (var f in Directory.GetFiles(from, "*.dll").Concat(new[] { Path.Combine(from, "ConnectorFE.exe") }))
                File.Copy(f, Path.Combine(bin, Path.GetFileName(f)));
            // The shipped app.config is reused with its fixed local service address swapped for
            // the Web listener's Uri, so the child's HTTP calls reach the test server.
            File.WriteAllText(Path.Combine(bin, "ConnectorFE.exe.config"), File.ReadAllText(Env.Src("002_ConnectorFE/src/app.config")).Replace("http://127.0.0.1:18765/", web.Uri));
            File.Copy(Env.Src("002_ConnectorFE/src/ConnectorFE.config"), Path.Combine(bin, "ConnectorFE.config"));
            File.WriteAllText(Path.Combine(bin, "ParConnect.cnf"), parConnect);
            Env.MakeDb(Path.Combine(bin, "DB", "WConnect.mdb"), "002_ConnectorFE/src/WConnect.sql", "");
            // The single company row supplies the web code and machine name that appear in the
            // activation URI asserted in the first test.
            Env.MakeDb(Path.Combine(root, "DB", "Primo.mdb"), "stubs/Primo/primo.sql",
                "INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI, AZCODWEB, AZWToken, AZWMachine, AZWSUsr, AZWUPS, AZATTHIDE, AZLENCOD) VALUES ('START', 'Studio Test', '1001', 'tok-1001', 'PC-TEST', '', '', 0, 6);");
            // The @ROOT@ placeholder in the ParGen.cnf template is replaced with this tree's root,
            // so the paths it names resolve inside the layout.
            File.WriteAllText(Path.Combine(root, "ParGen.cnf"), File.ReadAllText(Env.Src("stubs/Primo/ParGen.cnf")).Replace("@ROOT@", root));
            if (withHost) File.Copy(Path.Combine(bin, "ConnectorFE.exe"), Path.Combine(root, "Primo.exe"));
            return bin;
        }

        /// <summary>
        /// UseShellExecute must be false, because ProcessStartInfo only passes EnvironmentVariables
        /// to the child in that mode.
        /// </summary>
        static Process Mono(string dir, string args)
        {
            var psi = new ProcessStartInfo("mono", args) { WorkingDirectory = dir, UseShellExecute = false };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(psi);
        }

        /// <summary>
        /// Joins the text of every file under bin\Log in the order GetFiles returns them. It throws
        /// DirectoryNotFoundException if the child never created that folder.
        /// </summary>
        static string LogText(string bin) => string.Concat(Directory.GetFiles(Path.Combine(bin, "Log")).Select(File.ReadAllText));

        /// <summary>
        /// Baseline INI for the child: both timers set, no close, pause or force action, logging
        /// on, and a stop window. Tests derive variants by string replacement, for example CLOSE=F
        /// to CLOSE=T.
        /// </summary>
        const string ParConnect = "[TIMER]\nALL=60\nBILLS=2\n[AZIONE]\nCLOSE=F\nPAUSE=F\nFORCE=F\n[PARAMETRI]\nENABLE_LOG=T\nSTOP_FROM=23:00:00\nSTOP_TO=23:10:00\n[TEMP]\nPATH=\nDEF_VAT=22\n";

        [Fact]
        public void Start_reads_the_company_and_exits_when_activation_is_refused()
        {
            using (var web = new Web())
            {
                string bin = Layout(web, true, ParConnect);
                using (var p = Mono(bin, "ConnectorFE.exe"))
                {
                    // WaitForExit returns false on timeout, so a child that hangs fails this
                    // assertion instead of blocking the run. Exit code 0 means the refused
                    // activation still ends the program normally.
                    Assert.True(p.WaitForExit(60000), "still running");
                    Assert.Equal(0, p.ExitCode);
                }
                // Both the refusal message and the URI built from the company's web code and
                // machine name must appear in the log.
                Assert.Contains("Verifica attivazione <Azienda>: company not enabled: activation refused!", LogText(bin));
                Assert.Contains("URI: " + web.Uri + "company/token/primo/1001/PC-TEST", LogText(bin));
            }
        }

        [Fact]
        public void Close_request_in_ParConnect_is_reset_and_ends_the_program()
        {
            using (var web = new Web())
            {
                // No Primo.exe: the connection is retried and the program waits, reading its INI file.
                string bin = Layout(web, false, ParConnect.Replace("CLOSE=F", "CLOSE=T"));
                using (var p = Mono(bin, "ConnectorFE.exe"))
                {
                    Assert.True(p.WaitForExit(60000), "still running");
                }
                // The program consumes the close request: after exit, CLOSE must read F again in
                // the file on disk.
                Assert.Equal("F", new IniParser.FileIniDataParser().ReadFile(Path.Combine(bin, "ParConnect.cnf"))["AZIONE"]["CLOSE"]);
                Assert.Contains("Primo.exe non presente!", LogText(bin));
            }
        }

        [Fact]
        public void Watchdog_ends_the_program_without_a_Primo_process()
        {
            // Sampled before the child starts: whether any Primo process exists decides which exit
            // code is expected.
            bool hostRunning = Process.GetProcessesByName("Primo").Length > 0;
            string dir = Directory.CreateDirectory(Path.Combine(Env.Dir, "wd_" + Guid.NewGuid().ToString("N"))).FullName;
            // The test executable itself is started with a watchdog argument and a fresh empty
            // folder, so the watchdog runs in its own process.
            using (var p = Mono(AppDomain.CurrentDomain.BaseDirectory, $"ConnectorFE.Tests.exe watchdog \"{dir}\""))
            {
                // Exit code 3 is asserted only when a host process was seen; otherwise the test
                // only requires a code other than 3.
                Assert.True(p.WaitForExit(60000), "still running");
                // Under mono CloseMainWindow on its own process already ends it (SIGTERM), before Exit(0).
                if (hostRunning) Assert.Equal(3, p.ExitCode); else Assert.NotEqual(3, p.ExitCode);
            }
        }
    }
}
