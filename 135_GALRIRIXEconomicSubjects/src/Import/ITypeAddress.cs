/*
 * Exposes a get-only type address string for import code.
 */
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Subjects.Import
{
    public interface ITypeAddress
    {
        string typeAddress { get; }
    }
}
