/*
 * Builds an IDisplayTextProvider from a type provider, a name and a value.
 */
namespace App.Import2
{
    public interface IRecordFactory
    {
        IDisplayTextProvider Create(ITypeProvider provider, string name, string value);
    }
}
