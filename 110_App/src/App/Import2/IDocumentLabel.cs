/*
 * An enum of nine document label fields, numbered 1 to 9.
 */
namespace App.Import2
{
    public enum IDocumentLabel
    {
        Caption = 1,
        Subtitle = 2,
        Title = 3,
        Description = 4,
        Author = 5,
        Keywords = 6,
        Category = 7,
        Comments = 8,
        Status = 9,
    }
}
