// Stand-in for the Primo installer that the update service hands out: ./run builds it with mcs into
// the folder that stubs/Update/update.py serves. It only says that it was started, and from where.
class PrimoSetup
{
    static void Main()
    {
        System.Console.WriteLine("PrimoSetup: installazione avviata da " + System.Reflection.Assembly.GetEntryAssembly().Location);
    }
}
