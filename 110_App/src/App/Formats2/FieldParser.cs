/*
 * Base column parser whose encoding key, text and title are fixed at construction; subclasses
 * supply Append, which applies one raw value to a target.
 */
using App.Import2;

namespace App.Formats2;

public abstract class FieldParser : ITextDocument
{
    private char key;
    private string text;
    private string title;

    public FieldParser(char key, string text, string title)
    {
        this.key = key;
        this.text = text;
        this.title = title;
    }

    public abstract void Append(string p0, ITypeProvider p1);

    /// <summary>
    /// Registry2 uses this key to index the parser.
    /// </summary>
    public char Encoding()
    {
        return key;
    }

    public string Text()
    {
        return text;
    }

    public void Text(string value)
    {
    }

    public string Title()
    {
        return title;
    }
}
