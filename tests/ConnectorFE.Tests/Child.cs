using System;

namespace ConnectorFE.Tests
{
    /// <summary>
    /// Entry point of this test assembly run as a child process (ProgramTests): "watchdog DIR" runs
    /// the host check of the sync timer, which ends the process when no Primo process is running.
    /// </summary>
    public static class Child
    {
        public static int Main(string[] args)
        {
            if (args.Length == 2 && args[0] == "watchdog")
            {
                Environment.CurrentDirectory = args[1];
                Program.ControlMainProcess(false);
                return 3;
            }
            return 2;
        }
    }
}
