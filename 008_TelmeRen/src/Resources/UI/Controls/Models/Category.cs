namespace TelmeRen.Resources.UI.Controls.Models
{
    /// <summary>
    /// An event colour of Google Calendar: the name shown, its hex value and the colour number
    /// sent as ColorId. Two categories with the same name are the same choice.
    /// </summary>
    public class Category
    {
        public string CategoryName { get; set; }
        public string HexValue { get; set; }
        public string ColorNumber { get; set; }

        public override bool Equals(object obj)
        {
            return obj is Category other && other.CategoryName == CategoryName;
        }

        public override int GetHashCode()
        {
            return CategoryName == null ? 0 : CategoryName.GetHashCode();
        }
    }
}
