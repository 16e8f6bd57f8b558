/*
 * Cell kinds linked by TypeIdentifier to the type Excel.XlCellType. The members are listed out of
 * numeric order, and several are negative, so no value can be derived from its position.
 */
using System.Runtime.InteropServices;

namespace App.Import2
{
    [TypeIdentifier("00020813-0000-0000-c000-000000000046", "Excel.XlCellType")]
    public enum CellKind
    {
        Formula = 4,
        Blank = 2,
        Errors = -4123,
        Constants = 11,
        Comments = -4144,
        Dates = 12,
        Empty = -4172,
        Numbers = -4173,
        Text = -4174,
        Validation = -4175,
    }
}
