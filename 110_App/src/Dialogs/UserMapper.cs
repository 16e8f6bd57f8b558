/*
 * Converts user rows from the typed UserDataSet into User objects and builds the user column list.
 * UserRepository places that list both in its SELECT statements and in its INSERT column list,
 * with a PostgreSQL or default variant chosen by a flag.
 */
using System.Text;
using GARTARO.Domain;
using App.Resources;
using App.WebHost;

namespace Dialogs
{
    internal static class UserMapper
    {
        /// <summary>
        /// Every column is copied as it stands except manager_id, where a database NULL becomes
        /// Guid.Empty. Guid.Empty is the same value InsertUser treats as having no manager, so a
        /// load followed by an insert keeps that meaning.
        /// </summary>
        public static User ToUser(this UserDataSet.UserRecord row)
        {
            return new User
            {
                Id = row.id,
                Login = row.login,
                Password = row.password,
                FullName = row.full_name,
                Position = row.position,
                ManagerId = row.Ismanager_idNull() ? System.Guid.Empty : row.manager_id,
                Email = row.email,
                AccessLevel = row.access_level,
                NotifyAboutTask = row.notify_about_task
            };
        }

        /// <summary>
        /// Setting isAdmin to true omits only the manager column. The remaining fragments are
        /// appended in the same order in both dialects, so isPostgres true with isAdmin false gives
        /// the head, the manager column and then seven fragments.
        /// </summary>
        public static string BuildUserSelectSql(bool isPostgres, bool isAdmin = false)
        {
            StringBuilder sqlText = new StringBuilder();
            if (isPostgres)
            {
                sqlText.Append(StringTable.UserColumnsPostgresHead());
                if (!isAdmin)
                    sqlText.Append(StringTable.ManagerIdColumnPostgres());
                sqlText.Append(StringTable.UserColumnsPostgres1());
                sqlText.Append(StringTable.UserColumnsPostgres2());
                sqlText.Append(StringTable.UserColumnsPostgres3());
                sqlText.Append(StringTable.UserColumnsPostgres4());
                sqlText.Append(StringTable.UserColumnsPostgres5());
                sqlText.Append(StringTable.UserColumnsPostgres6());
                sqlText.Append(StringTable.UserColumnsPostgres7());
            }
            else
            {
                sqlText.Append(StringTable.UserColumnsDefaultHead());
                if (!isAdmin)
                    sqlText.Append(StringTable.ManagerIdColumnDefault());
                sqlText.Append(StringTable.UserColumnsDefault1());
                sqlText.Append(StringTable.UserColumnsDefault2());
                sqlText.Append(StringTable.UserColumnsDefault3());
                sqlText.Append(StringTable.UserColumnsDefault4());
                sqlText.Append(StringTable.UserColumnsDefault5());
                sqlText.Append(StringTable.UserColumnsDefault6());
                sqlText.Append(StringTable.UserColumnsDefault7());
            }
            return sqlText.ToString();
        }
    }
}
