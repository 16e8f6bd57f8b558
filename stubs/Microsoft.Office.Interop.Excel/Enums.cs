// Stand-in for the Excel primary interop assembly (Microsoft.Office.Interop.Excel): the constants
// the callers use, with Excel's values.
namespace Microsoft.Office.Interop.Excel
{
    public enum Constants { xlCenter = -4108, xlLeft = -4131, xlRight = -4152, xlTop = -4160 }
    public enum XlBorderWeight { xlThin = 2 }
    public enum XlFileFormat { xlWorkbookNormal = -4143, xlExcel8 = 56 }
    public enum XlHAlign { xlHAlignCenter = -4108, xlHAlignLeft = -4131, xlHAlignRight = -4152 }
    public enum XlLineStyle { xlContinuous = 1 }
    public enum XlSaveAsAccessMode { xlNoChange = 1, xlExclusive = 3 }
    public enum XlVAlign { xlVAlignBottom = -4107, xlVAlignCenter = -4108, xlVAlignTop = -4160 }
}
