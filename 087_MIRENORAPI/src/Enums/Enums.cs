/*
 * Two enums list the allowed recipient kinds and mail categories.
 */
namespace MIRENOR.API.Enums
{
    public enum RecipientType
    {
        Individual,
        LegalEntity
    }

    public enum MailCategory
    {
        Standard,
        Registered
    }
}
