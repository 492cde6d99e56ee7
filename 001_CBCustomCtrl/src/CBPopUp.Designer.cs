namespace CBCustomCtrl
{
using System.Windows;
using System.Windows.Controls;


/// <summary>
/// CBPopUp
/// </summary>
public partial class CBPopUp : Page 
{


}
}
