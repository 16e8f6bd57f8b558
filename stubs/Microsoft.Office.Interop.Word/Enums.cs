// Stand-in for the Word primary interop assembly (Microsoft.Office.Interop.Word): the constants the
// callers use, with Word's values.
namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveFormat { wdFormatDocument = 0, wdFormatText = 2, wdFormatRTF = 6, wdFormatHTML = 8, wdFormatFilteredHTML = 10, wdFormatXMLDocument = 12, wdFormatPDF = 17 }
    public enum WdAlertLevel { wdAlertsNone = 0 }
    public enum WdBookmarkSortBy { wdSortByName = 0 }
    public enum WdBorderType { wdBorderTop = -1, wdBorderLeft = -2, wdBorderBottom = -3, wdBorderRight = -4 }
    public enum WdBreakType { wdPageBreak = 7 }
    public enum WdCellVerticalAlignment { wdCellAlignVerticalTop = 0, wdCellAlignVerticalCenter = 1 }
    public enum WdColor { wdColorRed = 255, wdColorGreen = 32768, wdColorYellow = 65535 }
    public enum WdDocumentViewDirection { wdDocumentViewLtr = 1 }
    public enum WdFieldType { wdFieldMergeField = 59 }
    public enum WdFieldShading { wdFieldShadingNever = 0, wdFieldShadingAlways = 1, wdFieldShadingWhenSelected = 2 }
    public enum WdFindWrap { wdFindStop = 0, wdFindContinue = 1 }
    public enum WdGoToDirection { wdGoToLast = -1 }
    public enum WdGoToItem { wdGoToTable = 2, wdGoToLine = 3 }
    public enum WdLineStyle { wdLineStyleNone = 0, wdLineStyleSingle = 1, wdLineStyleInset = 24 }
    public enum WdMovementType { wdMove = 0, wdExtend = 1 }
    public enum WdOpenFormat { wdOpenFormatWebPages = 7 }
    public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2 }
    public enum WdProtectionType { wdAllowOnlyReading = 3 }
    public enum WdReplace { wdReplaceAll = 2 }
    public enum WdStatistic { wdStatisticPages = 2 }
    public enum WdUnits { wdCharacter = 1, wdStory = 6 }
    public enum WdViewType { wdNormalView = 1, wdPrintView = 3 }
    public enum WdWindowState { wdWindowStateMaximize = 1 }
}
