// Stand-in for WPF's PresentationFramework under mono (see the .csproj): the application object the parts'
// App classes derive from (a DispatcherObject of mono's WindowsBase, as in WPF), and MessageBox, which writes
// its text to the error output and answers OK.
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

        // 010_BralaVel
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            return Show(caption + ": " + messageBoxText);
        }
    }

    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }

    public enum MessageBoxImage { None = 0, Error = 16, Question = 32, Warning = 48, Information = 64 }

    /// <summary>Base of the parts' windows (010_BralaVel), so that classes holding one load; no window is shown.</summary>
    public class Window { }

    public class Application : Threading.DispatcherObject
    {
        public static Application Current { get; private set; }

        public Application()
        {
            Current = this;
            _ = Threading.Dispatcher.CurrentDispatcher; // WPF's DispatcherObject makes it; mono's only looks it up
        }

        public void Shutdown() { if (Current == this) Current = null; }
    }
}
