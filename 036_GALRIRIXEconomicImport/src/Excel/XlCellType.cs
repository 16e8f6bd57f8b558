/*
 * Excel's XlCellType values, declared as an interop enum that the runtime matches to the Excel
 * type library by the GUID and name in TypeIdentifier. The numbers must equal Excel's own.
 */
using System.Runtime.InteropServices;

namespace Excel {
    [System.Runtime.InteropServices.TypeIdentifierAttribute("00020813-0000-0000-c000-000000000046", "Excel.XlCellType")]
    public enum XlCellType {
        xlCellTypeBlanks = 4,
        xlCellTypeConstants = 2,
        xlCellTypeFormulas = -4123,
        xlCellTypeLastCell = 11,
        xlCellTypeComments = -4144,
        xlCellTypeVisible = 12,
        xlCellTypeAllFormatConditions = -4172,
        xlCellTypeSameFormatConditions = -4173,
        xlCellTypeAllValidation = -4174,
        xlCellTypeSameValidation = -4175,
    }
}
