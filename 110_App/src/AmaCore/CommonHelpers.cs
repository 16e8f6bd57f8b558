/*
 * Static helpers shared across the app for turning values into display text and back, working with
 * dates, turning integer ids into Guids, cleaning file names, temp-file and folder I/O, XML
 * serialization, hashing and text encryption. Formats, patterns, month names and file extensions
 * all come from StringTable, so output depends on those entries. BaseDate serves as the "no date"
 * sentinel: ParseDate returns it on failure, IsValidDate tests against it, and FormatDate renders
 * any date in its year as empty-date text. The members hold no shared mutable state and can be
 * called in any order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Resources;
using App.Schema;
namespace AmaCore
{
    /// <summary>
    /// StandardModule gives the class Visual Basic module semantics, so VB callers can use its
    /// members unqualified; ComVisible exposes it to COM clients.
    /// </summary>
    [StandardModule]
    [ComVisible(true)]
    public sealed class CommonHelpers
    {

        public const string TemporaryFileName = "TemporaryFile";

        public static string GuidToText(Guid value)
        {
            // The Guid format specifier comes from StringTable, so the text layout depends on that
            // entry.
            return value.ToString(StringTable.GuidFormat());
        }

        public static string DoubleToText(double value)
        {
            // Formats through Visual Basic Strings.Format rather than ToString, so the StringTable
            // pattern is read with VB format rules and the current culture.
            return Strings.Format(value, StringTable.NumberFormat());
        }

        public static string DecimalToText(decimal value)
        {
            return Strings.Format(value, StringTable.NumberFormat());
        }

        public static string DoubleToCurrencyText(double value)
        {
            return Strings.Format(value, StringTable.CurrencyFormat());
        }

        public static string DecimalToCurrencyText(decimal value)
        {
            return Strings.Format(value, StringTable.CurrencyFormat());
        }

        public static double ParseDouble(string text)
        {
            // NumberStyles.Currency accepts currency symbols, group separators, parentheses and a
            // decimal point under the current culture; bad or null text throws rather than
            // returning a default.
            return double.Parse(text, NumberStyles.Currency);
        }

        public static int ParseIntOrDefault(string text, int defaultValue = 0)
        {
            int parsed = 0;
            // A failed TryParse (null, non-numeric, outside the int range) yields defaultValue;
            // e.g. ("12x", 7) returns 7.
            defaultValue = int.TryParse(text, out parsed) ? parsed : defaultValue;
            return defaultValue;
        }

        public static string FormatDateWithMarkers(DateTime date)
        {
            // The same marker goes on both sides of the date; the three marker methods differ only
            // in the date format placed between the markers.
            return StringTable.DateMarker() + date.ToString(StringTable.MarkedDateFormat()) + StringTable.DateMarker();
        }

        public static string FormatDateWithAltMarkers(DateTime date)
        {
            return StringTable.DateMarker() + date.ToString(StringTable.AltMarkedDateFormat()) + StringTable.DateMarker();
        }

        public static string FormatDateWithTrailingMarkers(DateTime date)
        {
            return StringTable.DateMarker() + date.ToString(StringTable.TrailingMarkedDateFormat()) + StringTable.DateMarker();
        }

        public static DateTime BaseDate()
        {
            // Midnight, 1 January 1900: the sentinel for a missing or unparsable date.
            return new DateTime(1900, 1, 1, 0, 0, 0);
        }

        public static bool IsValidDate(string text, DateMode mode = DateMode.Short)
        {
            bool result;
            if (mode == DateMode.Short)
            {
                // Short mode uses VB IsDate rather than ParseDate, so it accepts whatever IsDate
                // accepts, not only the two exact formats ParseDate tries.
                result = Information.IsDate(text);
            }
            else
            {
                // Long mode counts text as valid when ParseDate gives anything but BaseDate; the
                // empty-date text therefore counts as valid, because ParseDate maps it to today.
                result = (DateTime.Compare(ParseDate(text, mode), BaseDate()) != 0);
            }
            return result;
        }

        public static Guid ParseGuid(string text)
        {
            Guid result = default(Guid);
            // Null or empty text leaves the default, which equals Guid.Empty.
            if (!string.IsNullOrEmpty(text))
            {
                try
                {
                    result = new Guid(text);
                }
                catch (FormatException)
                {
                    // Text that is not Guid syntax may be a numeric id: "42" becomes
                    // GuidFromLong(42), while negative or non-numeric text becomes Guid.Empty.
                    int number = 0;
                    if (int.TryParse(text, out number) && number >= 0)
                    {
                        result = GuidFromLong((long)number);
                    }
                    else
                    {
                        result = Guid.Empty;
                    }
                }
            }
            return result;
        }

        public static Guid GuidFromInt(int value)
        {
            // The integer's bytes fill the first four of sixteen bytes and the rest stay zero, so
            // GuidToInt returns the original value; e.g. 5 gives a Guid whose first byte is 5 and
            // all others 0 on a little-endian machine.
            byte[] array = new byte[16];
            BitConverter.GetBytes(value).CopyTo(array, 0);
            return new Guid(array);
        }

        public static Guid GuidFromLong(long value)
        {
            byte[] array = new byte[16];
            // Same as GuidFromInt but fills eight bytes; GuidToLong reverses it.
            BitConverter.GetBytes(value).CopyTo(array, 0);
            return new Guid(array);
        }

        public static long GuidToLong(Guid value)
        {
            // Reads only the first eight bytes, so any Guid not built by GuidFromLong still yields
            // a number, taken from its leading bytes.
            return BitConverter.ToInt64(value.ToByteArray(), 0);
        }

        public static int GuidToInt(Guid value)
        {
            return BitConverter.ToInt32(value.ToByteArray(), 0);
        }

        public static DateTime ParseDate(string text, DateMode mode)
        {
            // Starting from BaseDate means every failed path below returns the sentinel instead of
            // throwing.
            DateTime dateTime = BaseDate();
            DateTime result;
            if (string.IsNullOrEmpty(text))
            {
                result = dateTime;
            }
            else
            {
                if (mode == DateMode.Short)
                {
                    try
                    {
                        // Tries the two exact StringTable formats under the current thread
                        // culture; any FormatException becomes BaseDate.
                        dateTime = DateTime.ParseExact(text, new string[] { StringTable.CachedString947(), StringTable.CachedString948() }, Thread.CurrentThread.CurrentCulture, DateTimeStyles.None);
                    }
                    catch (FormatException)
                    {
                        dateTime = BaseDate();
                    }
                }
                else
                {
                    // FormatDate of BaseDate in Long mode gives the empty-date text, so text equal
                    // to it parses as today's date, not the sentinel.
                    if (Operators.CompareString(text, FormatDate(BaseDate(), DateMode.Long), false) == 0)
                    {
                        return DateTime.Now.Date;
                    }
                    string pattern = StringTable.MonthPatternPrefix();
                    int month = 1;
                    do
                    {
                        // Builds an alternation of all twelve month names, each followed by the
                        // separator from StringTable.
                        pattern = pattern + MonthName(month) + StringTable.PatternSeparator();
                        month = checked(month + 1);
                    }
                    while (month <= 12);
                    // Drops the last character, the separator after December, before closing the
                    // pattern with the suffix.
                    pattern = pattern.Remove(checked(pattern.Length - 1), 1) + StringTable.MonthPatternSuffix();
                    Regex regex = new Regex(pattern);
                    if (regex.IsMatch(text))
                    {
                        Match match = regex.Match(text);
                        if (match.Success)
                        {
                            month = 1;
                            do
                            {
                                // Binary, case-sensitive comparison of the captured month against
                                // each name; the pattern must define the month, year and day
                                // groups named in StringTable.
                                if (Operators.CompareString(MonthName(month), match.Groups[StringTable.MonthGroupName()].Value, false) == 0)
                                {
                                    try
                                    {
                                        // An impossible date such as 31 in a 30-day month, or
                                        // non-numeric groups, throws here and falls back to
                                        // BaseDate.
                                        dateTime = new DateTime(Conversions.ToInteger(match.Groups[StringTable.YearGroupName()].Value), month, Conversions.ToInteger(match.Groups[StringTable.DayGroupName()].Value));
                                        dateTime = dateTime.Date;
                                    }
                                    catch (Exception)
                                    {
                                        dateTime = BaseDate();
                                    }
                                    // Stops at the first month that matches; text that matches no
                                    // month leaves BaseDate.
                                    break;
                                }
                                month = checked(month + 1);
                            }
                            while (month <= 12);
                        }
                    }
                }
                result = dateTime;
            }
            return result;
        }

        public static string FormatDate(DateTime date, DateMode mode = DateMode.Long)
        {
            string result;
            if (mode == DateMode.Short)
            {
                // Short mode uses the current culture's short date pattern.
                result = date.ToShortDateString();
            }
            else
            {
                // Any date in year 1900, not only BaseDate itself, is shown as the empty-date
                // text.
                if (date.Year == BaseDate().Year)
                {
                    result = StringTable.EmptyDateText();
                }
                else
                {
                    // The day is not zero-padded; e.g. 5 March 2021 gives "5", the separator, the
                    // March name, the separator, "2021" and the year suffix.
                    result = date.Day.ToString() + StringTable.DateSeparator() + MonthName(date.Month) + StringTable.DateSeparator() + date.Year.ToString() + StringTable.YearSuffix();
                }
            }
            return result;
        }

        public static string FormatDateOrEmpty(DateTime date)
        {
            string text = date.ToString(StringTable.SortableDateFormat());
            string result;
            // Falls back to NoDateText only when the formatted text comes out empty.
            if (text.Length > 0)
            {
                result = text;
            }
            else
            {
                result = StringTable.NoDateText();
            }
            return result;
        }

        public static string NormalizeDateString(string text)
        {
            string pattern = StringTable.DateCleanupPattern();
            // Strips whatever the cleanup pattern matches before parsing; null text makes
            // Regex.Replace throw.
            text = Regex.Replace(text, pattern, string.Empty);
            DateTime parsed;
            string result;
            // Parses with the current culture; unparsable text returns an empty string instead of
            // throwing.
            if (DateTime.TryParse(text, out parsed))
            {
                result = parsed.ToShortDateString();
            }
            else
            {
                result = string.Empty;
            }
            return result;
        }

        public static string FormatDateLong(DateTime date)
        {
            // Fills five placeholders in order: day, month name, year, hour on a 0 to 23 clock,
            // and minute formatted with MinuteFormat.
            return string.Format(StringTable.LongDateFormat(), new object[]
            {
          date.Day.ToString(),
          MonthName(date.Month),
          date.Year.ToString(),
          date.Hour.ToString(),
          date.Minute.ToString(StringTable.MinuteFormat())
            });
        }

        public static string MonthName(int month)
        {
            string result;
            switch (month)
            {
                case 1:
                    result = StringTable.MonthJanuary();
                    break;
                case 2:
                    result = StringTable.MonthFebruary();
                    break;
                case 3:
                    result = StringTable.MonthMarch();
                    break;
                case 4:
                    result = StringTable.MonthApril();
                    break;
                case 5:
                    result = StringTable.MonthMay();
                    break;
                case 6:
                    result = StringTable.MonthJune();
                    break;
                case 7:
                    result = StringTable.MonthJuly();
                    break;
                case 8:
                    result = StringTable.MonthAugust();
                    break;
                case 9:
                    result = StringTable.MonthSeptember();
                    break;
                case 10:
                    result = StringTable.MonthOctober();
                    break;
                case 11:
                    result = StringTable.MonthNovember();
                    break;
                case 12:
                    result = StringTable.MonthDecember();
                    break;
                default:
                    // Values outside 1 to 12 come back as the number's text, e.g. 13 gives "13".
                    result = month.ToString();
                    break;
            }
            return result;
        }

        public static int MonthsBetween(DateTime startDate, DateTime endDate)
        {
            // Counts calendar-month boundaries and ignores the day: 30 Nov 2020 to 1 Feb 2021 is
            // (1 * 12) + 2 - 11 = 3. A negative result means endDate's month is earlier.
            return checked((endDate.Year - startDate.Year) * 12 + endDate.Month - startDate.Month);
        }

        public static IEnumerable<DateTime> MonthsRange(DateTime startDate, DateTime endDate)
        {
            // Includes both end months, each as the first of the month: Nov 2020 to Feb 2021 gives
            // 12 + (2 - 11 + 1) = 4 dates, Nov through Feb. An end month before the start gives a
            // negative count, and Enumerable.Range throws.
            return from offset in Enumerable.Range(0, checked((endDate.Year - startDate.Year) * 12 + (endDate.Month - startDate.Month + 1)))
                   select new DateTime(startDate.Year, startDate.Month, 1).AddMonths(offset);
        }

        public static bool IsInteger(string text)
        {
            bool result;
            try
            {
                // Null, non-numeric or out-of-range text throws and is reported as false.
                int.Parse(text);
                result = true;
            }
            catch (Exception)
            {
                result = false;
            }
            return result;
        }

        public static int ExtractFirstInteger(string text)
        {
            int i = 0;
            // No regex match gives an empty Value, which fails TryParse, as does a match too large
            // for an int; both return -1.
            return Conversions.ToInteger(Interaction.IIf(int.TryParse(Regex.Match(text, StringTable.IntegerPattern()).Value, out i), i, -1));
        }

        public static List<long> ExtractAllLongs(string text)
        {
            List<long> list = new List<long>();
            IEnumerator enumerator = Regex.Matches(text, StringTable.LongPattern()).GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    Match match = (Match)enumerator.Current;
                    if (match.Success)
                    {
                        // Conversions.ToLong throws if a matched value does not fit in a long.
                        list.Add(Conversions.ToLong(match.Value));
                    }
                }
            }
            finally
            {
                IDisposable disposable = enumerator as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            return list;
        }

        public static string SanitizeFileName(string name)
        {
            StringBuilder stringBuilder = new StringBuilder();
            // Trims before replacing, so the character swaps below can still leave leading or
            // trailing spaces.
            stringBuilder.Append(name.Trim());
            stringBuilder.Replace(Conversions.ToString(Strings.Chr(171)), StringTable.EmptyText());
            stringBuilder.Replace(Conversions.ToString(Strings.Chr(187)), StringTable.EmptyText());
            // Path separators and the other reserved characters are swapped for visible
            // substitutes first; the invalid-character loops below would otherwise just delete
            // them.
            stringBuilder.Replace('\\', '-');
            stringBuilder.Replace('/', '-');
            stringBuilder.Replace('<', ' ');
            stringBuilder.Replace('>', ' ');
            stringBuilder.Replace('?', '_');
            stringBuilder.Replace(StringTable.FileNameRemovedText(), StringTable.EmptyText());
            stringBuilder.Replace('|', ' ');
            stringBuilder.Replace(':', ' ');
            stringBuilder.Replace('*', '-');
            // Deletes any remaining character the platform forbids in file names, then in paths.
            char[] invalidFileNameChars = Path.GetInvalidFileNameChars();
            for (int i = 0; i < invalidFileNameChars.Length; i = checked(i + 1))
            {
                char c = invalidFileNameChars[i];
                stringBuilder.Replace(c.ToString(), StringTable.EmptyText());
            }
            char[] invalidPathChars = Path.GetInvalidPathChars();
            for (int j = 0; j < invalidPathChars.Length; j = checked(j + 1))
            {
                char c = invalidPathChars[j];
                stringBuilder.Replace(c.ToString(), StringTable.EmptyText());
            }
            return stringBuilder.ToString();
        }

        public static string SanitizeFileNameStrict(string name)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(name.Trim());
            stringBuilder.Replace(Conversions.ToString(Strings.Chr(171)), StringTable.EmptyText());
            stringBuilder.Replace(Conversions.ToString(Strings.Chr(187)), StringTable.EmptyText());
            stringBuilder.Replace('\\', '-');
            stringBuilder.Replace('/', '-');
            stringBuilder.Replace('<', ' ');
            stringBuilder.Replace('>', ' ');
            stringBuilder.Replace('?', '_');
            stringBuilder.Replace(StringTable.FileNameRemovedText(), StringTable.EmptyText());
            stringBuilder.Replace('|', ' ');
            stringBuilder.Replace(':', ' ');
            stringBuilder.Replace('*', '-');
            // Beyond the lenient version, removes a second StringTable text and turns every space
            // into an underscore, including spaces just produced from '<', '>', '|' and ':'; e.g.
            // "a:b" gives "a_b" here but "a b" from SanitizeFileName.
            stringBuilder.Replace(StringTable.StrictFileNameRemovedText(), StringTable.EmptyText());
            stringBuilder.Replace(' ', '_');
            char[] invalidFileNameChars = Path.GetInvalidFileNameChars();
            for (int i = 0; i < invalidFileNameChars.Length; i = checked(i + 1))
            {
                char c = invalidFileNameChars[i];
                stringBuilder.Replace(c.ToString(), StringTable.EmptyText());
            }
            char[] invalidPathChars = Path.GetInvalidPathChars();
            for (int j = 0; j < invalidPathChars.Length; j = checked(j + 1))
            {
                char c = invalidPathChars[j];
                stringBuilder.Replace(c.ToString(), StringTable.EmptyText());
            }
            return stringBuilder.ToString();
        }

        public static string ComputeMd5Hash(string text)
        {
            // ASCII encoding turns each non-ASCII character into '?' before hashing, so strings
            // differing only there hash alike.
            return BytesToHex(new MD5CryptoServiceProvider().ComputeHash(Encoding.ASCII.GetBytes(text)));
        }

        private static string BytesToHex(byte[] bytes)
        {
            // The capacity is only a starting size; the builder grows as each byte's hex text is
            // appended.
            StringBuilder stringBuilder = new StringBuilder(bytes.Length);
            checked
            {
                for (int i = 0; i <= bytes.Length - 1; i++)
                {
                    stringBuilder.Append(bytes[i].ToString(StringTable.HexByteFormat()));
                }
                return stringBuilder.ToString();
            }
        }

        public static long ExtractFirstLong(string path)
        {
            long freeBytes = 0;
            long totalBytes = 0;
            long totalFreeBytes = 0;
            // Returns the free-bytes value that GetDiskFreeSpaceEx fills for the path plus
            // StringTable's suffix; the call's return value is not checked, so the result stays 0
            // unless the call fills it.
            NativeMethods.GetDiskFreeSpaceEx(path + StringTable.PathSuffix(), ref freeBytes, ref totalBytes, ref totalFreeBytes);
            return freeBytes;
        }

        public static void CopyPath(string sourcePath, string targetFolder)
        {
            // The copy keeps the source's last path segment under targetFolder, whether the source
            // is a folder or a file.
            string text = Path.Combine(targetFolder, Path.GetFileName(sourcePath));
            if (Directory.Exists(sourcePath))
            {
                if (!Directory.Exists(text))
                {
                    Directory.CreateDirectory(text);
                }
                string[] directories = Directory.GetDirectories(sourcePath);
                int i = 0;
                int num = directories.Length;
                while (i < num)
                {
                    // Subfolders are copied recursively before this folder's own files.
                    CopyPath(directories[i], text);
                    i = checked(i + 1);
                }
                string[] files = Directory.GetFiles(sourcePath);
                for (int j = 0; j < files.Length; j = checked(j + 1))
                {
                    string text2 = files[j];
                    if (File.Exists(Path.Combine(text, Path.GetFileName(text2))))
                    {
                        // Existing target files are deleted first because File.Copy without
                        // overwrite throws when the target exists.
                        File.Delete(Path.Combine(text, Path.GetFileName(text2)));
                    }
                    File.Copy(text2, Path.Combine(text, Path.GetFileName(text2)));
                }
            }
            // A source path that is neither a folder nor a file copies nothing.
            if (File.Exists(sourcePath))
            {
                if (File.Exists(text))
                {
                    File.Delete(text);
                }
                File.Copy(sourcePath, text);
            }
        }

        public static string BuildTempPath(string name, bool appendTimestamp = true, FileNameKind kind = FileNameKind.Default)
        {
            string text = StringTable.EmptyText();
            FileNameKind selectedKind = kind;
            // Default uses the temp extension, Backup and Archive their own; any other value
            // leaves the extension empty.
            if (selectedKind != FileNameKind.Default)
            {
                if (selectedKind != FileNameKind.Backup)
                {
                    if (selectedKind == FileNameKind.Archive)
                    {
                        text = StringTable.ArchiveExtension();
                    }
                }
                else
                {
                    text = StringTable.BackupExtension();
                }
            }
            else
            {
                text = StringTable.TempExtension();
            }
            if (appendTimestamp)
            {
                ITimestamped source = new TimestampSource();
                // The tick count keeps repeated names apart, e.g. "report" becomes "report",
                // separator, ticks, then the extension.
                name = name + StringTable.NameSeparator() + Conversions.ToString(source.GetTimestamp().Ticks) + text;
            }
            else
            {
                name += text;
            }
            // Every result lies in the configured temp folder; the name is not sanitized here.
            return Path.Combine(AppConfig.Instance().TempFolder(), name);
        }

        public static string WriteBytesToFile(byte[] data, string path = "")
        {
            if (Operators.CompareString(path, StringTable.EmptyText(), false) == 0)
            {
                // An empty path means a fresh timestamped temp file; the chosen path is returned
                // so the caller can find it.
                path = BuildTempPath(StringTable.TemporaryFileBaseName(), true, FileNameKind.Default);
            }
            FileStream fileStream = null;
            checked
            {
                string result;
                try
                {
                    // File.Create overwrites an existing file at the path.
                    fileStream = File.Create(path);
                    fileStream.Write(data, 0, data.Length);
                    fileStream.Close();
                    result = path;
                }
                finally
                {
                    if (fileStream != null)
                    {
                        // Dispose runs even if Create or Write throws; after the Close above it
                        // has no more to do.
                        fileStream.Dispose();
                    }
                }
                return result;
            }
        }

        public static void ClearReadOnlyAttribute(string path)
        {
            FileInfo fileInfo = new FileInfo(path);
            // Clears only the read-only bit and keeps every other attribute.
            fileInfo.Attributes = (fileInfo.Attributes & ~FileAttributes.ReadOnly);
        }

        public static byte[] ReadAllBytes(string path)
        {
            // FileShare.ReadWrite lets the read succeed while other processes have the file open
            // for writing.
            FileStream fileStream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            BinaryReader binaryReader = new BinaryReader(fileStream);
            long length = new FileInfo(path).Length;
            // Files over int.MaxValue bytes make the checked cast throw OverflowException; if the
            // file shrinks after its length is read, ReadBytes returns fewer bytes.
            byte[] result = binaryReader.ReadBytes(checked((int)length));
            fileStream.Close();
            return result;
        }

        public static string SerializeArrayList(ArrayList list)
        {
            return SerializeToXml(list, typeof(ArrayList));
        }

        public static ArrayList DeserializeArrayList(string xml)
        {
            // Expects XML made by SerializeArrayList; the cast throws if the root is not an
            // ArrayList.
            return (ArrayList)DeserializeFromXml(xml, typeof(ArrayList));
        }

        public static string SerializeToXml(object value, Type type)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(type);
            StringWriter stringWriter = new StringWriter();
            try
            {
                xmlSerializer.Serialize(stringWriter, value);
            }
            finally
            {
                // StringWriter keeps its buffer after Close, so ToString below still returns the
                // XML.
                stringWriter.Close();
            }
            return stringWriter.ToString();
        }

        public static object DeserializeFromXml(string xml, Type type)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(type);
            StringReader stringReader = new StringReader(xml);
            object objectValue;
            try
            {
                // Input that does not match the given type raises InvalidOperationException from
                // XmlSerializer.
                objectValue = xmlSerializer.Deserialize(stringReader);
            }
            finally
            {
                stringReader.Close();
            }
            return objectValue;
        }

        public static string Md5HexLower(byte[] data)
        {
            // BitConverter.ToString gives uppercase hex pairs joined by a separator; removing the
            // StringTable separator and lowering the case yields plain lowercase hex.
            return BitConverter.ToString(new MD5CryptoServiceProvider().ComputeHash(data)).Replace(StringTable.HexSeparator(), StringTable.EmptyText()).ToLower();
        }

        public static string EncryptText(string text)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            MemoryStream memoryStream = new MemoryStream();
            Rijndael rijndael = CreateCipher();
            // Key and IV come from CreateCipher each time, so equal plaintexts always give equal
            // ciphertexts and DecryptText reverses the result.
            CryptoStream cryptoStream = new CryptoStream(memoryStream, rijndael.CreateEncryptor(rijndael.Key, rijndael.IV), CryptoStreamMode.Write);
            cryptoStream.Write(bytes, 0, bytes.Length);
            // Closing the CryptoStream flushes the final padded block into memoryStream; reading
            // the array before this would lose that block.
            cryptoStream.Close();
            return Convert.ToBase64String(memoryStream.ToArray());
        }

        public static string DecryptText(string text)
        {
            byte[] buffer = Convert.FromBase64String(text);
            MemoryStream memoryStream = new MemoryStream();
            Rijndael rijndael = CreateCipher();
            // The decryptor also runs in write mode, pushing ciphertext through into memoryStream;
            // wrong key or damaged input throws CryptographicException when the stream is closed.
            CryptoStream cryptoStream = new CryptoStream(memoryStream, rijndael.CreateDecryptor(rijndael.Key, rijndael.IV), CryptoStreamMode.Write);
            cryptoStream.Write(buffer, 0, buffer.Length);
            cryptoStream.Close();
            return Encoding.UTF8.GetString(memoryStream.ToArray());
        }

        private static Rijndael CreateCipher()
        {
            Rijndael rijndael = Rijndael.Create();
            // Both values are ASCII-encoded StringTable texts; the Key and IV setters throw unless
            // the byte counts are sizes Rijndael supports.
            byte[] bytes = Encoding.ASCII.GetBytes(StringTable.CipherIv());
            byte[] bytes2 = Encoding.ASCII.GetBytes(StringTable.CipherKey());
            rijndael.Key = bytes2;
            rijndael.IV = bytes;
            return rijndael;
        }

        public static string ProtectText(string text)
        {
            // DPAPI with LocalMachine scope: any account on the same machine can unprotect the
            // result, but another machine cannot; UnprotectText must use the same entropy text.
            return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(text), Encoding.UTF8.GetBytes(StringTable.ProtectionEntropy()), DataProtectionScope.LocalMachine));
        }

        public static string UnprotectText(string text)
        {
            return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(StringTable.ProtectionEntropy()), DataProtectionScope.LocalMachine));
        }

        /// <summary>
        /// A DateTime built from a tick count; static readonly because a DateTime cannot be a C#
        /// const.
        /// </summary>
        public static readonly DateTime MinimumDate = new DateTime(599266080000000000L);

        /// <summary>
        /// Short selects culture or exact-format parsing and formatting; Long selects the
        /// month-name form.
        /// </summary>
        public enum DateMode
        {
            Short = 0,
            Long = 1
        }

        /// <summary>
        /// Picks the extension BuildTempPath appends.
        /// </summary>
        public enum FileNameKind
        {
            Default = 0,
            Backup = 1,
            Archive = 2
        }
    }
}
