/*
 * Turns error text from the pg_restore utility into a Russian message for the user. Translate runs
 * three checks in a fixed order: a regex for a missing role, a regex for an unsupported archive
 * header version, and a substring for an unrecognized configuration parameter. The first check
 * that matches returns a ready-made explanation. If none match, Translate returns the raw text, or
 * a generic message about exit code 1 when the text is empty. GetMatch wraps Regex.Match and
 * returns null for no match.
 */
using System;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace App.DebtorContacts
{
    class RestoreErrorTranslator
    {
		public string Translate(string errorText)
        {
            // Matches the Russian phrase "role "name" does not exist", where the role name is in
            // double quotes and made only of word characters.
            string roleNotExist = @"роль\s+\""\w+\""\sне\sсуществует";
            Match roleNotExistMatch = this.GetMatch(errorText, roleNotExist);
            if (roleNotExistMatch != null)
            {
                // Only the matched fragment is passed on. For the fragment роль "admin" не
                // существует, the role extracted is "admin", quotes included.
                return this.GetTextUserRoleNotExist(roleNotExistMatch.Value);
            }

            string incorrectBackupFormatRE = @"\[archiver\] unsupported version \(\S+\) in file header";
            Match incorrectBackupFormatMatch = this.GetMatch(errorText, incorrectBackupFormatRE);
            if (incorrectBackupFormatMatch != null)
            {
                return this.GetIncorrectBackupVersionError();
            }

            string message = "нераспознанный параметр конфигурации";
            // This is a plain, case-sensitive substring test, not a regex.
            if (errorText.Contains(message))
            {
                return this.GetIncorrectPostgreSQLVersion();
            }

			// This is the fallback used when no known pattern matched.
			if (!string.IsNullOrEmpty(errorText))
			{
				return errorText;
			}
			return "Утилита восстановления базы данных pg_restore завершила работу с кодом 1";
		}

        private string GetTextUserRoleNotExist(string text)
        {
            string roleRE = @"\""\w+\""";
            // The quotes are part of the match, so the message shows the role name in quotes.
            string roleIt = Regex.Match(text, roleRE).Value;
            return $"Роль {roleIt} не существует, создайте её и попробуйте снова восстановить базу данных";
        }

        private string GetIncorrectBackupVersionError()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Резервная копия базы данных была создана в более новой версии утилиты резервного копирования.");
            sb.AppendLine();
            sb.AppendLine("1) загрузите архив с актуальной версией PostgreSQL с официального сайта;");
            sb.AppendLine("2) распакуйте архив;");
            sb.AppendLine("3) перейдите в папку, куда вы распаковали архив, и в ней перейдите в папку bin;");
            sb.Append("4) скопируйте все файлы с расширением .dll и .lib, а также файлы pg_restore.exe и pg_dump.exe в папку pg_utils");
            sb.AppendLine(", которая расположена по пути, где установлена программа Помощник Арбитражного Управляющего;");
            sb.Append("5) попробуйте восстановить базу данных из резервной копии снова.");
            
            return sb.ToString();
        }

        private string GetIncorrectPostgreSQLVersion()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Вы пытаетесь восстановить базу данных из резервной копии,");
            sb.Append(" созданной на PostgreSQL версией выше,");
            sb.AppendLine(" чем версия PostgreSQL установленного у вас.");
            sb.AppendLine();
            sb.Append("Попробуйте обновить ваш PostgreSQL до актуальной версии");
            sb.Append(" и попытайтесь снова восстановить базу данных из резервной копии.");

            return sb.ToString();
        }

        private Match GetMatch(string text, string regEx)
        {
            Match result = Regex.Match(text, regEx);
            // An empty Value is treated as no match, so callers only need to compare the result
            // with null.
            if (result != null && !String.IsNullOrEmpty(result.Value))
            {
                return result;
            }
            return null;
        }
    }
}
