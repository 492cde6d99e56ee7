/*
 * Runs IniSettingsManager.IniReader against ParSyncro.cnf in a fresh temp directory. The
 * constructor makes that directory current, and Dispose restores the old one and deletes the new
 * one. The shared collection keeps these tests from changing the current directory while other
 * members of it run. One test checks how flags, times and a day count are parsed, including
 * invalid values; the other checks the first read of a missing file.
 */
using System;
using System.IO;
using ExportGoogleCalendar.SettingsIni;
using Xunit;

namespace ExportGoogleEventClass.Tests
{
    // IniSettingsManager reads ParSyncro.cnf from the current directory.
    [Collection("CurrentDirectory")]
    public class IniSettingsManagerTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "egec_" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured during field initialisation, before the constructor changes the current
        /// directory.
        /// </summary>
        private readonly string _oldDir = Environment.CurrentDirectory;

        public IniSettingsManagerTests()
        {
            Directory.CreateDirectory(_dir);
            Environment.CurrentDirectory = _dir;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = _oldDir;
            Directory.Delete(_dir, true);
        }

        [Fact]
        public void IniReader_ReadsFlagsStopTimesAndDays()
        {
            // T and F parse as flags, while the unrecognised x becomes a null flag. 13:00 parses
            // as a time, while bad becomes a null time.
            File.WriteAllText("ParSyncro.cnf",
                "[AZIONE]\nCLOSE=T\nPAUSE=F\nFORCE=x\n[PARAMETRI]\nSTOP_FROM=13:00\nSTOP_TO=bad\nENABLE_LOG=T\nDELCLEV=F\nADDDAY_LIST=5\n");

            var ps = new IniSettingsManager().IniReader();

            Assert.True(ps.close);
            Assert.False(ps.pause);
            Assert.Null(ps.force);
            Assert.Equal(new TimeSpan(13, 0, 0), ps.stop_from);
            Assert.Null(ps.stop_to);
            Assert.True(ps.EnableLog);
            Assert.False(ps.deleteCloseEv);
            Assert.Equal(5, ps.AddDayList);
        }

        [Fact]
        public void IniReader_MissingFileWritesDefaultsAndReturnsNull()
        {
            // The first call writes a default file and returns null. The second call reads that
            // file: close is false, the day count is seven and there is no stop time.
            Assert.Null(new IniSettingsManager().IniReader());

            var ps = new IniSettingsManager().IniReader();
            Assert.False(ps.close);
            Assert.Equal(7, ps.AddDayList);
            Assert.Null(ps.stop_from);
        }
    }
}
