// Stand-in for WPFToolkit (Microsoft.Windows.Controls), which no registry serves: the DatePicker,
// DataGrid and DatePickerTextBox that 001_CBCustomCtrl names, handing on to the same controls built
// into WPF 4 (they keep the built-in look, as a derived control takes its base's default style).
// WPF 4 seals its DatePickerTextBox, so this one is a TextBox, as in the toolkit.
namespace Microsoft.Windows.Controls
{
    public class DatePicker : System.Windows.Controls.DatePicker { }

    public class DataGrid : System.Windows.Controls.DataGrid { }
}

namespace Microsoft.Windows.Controls.Primitives
{
    public class DatePickerTextBox : System.Windows.Controls.TextBox { }
}
