// Stand-in for the host program Primo.exe, which is not part of this repository.
// It only stays running until it is killed (the helpers look for a process named "Primo")
// and carries a FileVersion (the helpers read Primo.exe's file version).
using System.Reflection;
using System.Threading;

[assembly: AssemblyVersion("7.3.0.0")]
[assembly: AssemblyFileVersion("7.3.0.0")]

namespace Primo
{
    public static class Program
    {
        public static void Main()
        {
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
