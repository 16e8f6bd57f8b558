/*
 * Backend kinds; Db opens connections only for MsAccess and PostgreSql.
 */
namespace SELRERA.DB
{
    public enum DbTypes
    {
        Unknown,
        MsAccess,
        PostgreSql,
        Litedb
    }
}
