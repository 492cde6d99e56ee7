/*
 * Keeps the time picker's typed input to digits and colons, and builds the list of colour
 * categories offered in the settings from a fixed table. GetCategories turns every table entry
 * into a Category, and on an exception logs it and returns null rather than a partial list.
 */
using TelmeRen.Resources.UI.Controls.Models;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;

namespace TelmeRen
{
    /// <summary>
    /// Logica di interazione per CSettings.xaml
    /// </summary>
    public partial class CSettings : UserControl
    {
        public CSettings()
        {
            InitializeComponent();
        }

        private void TimePicker_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            Regex regex = new Regex("[^0-9:]+"); //regex that matches disallowed text
            // Setting Handled to true drops the typed text: "a" or "-" is blocked since the
            // pattern finds a disallowed character, while "7" or ":" passes.
            e.Handled = regex.IsMatch(e.Text);
        }

        public class CategoryHelper
        {
            /// <summary>
            /// Maps each name to a pair whose Key is the hex colour and whose Value is the colour
            /// number, kept as a string.
            /// </summary>
            private static readonly Dictionary<string, KeyValuePair<string, string>> CategoryColor = new Dictionary<string, KeyValuePair<string, string>>()
            {
                { "Nessuno", new KeyValuePair<string, string>("#9fc6e7","0") },
                { "Blu intenso", new KeyValuePair<string, string>("#5484ED","9") },
                { "Blu", new KeyValuePair<string, string>("#a4bdfc","1") },
                { "Turchese", new KeyValuePair<string, string>("#46d6db","7") },
                { "Verde", new KeyValuePair<string, string>("#7ae7bf","10") },
                { "Verde brillante", new KeyValuePair<string, string>("#51b749","2") },
                { "Giallo", new KeyValuePair<string, string>("#fbd75b","5") },
                { "Arancione", new KeyValuePair<string, string>("#ffb878","6") },
                { "Rosso", new KeyValuePair<string, string>("#ff887c","4") },
                { "Rosso acceso", new KeyValuePair<string, string>("#dc2127","11") },
                { "Viola", new KeyValuePair<string, string>("#dbadff","3") },
                { "Grigio", new KeyValuePair<string, string>("#e1e1e1","8") }
            };

            public static List<Category> GetCategories()
            {
                try
                {
                    List<Category> lstCategory = new List<Category>();
                    foreach (var pair in CategoryColor)
                    {
                        // Each entry maps straight across, e.g. "Blu" gives name "Blu", hex
                        // "#a4bdfc" and number "1", so a full run yields twelve categories.
                        Category category = new Category
                        {
                            CategoryName = pair.Key.ToString(),
                            HexValue = pair.Value.Key,
                            ColorNumber = pair.Value.Value
                        };
                        lstCategory.Add(category);
                    }

                    return lstCategory;
                }
                catch (Exception ex)
                {
                    // Callers get null here, not an empty list, and must check for it.
                    Utils.Lib.Log.Write(ex, false);
                    return null;
                }
            }
        }
    }
}
