/*
 * Read/write display text and help text, each exposed as a getter and setter method pair.
 */
namespace App.Import2
{
    public interface IDisplayTextProvider
    {
        string DisplayText();

        void DisplayText(string value);

        string HelpText();

        void HelpText(string value);
    }
}
