using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PRIMOSync_WebCalendar;
using PRIMOSync_WebCalendar.Utils.Lib;
using Xunit;

namespace PRIMOGetWeb.Tests
{
    /// <summary>Start-up, remote close, host watchdog, the settings panel and the knock throttle.</summary>
    [Collection("cwd")]
    public class ProgramTests
    {
        /// <summary>Runs PRIMOGetWeb.exe from its folder in the Primo root, pointed at the stand-in.</summary>
        static int RunProgram(Web web)
        {
            Env.MakeDb(Env.Db, "stubs/Primo/primo.sql", MasterDataTests.Data);
            var config = Path.Combine(Env.Bin, "PRIMOGetWeb.exe.config");
            // The regex matches any loopback address with any port, so each run can rewrite the
            // address left by the previous run.
            File.WriteAllText(config, System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(config), "http://127.0.0.1:\\d+/", web.Uri));
            var psi = new ProcessStartInfo("mono", "PRIMOGetWeb.exe") { WorkingDirectory = Env.Bin, UseShellExecute = false };
            // A mono option that resolves file paths regardless of case and backslashes.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                // Waits at most 60 seconds, then kills the process and fails the test.
                if (!p.WaitForExit(60000)) { p.Kill(); throw new TimeoutException("PRIMOGetWeb did not end"); }
                return p.ExitCode;
            }
        }

        static string Ini => File.ReadAllText(Path.Combine(Env.Bin, "ParSync.cnf"));

        [Fact]
        public void Start_reads_settings_and_company_then_ends_when_activation_is_refused()
        {
            using (var web = new Web())
            {
                // The program ends with code 0 even though activation is refused.
                Assert.Equal(0, RunProgram(web));

                Assert.Contains(web.Requests, r => r.Contains("\"PUT /company/token/primo/1001/PC1 HTTP/1.1\" 403"));
                var log = File.ReadAllText(Directory.GetFiles(Path.Combine(Env.Bin, "Log")).Single());
                Assert.Contains("Verifica attivazione <Azienda>: company not enabled", log);
            }
        }

        [Fact]
        public void Close_in_ParSync_ends_the_program_and_is_reset()
        {
            // Kept so the finally block can restore the file even if an assertion fails.
            var ini = Ini;
            try
            {
                File.WriteAllText(Path.Combine(Env.Bin, "ParSync.cnf"), ini.Replace("CLOSE = F", "CLOSE = T"));
                using (var web = new Web())
                {
                    Assert.Equal(0, RunProgram(web));
                    // The program writes CLOSE back to F after reading T.
                    Assert.Contains("CLOSE = F", Ini);
                    // No token request means the program ended before activation.
                    Assert.DoesNotContain(web.Requests, r => r.Contains("company/token"));
                }
            }
            finally { File.WriteAllText(Path.Combine(Env.Bin, "ParSync.cnf"), ini); }
        }

        [Fact]
        public void Watchdog_closes_only_when_no_Primo_process_runs()
        {
            // mono names a process after its executable file: a copy of the runtime named Primo
            // runs the host stand-in, so that it shows as process "Primo".
            var host = Path.Combine(Env.Root, "Primo");
            if (!File.Exists(host)) File.Copy(Process.GetCurrentProcess().MainModule.FileName, host);
            Process.Start("chmod", $"+x \"{host}\"").WaitForExit();
            using (var p = Process.Start(new ProcessStartInfo(host, "Primo.exe") { WorkingDirectory = Env.Root, UseShellExecute = false }))
            {
                // Polls for up to 5 seconds, 50 times 100 ms, until the copy shows up as "Primo".
                for (int i = 0; i < 50 && Process.GetProcessesByName("Primo").Length == 0; i++) System.Threading.Thread.Sleep(100);
                // Returns false while a Primo process runs.
                Assert.False(Program.ControlMainProcessExecuteProcedure(true));
                p.Kill();
                p.WaitForExit();
            }
            // Checked only when no other Primo process is left.
            if (Process.GetProcessesByName("Primo").Length == 0)
                // Under mono CloseMainWindow on its own process sends SIGTERM: caught here until it has come, so the test host lives on.
                using (var term = new Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGTERM))
                {
                    Assert.True(Program.ControlMainProcessExecuteProcedure(true));
                    for (int i = 0; i < 50 && term.Count == 0; i++) System.Threading.Thread.Sleep(100);
                }
        }

        [Fact]
        public void Settings_panel_saves_timers_shows_the_log_and_expands_the_side_menu()
        {
            var ini = Ini;
            var path = Environment.GetEnvironmentVariable("PATH");
            var opened = Path.Combine(Env.Root, "opened.txt");
            try
            {
                var form = new FrmSyncWebCalendar();
                Env.Field<TextBox>(form, "txtTimerAnag").Text = "120";
                Env.Field<TextBox>(form, "txtTimerEvents").Text = "30";
                Env.Call(form, "picSaveSettings_Click", form, EventArgs.Empty);
                Assert.Contains("ALL = 120", Ini);
                Assert.Contains("EVS = 30", Ini);
                // Saving also updates the static events timer, not only the file.
                Assert.Equal(30, FrmSyncWebCalendar._TimerSyncroEvents);

                // notepad.exe taken from PATH: a recording one in place of stubs/bin's
                var bin = Directory.CreateDirectory(Path.Combine(Env.Root, "path")).FullName;
                // A shell script that records its arguments in opened.txt.
                File.WriteAllText(Path.Combine(bin, "notepad.exe"), $"#!/bin/sh\necho \"$*\" > '{opened}'\n");
                Process.Start("chmod", $"+x \"{Path.Combine(bin, "notepad.exe")}\"").WaitForExit();
                // Put first on PATH, so this copy is found before any other notepad.exe.
                Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
                // Writes a line so today's log file exists before the button opens it.
                Log.Write(null, false, false, "test", "INFO");
                Env.Call(form, "picLogFile_Click", form, EventArgs.Empty);
                for (int i = 0; i < 50 && !File.Exists(opened); i++) System.Threading.Thread.Sleep(100);
                // The recorded argument names today's log file, log_yyyyMMdd.txt.
                Assert.Contains("log_" + DateTime.Today.ToString("yyyyMMdd") + ".txt", File.ReadAllText(opened));

                Env.Call(form, "picExpandMenu_Click", form, EventArgs.Empty);
                Assert.True(Env.Field<Panel>(form, "panelMainMenu").Width > 100);
            }
            finally
            {
                File.WriteAllText(Path.Combine(Env.Bin, "ParSync.cnf"), ini);
                Environment.SetEnvironmentVariable("PATH", path);
            }
        }

        [Fact]
        public void Knock_is_asked_at_most_once_an_hour()
        {
            using (var web = new Web())
            {
                Env.Activated(web, MasterDataTests.Data);
                var form = new FrmSyncWebCalendar();
                var uri = web.Uri + "company/knock/primo/1001";
                FrmSyncWebCalendar.LastHourKnock = DateTime.Now.AddMinutes(-61);

                Assert.Equal("401", form.GetResultRequest(uri)[0]);
                // An immediate second call returns "0" without a request, since the first reset
                // LastHourKnock to now.
                Assert.Equal("0", form.GetResultRequest(uri)[0]);
                Assert.Single(web.Requests, r => r.Contains("/company/knock/"));
                Assert.InRange(FrmSyncWebCalendar.LastHourKnock, DateTime.Now.AddMinutes(-1), DateTime.Now);

                // Exactly 60 minutes ago is enough for the knock to be sent again.
                FrmSyncWebCalendar.LastHourKnock = DateTime.Now.AddMinutes(-60);
                Assert.Equal("401", form.GetResultRequest(uri)[0]);
            }
        }
    }
}
