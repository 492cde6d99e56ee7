/*
 * Lists the recipients of one SMS sending and can export them to a PDF. The constructor that takes
 * a sending stores it and binds its recipient list to the list view. The PDF handler reads the
 * stored sending for the header and the list view's source for the rows, writes the file and opens
 * it with the shell. The parameterless constructor sets neither, so the PDF export needs the
 * sending set by the other constructor.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;
using BralaVel.Class;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.IO;
using System.Reflection;
namespace BralaVel.Dlg
{
    /// <summary>
    /// Interaction logic for PTSMSDestinatariDetailDlg.xaml
    /// </summary>
    public partial class PTSmsDestinatariDetailDlg : Window
    {
        private CPTInvii m_cInvio = null;
        public PTSmsDestinatariDetailDlg(CPTInvii cInvii)
        {
            InitializeComponent();
            m_cInvio = cInvii;
            ShowDettagli(cInvii);
        }

        private void ShowDettagli(CPTInvii cInvii)
        {
            try
            {
                // The bound list also serves later as the data source for the PDF rows.
                m_cListViewCellulari.ItemsSource = cInvii.ListDest;
            }
            catch (Exception e)
            {
                
                throw e;
            }
            
        }

        public PTSmsDestinatariDetailDlg()
        {
            InitializeComponent();
        }

        private void m_cBtnClose_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void m_cBtnClose_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            Close();
        }

        private void m_cBtnPdf_Click(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            Document document = new iTextSharp.text.Document(PageSize.A4);
            string local = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase);
            // The relative name puts the PDF in the process's current working directory, and
            // FileMode.Create overwrites any earlier copy.
            string filename = @"DestinatariSms.pdf";
            FileStream fs;
            // An IOException while opening the file, such as a sharing violation, is shown in a
            // message box, and the export stops before anything is written.
            try
            {
                fs = new FileStream(filename, FileMode.Create);
            }
            catch (IOException ex)
            {
                MessageBox.Show(ex.Message);
                return;
            }
            PdfWriter pw = PdfWriter.GetInstance(document, fs);
            document.Open();
            // Three columns of 60, 200 and 190 points add up to the locked total width of 450
            // points.
            PdfPTable table = new PdfPTable(3);
            table.TotalWidth = 450f;
            table.LockedWidth = true;
            float[] widthsTabella = new float[] { 60f, 200f, 190f };
            table.SetWidths(widthsTabella);
            Font fontCellaIntestazione = new Font();
            fontCellaIntestazione.Size = 14f;
            fontCellaIntestazione.Color = BaseColor.Black;
            PdfPCell cellaIntestazione = new PdfPCell(new Phrase("Riepilogo Sms.\n Data: " + m_cInvio.CData.ToShortDateString() + "\n Ora: " + m_cInvio.CsOraInvio
                + "\nAzienda: " + App.g_cDoc.CAziendaCorrente.CsNome, fontCellaIntestazione));
            // The header and the SMS text each span all three columns, so each fills a full row
            // before the column titles.
            cellaIntestazione.Colspan = 3;
            cellaIntestazione.HorizontalAlignment = Element.ALIGN_CENTER;
            cellaIntestazione.BackgroundColor = BaseColor.LightGray;
            PdfPCell cellaTestoSms = new PdfPCell(new Phrase("Testo Sms:\n " + m_cInvio.CsTesto));
            cellaTestoSms.Colspan = 3;
            cellaTestoSms.HorizontalAlignment = 1;
            
            table.AddCell(cellaIntestazione);
            table.AddCell(cellaTestoSms);

            // The rows come from the list view's source, cast to a List of CPTDestinatari; any
            // other source type gives null here.
            var lstDestinatari = m_cListViewCellulari.ItemsSource as List<CPTDestinatari>;
            Font fontCellaDest = new Font();
            fontCellaDest.Size = 14f;
            fontCellaDest.Color = BaseColor.Black;
            PdfPCell cellaCodice = new PdfPCell(new Phrase("Codice",fontCellaDest));
            cellaCodice.BackgroundColor = BaseColor.LightGray;
            PdfPCell cellaNome = new PdfPCell(new Phrase("Nome",fontCellaDest));
            cellaNome.BackgroundColor = BaseColor.LightGray;
            PdfPCell cellaNumero = new PdfPCell(new Phrase("Numero",fontCellaDest));
            cellaNumero.BackgroundColor = BaseColor.LightGray;
            table.AddCell(cellaCodice);
            table.AddCell(cellaNome);
            table.AddCell(cellaNumero);
            // Each recipient adds three cells, which fill exactly one row in code, name and number
            // order.
            foreach (var dest in lstDestinatari)
            {                
                table.AddCell(dest.Codice);
                table.AddCell(dest.Nome);
                table.AddCell(dest.Cell);
            }

            document.Add(table);
            // Closing the document finishes writing the PDF before the file is opened with its
            // default program.
            document.Close();
            System.Diagnostics.Process.Start(filename);
        }
    }
}
