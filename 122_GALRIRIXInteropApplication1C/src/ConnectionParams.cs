/*
 * Holds the user, password and location of a 1C information base and converts them to and from
 * connection strings. SetConnectionSettings clears every field, then parses either a 7.7
 * command-line string or an 8.x key=value string into them. The ToString overloads go the other
 * way and build the same two formats, adding the password only on request. IsSrvType tells a
 * server base from a local directory, and it decides which location fields the 8.x string and the
 * display label use. Only the 7.7 and 8.0 versions are handled; other versions give false, empty
 * strings or a not-enough-data result.
 */
using System;
using System.Text;
using System.IO;
using System.Windows.Forms;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C
{
    /// <summary>
    /// Параметры подключения к 1С
    /// </summary>
    public class ConnectionParams
    {
        public string UserName1C = string.Empty;
        public string Password1C = string.Empty;
        public string SrvName1C = string.Empty;
        /// <summary>
        /// Base name on the server, written as Ref in 8.x strings. It is used only when IsSrvType
        /// is true.
        /// </summary>
        public string FileName1C = string.Empty;
        /// <summary>
        /// Local base directory, written as /d in 7.7 strings and File in 8.x strings. It is used
        /// when IsSrvType is false.
        /// </summary>
        public string LocalFile1C = string.Empty;
        /// <summary>
        /// True for a server base. For 8.x, SetConnectionSettings sets it from whether a Srvr value
        /// was found.
        /// </summary>
        public bool IsSrvType = false;

        /// <summary>
        /// Чистка параметров
        /// </summary>
        public void Clear()
        {
            this.UserName1C = string.Empty;
            this.Password1C = string.Empty;
            this.SrvName1C = string.Empty;
            this.FileName1C = string.Empty;
            this.LocalFile1C = string.Empty;
            this.IsSrvType = false;
        }

        /// <summary>
        /// Обработка строки для 1С 77
        /// </summary>
        /// <param name="cs1CData"></param>
        private void Process1C77String(string cs1CData)
        {
            // Each pass takes the segment from one '/' up to the next '/' or the end of the
            // string. It reads the switch letter right after the slash and the text between the
            // segment's first and last double quote. For /n"user" /d"C:\DB" the first pass gives n
            // and user and the second gives d and C:\DB. Other letters and empty values are
            // ignored, and the loop returns when no further '/' is found.
            int i = 0;
            int j = 0;
            while (true)
            {
                i = cs1CData.IndexOf('/', j);
                if (i == -1)
                    return;
                j = cs1CData.IndexOf('/', i + 1);
                if (j == -1)
                    j = cs1CData.Length;
                string subs = cs1CData.Substring(i, j - i);
                char ch = cs1CData[i + 1];
                subs = subs.Substring(subs.IndexOf('"') + 1, subs.LastIndexOf('"') - subs.IndexOf('"') - 1);
                if (subs.Length > 0)
                {
                    if (ch == 'n')
                        this.UserName1C = subs;
                    else
                        if (ch == 'd')
                        this.LocalFile1C = subs;
                }
            }
        }

        /// <summary>
        /// Обработка строки для 1С 8
        /// </summary>
        /// <param name="cs1CData"></param>
        private void Process1C8XString(string cs1CData)
        {
            // Each pass cuts one segment ending at ';', takes the key before the first '=' and the
            // value between the first and last double quote. For Srvr="host";Ref="base"; the
            // passes give Srvr, then Ref. Text after the last ';' is never read, and keys not
            // listed below, such as Pwd, are skipped.
            int i = 0;
            int j = 0;
            while (true)
            {
                j = cs1CData.IndexOf(';', i);
                if (j == -1)
                    return;
                string subs = cs1CData.Substring(i, j - i);
                string ident = subs.Substring(0, subs.IndexOf('='));
                subs = subs.Substring(subs.IndexOf('"') + 1, subs.LastIndexOf('"') - subs.IndexOf('"') - 1);
                // i moves past the ';' on every pass, whatever the value, so the next search
                // starts at the following segment.
                i = j + 1;
                if (subs.Length > 0)
                {
                    if (ident == "Usr")
                    {
                        this.UserName1C = subs;
                    }
                    else
                        if (ident == "File")
                        {
                            this.LocalFile1C = subs;
                        }
                        else
                            if (ident == "Srvr")
                            {
                                this.SrvName1C = subs;
                            }
                            else
                                if (ident == "Ref")
                                    this.FileName1C = subs;

                }
            }
        }

        /// <summary>
        /// Установка параметров подключения
        /// </summary>
        /// <param name="t1C">тип подключения</param>
        /// <param name="cs1CData">строка подключения</param>
        /// <returns></returns>
        public bool SetConnectionSettings(Version t1C, string cs1CData)
        {
            // Clearing first makes fields missing from cs1CData come out empty rather than keep
            // earlier values. Neither parser reads a password, so Password1C is empty after this
            // call.
            this.Clear();

            switch (t1C)
            {
                case Version.r1C77:
                    this.IsSrvType = false;
                    this.Process1C77String(cs1CData);
                    return true;
                case Version.r1С80:
                    this.Process1C8XString(cs1CData);
                    // Server mode is inferred here: a non-empty Srvr value makes this a server
                    // base.
                    this.IsSrvType = (SrvName1C.Length > 0);
                    return true;
            }
            // Any other version, including 8.1, leaves the fields cleared and returns false.
            return false;

        }

        /// <summary>
        /// Строка отображения подключения к 1С
        /// </summary>
        /// <returns></returns>
        public string GetLabelString()
        {
            StringBuilder strb = new StringBuilder();
            // Each part of the summary is appended only when its field is non-empty. Which
            // location parts appear follows IsSrvType.
            if (UserName1C != "" && UserName1C != null)
                strb.AppendFormat("пользователь 1С: \"{0}\"; ", UserName1C);
            if (Password1C != "" && Password1C != null)
                strb.AppendFormat("пароль пользователя 1С: \"{0}\"; ", StringToAsterisks(Password1C));
            if (!this.IsSrvType)
            {
                if (LocalFile1C != "" && LocalFile1C != null)
                    strb.AppendFormat("каталог информационной базы 1С: \"{0}\"; ", LocalFile1C);
            }
            else
            {
                if (SrvName1C != "" && SrvName1C != null)
                    strb.AppendFormat("имя сервера 1С: \"{0}\"; ", SrvName1C);
                if (FileName1C != "" && FileName1C != null)
                    strb.AppendFormat("имя информационной базы на сервере 1С: \"{0}\"; ", FileName1C);
            }

            // If no field was filled, the builder is still empty, and a fixed "no parameters
            // entered" message is returned instead.
            if (strb.ToString() == "")
                strb.Append("Параметры подключения не введены");

            return strb.ToString();
        }

        public string StringToAsterisks(string str)
        {
            StringBuilder strb = new StringBuilder();

            for (int i = 0; i < str.Length; i++)
            {
                strb.Append("*");
            }

            return strb.ToString();
        }

        /// <summary>
        /// For 7.7 any values are accepted. For 8.0 a server base needs both a server name and a
        /// base name, while a local base passes even without a directory. Other versions return
        /// false.
        /// </summary>
        public bool IsEnoughDataToConnect(Version t1C)
        {
            bool result = false;

            switch (t1C)
            {
                case Version.r1C77:
                    result = true;
                    break;
                case Version.r1С80:
                    result = this.IsSrvType ? (SrvName1C != null && SrvName1C != String.Empty && FileName1C != null && FileName1C != String.Empty) : true;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Представление строки подключения для 1С 7.7
        /// </summary>
        /// <returns></returns>
        public string ToString77(bool addPassword, ref bool havePwd)
        {
            havePwd = false;

            StringBuilder connect_string = new StringBuilder();
            
            // With user "user", password "p", directory C:\DB and addPassword true, the result is
            // /n"user" /p"p" /d"C:\DB" followed by a trailing space. Process1C77String reads the n
            // and d parts of such a string back.
            if (UserName1C != "" && UserName1C != null)
                connect_string.AppendFormat("/n\"{0}\" ", UserName1C);

            // havePwd tells the caller whether a password actually went into the string. It stays
            // false when addPassword is true but the password is empty.
            if (addPassword && Password1C != "" && Password1C != null)
            {
                connect_string.AppendFormat("/p\"{0}\" ", Password1C);
                havePwd = true;
            }

            if(LocalFile1C != "" && LocalFile1C != null)
                connect_string.AppendFormat("/d\"{0}\" ", LocalFile1C);

            return connect_string.ToString();
        }

        /// <summary>
        /// Представление строки подключения для 1С 8.x
        /// </summary>
        /// <returns></returns>
        public string ToString8X(bool addPassword, ref bool havePwd)
        {
            havePwd = false;

            StringBuilder connect_string = new StringBuilder();

            if (UserName1C != "" && UserName1C != null)
                connect_string.AppendFormat("Usr=\"{0}\";", UserName1C);

            if (addPassword && Password1C != "" && Password1C != null)
            {
                connect_string.AppendFormat("Pwd=\"{0}\";", Password1C);
                havePwd = true;
            }

            // Only one location pair is written, chosen by IsSrvType, so the other mode's fields
            // are ignored. A local base gives, for example, Usr="user";File="C:\DB"; which
            // Process1C8XString can parse back.
            if (!this.IsSrvType)
            {
                if (LocalFile1C != "" && LocalFile1C != null)
                    connect_string.AppendFormat("File=\"{0}\";", LocalFile1C);
            }
            else
            {
                if (SrvName1C != "" && SrvName1C != null)
                    connect_string.AppendFormat("Srvr=\"{0}\";", SrvName1C);

                if (FileName1C != "" && FileName1C != null)
                    connect_string.AppendFormat("Ref=\"{0}\";", FileName1C);
            }

            return connect_string.ToString();
        }

        /// <summary>
        /// Возвращает строку подключения к базе 1С
        /// </summary>
        /// <param name="version">Тип подключения 1С</param>
        /// <param name="containsPassword">Содержит ли строка пароль пользователя 1С</param>
        /// <returns></returns>
        public string ToString(Version version, bool addPassword, ref bool containsPassword)
        {
            switch (version)
            {
                case Version.r1C77:
                    return this.ToString77(addPassword, ref containsPassword);
                case Version.r1С80:
                    return this.ToString8X(addPassword, ref containsPassword);
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Возвращает строку подключения к 1С
        /// </summary>
        /// <param name="version">Версия 1С</param>
        /// <param name="addPassword">Добавить ли пароль пользователя к строке подключения</param>
        /// <returns></returns>
        public string ToString(Version version, bool addPassword)
        {
            // This overload passes a local flag and discards whether a password was added.
            bool dummy = false;
            switch (version)
            {
                case Version.r1C77:
                    return this.ToString77(addPassword, ref dummy);
                case Version.r1С80:
                    return this.ToString8X(addPassword, ref dummy);
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Представление строки подключения без пароля
        /// </summary>
        /// <returns></returns>
        public string ToStringWithoutPassword(Version version)
        {
            return this.ToString(version, false);
        }

        /// <summary>
        /// Представление строки подключения с паролем
        /// </summary>
        /// <returns></returns>
        public string ToStringWithPassword(Version version)
        {
            return this.ToString(version, true);
        }
    }
}
