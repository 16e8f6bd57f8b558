/*
 * Bundles four independent, mutable strings, each backed by its own private field and null until
 * assigned; nothing validates them or ties them together.
 */
namespace App.Calendar2;

public class TextQuad
{
    private string firstText;
    private string secondText;
    private string thirdText;
    private string fourthText;

    public string FirstText
    {
        get => firstText;
        set => firstText = value;
    }

    public string SecondText
    {
        get => secondText;
        set => secondText = value;
    }

    public string ThirdText
    {
        get => thirdText;
        set => thirdText = value;
    }

    public string FourthText
    {
        get => fourthText;
        set => fourthText = value;
    }
}
