/*
 * Generic contract for a type that fills itself from another instance of T.
 */
using System.Linq;

namespace valvinia.format
{
    public interface ICopyFrom<T>
    {
        void CopyFrom(T from);
    }
}
