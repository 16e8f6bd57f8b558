/*
 * Byte-backed headers numbered one to six, so zero names no member.
 */
namespace OBVEVO.Domain.ManagerReportPreview
{
    public enum HeaderDocumentType : byte
    {
        Header1 = 1,
        Header2,
        Header3,
        Header4,
        Header5,
        Header6
    }
}
