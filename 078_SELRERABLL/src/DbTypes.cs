/*
 * Lists the database kinds the business layer can tell apart.
 */
namespace SELRERA.BLL
{
    public enum DbTypes
    {
        Unknown,
        MsAccess,
        PostgreSql,
    }
}
