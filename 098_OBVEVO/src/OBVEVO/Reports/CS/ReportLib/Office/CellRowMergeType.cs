/*
 * Byte-backed marker: no row merge, merge start, or continuation.
 */
namespace OBVEVO.Reports.CS.ReportLib.Office
{
    public enum CellRowMergeType : byte
    {
        None,
        Start,
        Continue
    };
};
