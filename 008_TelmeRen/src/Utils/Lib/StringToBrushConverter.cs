using System;
using System.Windows.Data;
using System.Windows.Media;

namespace TelmeRen.Utils.Lib
{
    /// <summary>
    /// Classe delegata al convertire i colori Stringa in formato Brush.
    /// </summary>
    public class StringToBrushConverter : IValueConverter
    {
        /// <summary>
        /// Converte i colori da formato String a formato Brush.
        /// </summary>
        /// <param name="value">Parametro oggetto da convertire.</param>
        /// <param name="targetType">Il tipo Brush.</param>
        /// <param name="parameter">Null.</param>
        /// <param name="culture">Null.</param>
        /// <returns></returns>
        public object Convert(object value, Type targetType,
            object parameter, System.Globalization.CultureInfo culture)
        {
            try
            {
                if (value != null)
                {
                    // Accepts any format ColorConverter understands, such as "#FF0000" or "Red";
                    // invalid strings throw to the binding.
                    Color color = (Color)ColorConverter.ConvertFromString(value.ToString());

                    return new SolidColorBrush(color);
                }
            }
            catch (Exception)
            {
                throw;
            }

            // A null value yields an almost transparent, near-black brush rather than null.
            return new SolidColorBrush(Color.FromArgb(1,1,1,1));
        }

        /// <summary>
        /// Converte i colori da formato Brush a formato String.
        /// </summary>
        /// <param name="value">Parametro oggetto da convertire.</param>
        /// <param name="targetType">Il tipo String.</param>
        /// <param name="parameter">Null.</param>
        /// <param name="culture">Null.</param>
        /// <returns></returns>
        public object ConvertBack(object value, Type targetType,
            object parameter, System.Globalization.CultureInfo culture)
        {
            try
            {
                if (value != null)
                {
                    // Non-solid brushes fall through to the default return.
                    SolidColorBrush solidColorBrush = value as SolidColorBrush;

                    if (solidColorBrush != null)
                    {
                        Color color = solidColorBrush.Color;
                        // Produces the #AARRGGBB form, which Convert accepts back.
                        return color.ToString();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            return Color.FromArgb(1, 1, 1, 1);
        }
    }

}
