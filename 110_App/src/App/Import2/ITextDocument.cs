/*
 * Text document with read/write text, a title, an encoding given as a char, and Append with a type
 * provider.
 */
namespace App.Import2
{
    public interface ITextDocument
    {
        string Text();

        void Text(string value);

        string Title();

        char Encoding();

        void Append(string text, ITypeProvider provider);
    }
}
