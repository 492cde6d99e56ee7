// Stand-in for the Smith.WPF.HtmlEditor control (a WYSIWYG HTML editor): only the members 005_MailSender
// calls. The HTML is edited as source text in a text box; Document inserts at the caret and colours it.
using System.Windows.Controls;
using System.Windows.Media;

namespace Smith.WPF.HtmlEditor
{
    public class HtmlEditor : UserControl
    {
        private readonly TextBox m_cSource = new TextBox { AcceptsReturn = true, AcceptsTab = true, TextWrapping = System.Windows.TextWrapping.Wrap };

        public HtmlEditor()
        {
            Content = m_cSource;
            Document = new HtmlDocument(m_cSource);
        }

        /// <summary>The edited HTML.</summary>
        public string ContentHtml
        {
            get { return m_cSource.Text; }
            set { m_cSource.Text = value ?? string.Empty; }
        }

        public HtmlDocument Document { get; private set; }
    }

    public class HtmlDocument
    {
        private readonly TextBox m_cSource;

        internal HtmlDocument(TextBox cSource) { m_cSource = cSource; }

        /// <summary>Inserts HTML at the caret, replacing the selection.</summary>
        public void InsertHTML(string csHtml)
        {
            int nAt = m_cSource.SelectionStart;
            m_cSource.SelectedText = csHtml ?? string.Empty;
            m_cSource.CaretIndex = nAt + (csHtml ?? string.Empty).Length;
        }

        public Color BackColor
        {
            get { return (m_cSource.Background as SolidColorBrush)?.Color ?? Colors.White; }
            set { m_cSource.Background = new SolidColorBrush(value); }
        }

        public Color ForeColor
        {
            get { return (m_cSource.Foreground as SolidColorBrush)?.Color ?? Colors.Black; }
            set { m_cSource.Foreground = new SolidColorBrush(value); }
        }
    }
}
