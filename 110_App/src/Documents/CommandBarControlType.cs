/*
 * Control types linked through TypeIdentifier to Office.MsoControlType, numbered without gaps from
 * Custom at 0 to Window at 22.
 */
using System.Runtime.InteropServices;

namespace Documents
{
    [TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoControlType")]
    public enum CommandBarControlType
    {
        Custom = 0,
        Button = 1,
        SplitButton = 2,
        Dropdown = 3,
        EditBox = 4,
        ComboBox = 5,
        ButtonPopup = 6,
        SplitDropdown = 7,
        OcxDropdown = 8,
        GraphicDropdown = 9,
        Palette = 10,
        GraphicPalette = 11,
        Spinner = 12,
        Label = 13,
        Menu = 14,
        Group = 15,
        Separator = 16,
        Tab = 17,
        TabGroup = 18,
        /// <summary>
        /// ContractInterfaces and ComModels sit among the control types at 19 and 21. Enums cross
        /// the interop boundary as their integer values, so each explicit number must stay as
        /// written.
        /// </summary>
        ContractInterfaces = 19,
        Status = 20,
        ComModels = 21,
        Window = 22,
    }
}
