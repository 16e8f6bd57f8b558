/*
 * Source kinds stored as a byte, each tagged with a code string matching its value.
 */
using OBVEVO.Common.CS.DataMap;

namespace GALRIRIX.Economic.Subjects.Mock
{
    public enum SourceType : byte
    {
        [CodeAndDescription("0", "К")]
        post = 0,
        [CodeAndDescription("1", "ФК")]
        fax = 1
    };
}
