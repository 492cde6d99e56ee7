/*
 * Checks that Configuration.ReadSettings fills ParConnect.cnf in the current directory from the
 * defaults in ConnectorFE.config, in three rounds on the same file. In the first round, missing
 * timer and stop values are written. In the second, a partly filled timer section is left as it
 * is. In the third, a missing file is created with defaults while the read reports failure. Ini
 * rereads the file after each call, so the assertions see what reached the disk.
 */
using System.IO;
using ConnectorFE.Setting;
using ConnectorFE.SettingsINI;
using IniParser;
using Xunit;

namespace ConnectorFE.Tests
{
    [Collection("cwd")]
    public class SettingsTests
    {
        static string Ini(string section, string key) => new FileIniDataParser().ReadFile("ParConnect.cnf")[section][key];

        [Fact]
        public void ReadSettings_copies_missing_values_into_ParConnect()
        {
            // The value is discarded; only evaluating the Env.Dir getter matters here.
            _ = Env.Dir;
            File.Copy(Env.Src("002_ConnectorFE/src/ConnectorFE.config"), "ConnectorFE.config", true);
            try
            {
                File.WriteAllText("ParConnect.cnf", "[TIMER]\n[AZIONE]\nCLOSE=F\n[PARAMETRI]\nENABLE_LOG=T\n[TEMP]\nPATH=\nDEF_VAT=10\n");
                Assert.True(Configuration.ReadSettings());
                Assert.Equal("10", new IniSettingsManager().IniReader().TempAliqIva);
                // ALL and BILLS are both absent from the first file, so both take the defaults, 60
                // and 2, as do the two stop times.
                Assert.Equal("60 2 23:00:00 23:10:00", string.Join(" ", Ini("TIMER", "ALL"), Ini("TIMER", "BILLS"), Ini("PARAMETRI", "STOP_FROM"), Ini("PARAMETRI", "STOP_TO")));

                // One timer present: neither is copied.
                File.WriteAllText("ParConnect.cnf", "[TIMER]\nBILLS=5\n[PARAMETRI]\nSTOP_FROM=22:00:00\nSTOP_TO=22:30:00\n");
                Assert.True(Configuration.ReadSettings());
                Assert.Equal("|5|22:00:00", Ini("TIMER", "ALL") + "|" + Ini("TIMER", "BILLS") + "|" + Ini("PARAMETRI", "STOP_FROM"));

                // No ParConnect.cnf: it is made with its defaults and the read fails.
                File.Delete("ParConnect.cnf");
                Assert.False(Configuration.ReadSettings());
                Assert.Equal("60 2", Ini("TIMER", "ALL") + " " + Ini("TIMER", "BILLS"));
            }
            finally
            {
                // Removes both files even after a failed assertion, so other tests in the cwd
                // collection do not read them.
                File.Delete("ConnectorFE.config");
                File.Delete("ParConnect.cnf");
            }
        }
    }
}
