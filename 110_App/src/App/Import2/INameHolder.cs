/*
 * Reads a string through Name3 and takes one through Name4.
 */
namespace App.Import2
{
    public interface INameHolder
    {
        string Name3();

        void Name4(string value);
    }
}
