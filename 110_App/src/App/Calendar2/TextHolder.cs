/*
 * Holds a single mutable string, null until it is set.
 */
namespace App.Calendar2;

public class TextHolder
{
    private string text;

    public string Text
    {
        get => text;
        set => text = value;
    }
}
