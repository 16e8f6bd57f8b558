using System.Windows.Forms;
using OBVEVO.Common.CS.USettings;

namespace OBVEVO.Common.CS.Controls
{
  /// <summary>
  /// This enumerated type is used to determine the type of controls used by the address
  /// picker stack panel. Basically, it determines what the ProvinceControl should look like.
  /// </summary>
  public enum AddressPickerMode
  {
    /// <summary>
    /// ProvinceControl is a simple text box 
    /// </summary>
    TextBoxMode,

    /// <summary>
    /// ProvinceControl  is a OBVEVO.Common.CS.Controls.ComboBox
    /// </summary>
    ComboBoxMode,
  }
}
