/*
 * Action display kinds; by declaration order Empty is 0 and TextBox 7.
 */
namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
    public enum ActionTypes
    {
        Empty,
        Default,
        Icon,
        IconText,
        Checked,
        ComboBox,
        Menu,
        TextBox
    };
};
