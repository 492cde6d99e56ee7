// Stand-in for MahApps.Metro (MetroWindow, TimePicker, message dialogs): only the members that
// 008_TelmeRen calls, on plain WPF. XAML names it by http://metro.mahapps.com/winfx/xaml/controls.
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using MahApps.Metro.Controls.Dialogs;

[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")]
[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls.Dialogs")]

namespace MahApps.Metro.Controls
{
    /// <summary>
    /// This is empty here, so it behaves as a plain WPF Window without MahApps' window chrome.
    /// </summary>
    public class MetroWindow : Window
    {
    }

    /// <summary>A text box holding a time of day (h:mm); SelectedTime is null while the text is no time.</summary>
    public class TimePicker : TextBox
    {
        public static readonly DependencyProperty SelectedTimeProperty = DependencyProperty.Register(
            "SelectedTime", typeof(TimeSpan?), typeof(TimePicker),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedTimeChanged));

        public TimeSpan? SelectedTime
        {
            get { return (TimeSpan?)GetValue(SelectedTimeProperty); }
            set { SetValue(SelectedTimeProperty, value); }
        }

        private static void OnSelectedTimeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var picker = (TimePicker)d;
            var time = (TimeSpan?)e.NewValue;
            TimeSpan typed;
            if (!(TimeSpan.TryParse(picker.Text, out typed) && typed == time))
                picker.Text = time.HasValue ? time.Value.ToString(@"hh\:mm") : "";
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            TimeSpan typed;
            SelectedTime = TimeSpan.TryParse(Text, out typed) && typed < TimeSpan.FromDays(1) ? typed : (TimeSpan?)null;
        }
    }
}

namespace MahApps.Metro.Controls.Dialogs
{
    public enum MessageDialogStyle
    {
        Affirmative = 0,
        AffirmativeAndNegative = 1
    }

    public enum MessageDialogResult
    {
        Negative = 0,
        Affirmative = 1
    }

    public class MetroDialogSettings
    {
        public string AffirmativeButtonText { get; set; } = "OK";
        public string NegativeButtonText { get; set; } = "Cancel";
    }

    /// <summary>Shows the message as a modal WPF message box owned by the window.</summary>
    public static class DialogManager
    {
        /// <summary>
        /// Unlike MahApps, which shows an overlay inside the window, this blocks in a modal
        /// MessageBox and returns an already completed task, and the button labels only appear as
        /// appended message text.
        /// </summary>
        public static Task<MessageDialogResult> ShowMessageAsync(this MetroWindow window, string title, string message,
            MessageDialogStyle style = MessageDialogStyle.Affirmative, MetroDialogSettings settings = null)
        {
            settings = settings ?? new MetroDialogSettings();
            if (style == MessageDialogStyle.Affirmative)
            {
                MessageBox.Show(window, message, title, MessageBoxButton.OK);
                return Task.FromResult(MessageDialogResult.Affirmative);
            }
            var answer = MessageBox.Show(window, message + Environment.NewLine + Environment.NewLine
                + settings.AffirmativeButtonText + " / " + settings.NegativeButtonText, title, MessageBoxButton.YesNo);
            return Task.FromResult(answer == MessageBoxResult.Yes ? MessageDialogResult.Affirmative : MessageDialogResult.Negative);
        }
    }
}
