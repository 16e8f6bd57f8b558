/*
 * Base column parser whose text starts from a string-table default and can be replaced, with a
 * string-table title and the fixed encoding key 'G'; subclasses supply Append. NamedField is a
 * plain pair of display text and help text, with both defaulting to empty strings.
 */
using App.Import2;
using App.Resources;

namespace App.Formats2;

public abstract class DefaultFieldParser : ITextDocument
{
    public string Content = StringTable.DefaultParserText();

    public DefaultFieldParser()
    {
    }

    public DefaultFieldParser(string text)
    {
        Content = text;
    }

    public abstract void Append(string p0, ITypeProvider p1);

    public string Text()
    {
        return Content;
    }

    public void Text(string value)
    {
        Content = value;
    }

    public string Title()
    {
        return StringTable.DefaultParserTitle();
    }

    public char Encoding()
    {
        // Registry2 indexes parsers by this char and throws on a repeat, so two subclasses of this
        // class cannot sit in one registry.
        return 'G';
    }
}

public class NamedField : IDisplayTextProvider
{
    private string displayText;
    private string helpText;

    public NamedField(string displayText, string helpText)
    {
        DisplayText(displayText);
        HelpText(helpText);
    }

    public NamedField(string displayText) : this(displayText, string.Empty)
    {
    }

    public NamedField() : this(string.Empty)
    {
    }

    public string DisplayText()
    {
        return displayText;
    }

    public void DisplayText(string value)
    {
        displayText = value;
    }

    public string HelpText()
    {
        return helpText;
    }

    public void HelpText(string value)
    {
        helpText = value;
    }
}
