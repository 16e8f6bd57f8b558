/*
 * One court sync line: an untyped id, a name and its change flags.
 */
using OBVEVO.Common;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Common
{
    public interface IInfoLine
    {
        object Id { get; set; }
        string Name { get; set; }
        Changes Changes { get; set; }
    }   // interface IInfoLine
}
