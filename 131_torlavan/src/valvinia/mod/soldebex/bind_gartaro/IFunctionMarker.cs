/*
 * Marks a function with a MarkType, an enum declared in IМетоды.cs in this namespace.
 */
namespace valvinia.mod.soldebex.bind_gartaro
{
    public interface IFunctionMarker
    {
        void Mark(MarkType markType);
    }
}
