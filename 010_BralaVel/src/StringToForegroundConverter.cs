/*
 * Chooses a colour for an item's send state: green when it was sent, orange when it is waiting and
 * red otherwise. Green comes back as the text "LightGreen", while orange and red come back as
 * SolidColorBrush objects. A CPTInvii value is checked against its three states. Every other value
 * is read as a CPTEmail, which has only sent and not-sent states.
 */
using System;
using System.Windows.Data;
namespace BralaVel
{
    public class StringToForegroundConverter : IValueConverter
    {

        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is BralaVel.Class.CPTInvii)
            {
                if (value != null && ((BralaVel.Class.CPTInvii)value).EStatoInvio == BralaVel.Class.CPTInvii.eStato.Inviato)
                    return "LightGreen";
                else if (value != null && ((BralaVel.Class.CPTInvii)value).EStatoInvio == BralaVel.Class.CPTInvii.eStato.InAttesa)
                    return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 202, 149));
                else
                    return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 121, 121));


            }
            else
            {
                // A null value lands here because the type test fails for null, and the null check
                // then gives red. Any non-null value that is not a CPTEmail throws at this cast.
                if (value != null && ((BralaVel.Class.CPTEmail)value).Inviato == BralaVel.Class.CPTEmail.eStatus.kInviato)
                    return "LightGreen";
                else
                    return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 121, 121));


            }

        }

        /// <summary>
        /// The conversion is one-way only, so a binding must not try to write back through it.
        /// </summary>
        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new System.NotImplementedException();
        }
    }
}
