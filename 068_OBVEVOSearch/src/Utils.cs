/*
 * Static helpers for the search UI: reading an enum's Description for display, getting a file's
 * shell icon as a WPF image, and turning user text into a Lucene query by escaping special
 * characters and adding trailing wildcards. FuzzySearchPrepare relies on ReplaceSpecials, which
 * can call TrimAst to drop leading asterisks before escaping.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Media.Imaging;
using Lucene.Net.Search;
using Lucene.Net.Search.Highlight;
using System.Runtime.InteropServices;
using System.Text;
using System.ComponentModel;
using log4net;

namespace OBVEVO.Search
{
    public class Utils
    {
        [DllImport("shell32.dll", EntryPoint = "ExtractAssociatedIcon")]
        static extern IntPtr ExtractAssociatedIcon(IntPtr hInst, StringBuilder lpIconPath, out ushort lpiIcon);

        [DllImport("user32.dll", SetLastError = true)]
        [return: MarshalAs(UnmanagedType.Bool)]
        static extern bool DestroyIcon(IntPtr hIcon);

        /// <summary>
        /// Each entry is escaped on its own by putting a backslash before it, so "&amp;&amp;"
        /// becomes two escaped ampersands.
        /// </summary>
        public static List<string> LUCENE_SPECIALS = new List<string>
        { "+", "-", "&", "|", "!", "(", ")", "{", "}", "[", "]", "^", "\"", "~", "*", "?", ":" };

        public const string BS = "\\";

        public const char AST = '*';

        /// <summary>
        /// Форматирование значений перечислений выбираемых пользователем.
        /// Если есть атрибут Description, выводим его, в противном случае выводится оригинальное значение.
        /// </summary>
        /// <param name="val">Значение Enum</param>
        /// <returns>Описание значения</returns>
        public static string FormatEnum(Enum val)
        {
            // val must be a named member; for an undefined numeric value ToString gives digits,
            // and GetField finds no field of that name.
            var fi = val.GetType().GetField(val.ToString());

            var attributes = (DescriptionAttribute[])fi.GetCustomAttributes(typeof(DescriptionAttribute), false);

            // Only the first Description attribute is used.
            return (attributes.Length > 0) ? attributes[0].Description : val.ToString();
        }

        /// <summary>
        /// Получить иконку файла
        /// </summary>
        /// <param name="fileName">Полное имя файла</param>
        /// <returns></returns>
        public static ImageSource GetFileIcon(string fileName)
        {
            ImageSource result = null;

            // A path that does not exist returns null without calling the shell.
            if (File.Exists(fileName) || Directory.Exists(fileName))
            {
                ushort iconIndex;
                var shortPath = new StringBuilder(fileName);

                // ExtractAssociatedIcon may write a path back into its buffer, which is why a
                // StringBuilder is passed instead of a string.
                IntPtr _SmallIconHandle = ExtractAssociatedIcon(IntPtr.Zero, shortPath, out iconIndex);

                // The Icon does not own the handle, so it is destroyed once the BitmapSource copy exists.
                try
                {
                    using (var icon = Icon.FromHandle(_SmallIconHandle))
                    {
                        // Copies the pixels into a WPF BitmapSource, so the result stays valid
                        // after the handle is destroyed in the finally block.
                        result = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
                            icon.Handle,
                            new Int32Rect(0, 0, icon.Width, icon.Height),
                            BitmapSizeOptions.FromEmptyOptions());
                    }
                }
                finally
                {
                    if (_SmallIconHandle != IntPtr.Zero)
                        DestroyIcon(_SmallIconHandle);
                }
            }

            return result;
        }

        public static string FuzzySearchPrepare(string query)
        {
            // Split() with no arguments splits on any whitespace, so repeated spaces give empty
            // words; the length check below drops them.
            var words = query.Split();

            // The whole escaped query comes first, then each word of three or more characters with
            // a trailing wildcard; for example, "foo ab bar" becomes "foo ab bar foo* bar*".
            StringBuilder sb = new StringBuilder(ReplaceSpecials(query, false));

            foreach (var word in words)
                // Нечеткий поиск вставляем только если слова длине больше 2-х
                if (word.Length > 2)
                    sb.AppendFormat(" {0}*", ReplaceSpecials(word.Trim(AST, '?', '"'), false));

            return sb.ToString().TrimEnd();
        }
        /// <summary>
        /// Экранируем спецсимволы от lucene.
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public static string ReplaceSpecials(string query, bool removeast)
        {
            string text = query.Trim();

            // Сначала экранируем специальные символы (в том числе и бэкслэш).
            text = text.Replace(BS, BS + BS);
            // Leading asterisks are removed before escaping; if they were removed after it, they
            // would already have become a literal "\*".
            if(removeast)
                text = TrimAst(text);

            // Because backslashes were doubled first, "a+b" becomes "a\+b" while "a\b" becomes
            // "a\\b", and the backslashes added here are not doubled again.
            foreach (var special in LUCENE_SPECIALS)
                text = text.Replace(special, BS + special);

            return text;
        }

        private static string TrimAst(string text)
        {
            string result = text;
            // " *" is replaced with a space until none remains, so "a **b" becomes "a b";
            // asterisks inside or at the end of a word stay.
            string ret = " " + AST;

            // Обработка символа *.
            // 1. В начале слов.
            while (result.Contains(ret))
                result = result.Replace(ret, " ");

            // 2. В начале.
            while (result.Length > 0 && result[0] == AST)
                result = result.Remove(0, 1);

            // For example, "*foo *bar" becomes "*foo bar" after the first loop and "foo bar" after
            // the second.
            return result.Trim();
        }
    }
}
