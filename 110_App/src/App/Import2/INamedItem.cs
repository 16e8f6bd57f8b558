/*
 * A name that is read and written through an overloaded Name method pair.
 */
namespace App.Import2
{
    public interface INamedItem
    {
        string Name();

        void Name(string value);
    }
}
