namespace CBCustomCtrl
{
using System.Windows;
using System.Windows.Controls;
using TaskDialog;
using CBUtils;


/// <summary>
/// CBPopUp
/// </summary>
public partial class CBPopUp : Page 
{
    public CBPopUp()
    {
        // Loads the markup; named elements stay null until this runs.
        InitializeComponent();
    }

} // END CLASS DEFINITION CBPopUp
} // END NAMESPACE CBCustomCtrl
