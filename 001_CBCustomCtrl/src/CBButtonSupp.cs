using System.Windows;
using System.Windows.Media;

namespace CBCustomCtrl
{
    /// <summary>
    /// Supporto custom ai bottoni
    /// </summary>
    public class CBButtonSupp
    {
        /// <summary>
        /// Reperisce l'immagine per il bottone
        /// </summary>
        /// <param name="obj">Oggetto di riferimento</param>
        /// <returns>ImageSource</returns>
        public static ImageSource GetImage(DependencyObject obj)
        {
            // This is the attached getter, so XAML can read the image through CBButtonSupp.Image
            // on any element.
            return (ImageSource)obj.GetValue(ImageProperty);
        }

        /// <summary>
        /// Seleziona l'immagine per il bottone
        /// </summary>
        /// <param name="obj">Oggetto di riferimento</param>
        /// <param name="value">Proprietà di riferimento per l'immagine</param>
        public static void SetImage(DependencyObject obj, ImageSource value)
        {
            obj.SetValue(ImageProperty, value);
        }

        public static readonly DependencyProperty ImageProperty;

        /// <summary>
        /// The property is registered in the static constructor, so it exists before either
        /// accessor runs; its default value is null.
        /// </summary>
        static CBButtonSupp()
        {
            FrameworkPropertyMetadata metadata =
                new FrameworkPropertyMetadata(null);
            ImageProperty =
                DependencyProperty.RegisterAttached(
                    "Image", typeof(ImageSource), typeof(CBButtonSupp), metadata);
        }
    }
}
