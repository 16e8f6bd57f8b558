/*
 * Extends Readable over Ходатайствовать with a procedure type, so petition entries that share one
 * value stay distinct.
 */
using OBVEVO.Domain.FA;

namespace GARTARO.Data.CS.FA.Helpers
{
    using OBVEVO.Domain.FA;
    public class ReadableTo : Readable<Ходатайствовать>
    {
        internal ReadableTo(Ходатайствовать v,Тип_процедуры p, string t) : base(v, t) { this.Procedure = p; }
        internal readonly Тип_процедуры Procedure;
    }
}
