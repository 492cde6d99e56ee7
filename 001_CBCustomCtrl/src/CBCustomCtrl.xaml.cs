namespace CBCustomCtrl
{
using System.Windows;
using System.Windows.Controls;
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

    /// <summary>
    /// Storyboard of the popup: it lives in the grid's resources, for which the markup compiler
    /// makes no field, so it is looked up by its key.
    /// </summary>
    internal System.Windows.Media.Animation.Storyboard m_cStoryBoard
    {
        get { return (System.Windows.Media.Animation.Storyboard)m_cGridContent.Resources["m_cStoryBoard"]; }
    }

} // END CLASS DEFINITION CBPopUp
} // END NAMESPACE CBCustomCtrl
