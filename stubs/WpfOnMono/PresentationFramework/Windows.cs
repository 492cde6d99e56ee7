// Stand-in for WPF's PresentationFramework under mono (see the .csproj): the application object the parts'
// App classes derive from, and MessageBox, which writes its text to the error output and answers OK.
namespace System.Windows
{
    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText)
        {
            Console.Error.WriteLine("[MessageBox] " + messageBoxText);
            return MessageBoxResult.OK;
        }
    }

    public class Application
    {
        public static Application Current { get; private set; }

        public Application() { Current = this; }

        public void Shutdown() { if (Current == this) Current = null; }
    }
}
