/*
 * Provides string extension methods that test digit strings against fixed weighted checksums or a
 * digit-count pattern. It also holds a filter that picks style-bearing elements out of a WinForms
 * HTML document, and a large set of file and folder paths built from the executing assembly's
 * directory. The path getters chain: AssemblyDirectory feeds BaseDirectory, and most other getters
 * combine BaseDirectory with a name field. Nothing is cached, so each access recomputes the path
 * from the assembly location. The checksum checks turn malformed text into false but throw on a
 * null string, and the object extensions serialize to JSON or print public properties to the
 * console.
 */
using GARTARO.DBHelpers;
using GARTARO.Settings;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Bankruptcy.Core
{
    /// <summary>
    /// Plain container with public fields and no behaviour. Items stays null until it is assigned.
    /// </summary>
    public class Payload
    {
        public bool IsEnabled;
        public string Title;
        public string Summary;
        public string[] Items;
    }

    /// <summary>
    /// The two checksum methods wrap their parsing in try/catch, so non-digit characters yield
    /// false instead of an exception.
    /// </summary>
    public static class CheckDigitValidator
    {
        // Проверка ИНН
        public static bool HasValidCheckDigits(this string inn)
        {
            // Only lengths 10 and 12 go on, so any other length, including empty, is rejected at
            // once. A null string throws here because this test sits outside the try.
            if (inn.Length != 10 && inn.Length != 12) return false;
            try
            {
                var coefficients = new List<int>();
                // Each character becomes one int, so coefficients holds the digits in order. A
                // letter, sign or space makes int.Parse throw, and the catch returns false.
                coefficients.AddRange(inn.Select(c => int.Parse(c.ToString())));

                if (inn.Length == 10)
                {
                    // Weighted sum of the first nine digits, reduced mod 11 and then mod 10 so
                    // that a remainder of 10 becomes 0. Example: for 1234567894 the sum is
                    // 2+8+30+12+25+54+28+48+72 = 279; 279 % 11 = 4, and 4 % 10 = 4, which equals
                    // the tenth digit, so the result is true.
                    var controlDigit10 = (2 * coefficients[0] + 4 * coefficients[1] + 10 * coefficients[2] + 3 * coefficients[3]
                        + 5 * coefficients[4] + 9 * coefficients[5] + 4 * coefficients[6] + 6 * coefficients[7] + 8 * coefficients[8]) % 11 % 10;

                    return coefficients[9] == controlDigit10;
                }
                else
                {
                    // First of the two check digits in the 12-digit form. It is weighted over the
                    // first ten digits and compared with the eleventh.
                    var controlDigit11 = (7 * coefficients[0] + 2 * coefficients[1] + 4 * coefficients[2] + 10 * coefficients[3]
                        + 3 * coefficients[4] + 5 * coefficients[5] + 9 * coefficients[6] + 4 * coefficients[7] + 6 * coefficients[8]
                        + 8 * coefficients[9]) % 11 % 10;

                    // The second check digit uses eleven weights and includes the eleventh digit
                    // itself, so an error in the eleventh digit also shifts what the twelfth must
                    // be.
                    var controlDigit12 = (3 * coefficients[0] + 7 * coefficients[1] + 2 * coefficients[2] + 4 * coefficients[3]
                        + 10 * coefficients[4] + 3 * coefficients[5] + 5 * coefficients[6] + 9 * coefficients[7] + 4 * coefficients[8] + 6 * coefficients[9]
                        + 8 * coefficients[10]) % 11 % 10;

                    // Both digits must match; a correct twelfth digit alone is not enough.
                    return (coefficients[10] == controlDigit11 && coefficients[11] == controlDigit12);
                }
            }
            catch (Exception)
            {
                // Any parse failure ends here as false rather than propagating to the caller.
                return false;
            }
        }

        // Проверка ОКПО
        public static bool MatchesPattern(this string okpo)
        {
            // Word boundaries on both sides mean a run of exactly 8 or exactly 10 digits matches,
            // while runs of 9 or 11 digits do not. IsMatch searches anywhere in the string, so
            // surrounding text is allowed: "code 12345678." matches. A new Regex is built on every
            // call, and a null argument makes IsMatch throw.
            var regex = new Regex("\\b[0-9]{8}\\b|\\b[0-9]{10}\\b");
            return regex.IsMatch(okpo);
        }

        // Проверка ОГРН/ОГРНИП
        public static bool HasValidLegacyCheckDigit(this string ogrn)
        {
            // Only lengths 13 and 15 go on. As in HasValidCheckDigits, a null string throws before
            // the try.
            if (ogrn.Length != 13 && ogrn.Length != 15) return false;
            try
            {
                // Reading the whole string as one long drives the arithmetic below. Non-numeric
                // text throws FormatException, and the catch returns false.
                var number = long.Parse(ogrn);
                if (ogrn.Length == 13)
                {
                    // Dividing by 10d keeps the last digit as a fraction. Then % 11d gives the
                    // remainder of the leading twelve digits plus that fraction, and Math.Floor
                    // drops the fraction. Example: 1000000000000 becomes 100000000000.0, whose
                    // remainder mod 11 is 10.
                    var controlDigit13 = (int)Math.Floor(number / 10d % 11d);
                    // A remainder of 10 maps to 0, so the example 1000000000000 passes because its
                    // last digit is 0.
                    var expectedControlDigit13 = controlDigit13 == 10 ? 0 : controlDigit13;

                    return (int.Parse(ogrn.Substring(12, 1)) == expectedControlDigit13);
                }
                else
                {
                    // The same fraction trick for the 15-digit form takes the leading fourteen
                    // digits mod 13. The extra % 10 turns remainders 10 to 12 into 0 to 2.
                    var controlDigit15 = (int)Math.Floor(number / 10d % 13d) % 10;

                    // The last character is parsed on its own and compared with the computed
                    // digit.
                    return (int.Parse(ogrn.Substring(14, 1)) == controlDigit15);
                }
            }
            catch (Exception)
            {
                return false;
            }
        }
    }

    public static class HtmlFieldFilter
    {
        /// <summary>
        /// Returns true only for STYLE elements and for LINK elements whose rel is stylesheet, and
        /// rejects either kind when media is print. Tags and attribute values compare
        /// case-insensitively. Example: a link with rel STYLESHEET and media screen passes, a style
        /// with media print does not, and a null element gives false.
        /// </summary>
        public static bool IsRelevantElement(HtmlElement element)
        {
            if (element == null) return false;

            // A null or empty TagName becomes empty, which matches neither accepted tag and is
            // rejected on the next test.
            string tagName = !string.IsNullOrEmpty(element.TagName) ? element.TagName : string.Empty;

            // Every other tag is rejected first, so the attribute tests below only ever see LINK
            // or STYLE.
            if (!(IsEqual(tagName, "LINK") || IsEqual(tagName, "STYLE"))) return false;

            // A print media value rejects the element whatever its tag or rel.
            if (IsEqual(element.GetAttribute("media"), "print")) return false;

            // A LINK whose rel is missing or holds anything but stylesheet, such as icon, is
            // rejected. STYLE elements skip this test.
            if (IsEqual(tagName, "LINK") && !IsEqual(element.GetAttribute("rel"), "stylesheet")) return false;

            // Only reached by a STYLE element, or a stylesheet LINK, whose media is not print.
            return true;
        }

        /// <summary>
        /// Null-aware comparison, ordinal and case-insensitive: two nulls are equal, a null first
        /// argument never equals a non-null second, and a non-null first argument against a null
        /// second is false.
        /// </summary>
        static bool IsEqual(string a, string b)
        {
            if (a == null && b == null) return true;
            return (a != null) && a.Equals(b, StringComparison.OrdinalIgnoreCase);
        }
    }

    public static partial class AppPaths
    {
        // Корневой каталог
        public static string AssemblyDirectory { get { return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location); } }

        /// <summary>
        /// Like the getters below, this is recomputed on every access from BaseDirectory.
        /// Path.Combine returns the second part alone when it is rooted, so an absolute name field
        /// replaces the base folder entirely.
        /// </summary>
        public static string ConfigFilePath { get { return Path.Combine(BaseDirectory, configDBName); } }

        /// <summary>
        /// The getter names and the name fields do not line up: DataFilePath uses LogConfigXmlName,
        /// LogFilePath uses WspMigratorConfigName, and CacheFilePath uses WspWorkPathConfigName, so
        /// locate files by the field.
        /// </summary>
        public static string DataFilePath { get { return Path.Combine(BaseDirectory, LogConfigXmlName); } }

        public static string CacheFilePath
        {
            get
            {
                // Path.Combine throws on a null part, so path is never null here. The empty-string
                // branch is reached only when both parts combine to an empty string, and the same
                // holds for every getter of this shape.
                string path = Path.Combine(BaseDirectory, WspWorkPathConfigName);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string LogFilePath
        {
            get
            {
                string path = Path.Combine(BaseDirectory, WspMigratorConfigName);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string TempFilePath
        {
            get
            {
                // TempFilePath resolves to the folder named by FolderData, not a file.
                string path = Path.Combine(BaseDirectory, FolderData);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string FolderStagePath
        {
            get
            {
                string path = Path.Combine(BaseDirectory, FolderStage);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string FolderDataPackages
        {
            get
            {
                string path = Path.Combine(BaseDirectory, FolderDataPcks);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath01
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath01Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath02
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath02Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath03
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath03Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath04
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath04Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath05
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath05Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// Built from AssemblyDirectory rather than BaseDirectory, so it sits beside the assembly
        /// instead of inside the base folder.
        /// </summary>
        public static string AssemblyBinPath { get { return Path.Combine(AssemblyDirectory, BinPathName); } }

        /// <summary>
        /// Joins any name under BaseDirectory. A rooted argument such as C:\x comes back unchanged,
        /// and a null argument throws.
        /// </summary>
        public static string CombineWithBase(string subFolderName) { return Path.Combine(BaseDirectory, subFolderName); }

        /// <summary>
        /// Every BaseDirectory-relative path in this class goes through this getter, so a change to
        /// BaseFolderName moves them all at once.
        /// </summary>
        public static string BaseDirectory { get { return Path.Combine(AssemblyDirectory, BaseFolderName); } }

        public static string AssemblyConfigFilePath
        {
            get
            {
                // Uses the same configDBName as ConfigFilePath but under AssemblyDirectory, so the
                // two point at different files unless BaseFolderName is empty.
                string path = Path.Combine(AssemblyDirectory, configDBName);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// Counterpart of CombineWithBase, rooted at AssemblyDirectory instead.
        /// </summary>
        public static string CombineWithAssembly(string subFolderName) { return Path.Combine(AssemblyDirectory, subFolderName); }

        public static string SubPath06
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath06Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath07
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath07Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath08
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath08Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath09
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath09Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath10
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath10Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath11
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath11Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// These one-line getters drop the empty-string branch. That branch only returns an empty
        /// string when the combined path is already empty, so the results match the block-bodied
        /// form.
        /// </summary>
        public static string SubPath12 { get { return Path.Combine(BaseDirectory, SubPath12Name); } }
        public static string SubPath13 { get { return Path.Combine(BaseDirectory, SubPath13Name); } }
        public static string SubPath14 { get { return Path.Combine(BaseDirectory, SubPath14Name); } }
        public static string SubPath15 { get { return Path.Combine(BaseDirectory, SubPath15Name); } }
        public static string SubPath16 { get { return Path.Combine(BaseDirectory, SubPath16Name); } }
        public static string SubPath17 { get { return Path.Combine(BaseDirectory, SubPath17Name); } }
        public static string SubPath18 { get { return Path.Combine(BaseDirectory, SubPath18Name); } }
        public static string SubPath19 { get { return Path.Combine(BaseDirectory, SubPath19Name); } }
        public static string Entities { get { return Path.Combine(BaseDirectory, EntitiesName); } }
        public static string SubPath20 { get { return Path.Combine(BaseDirectory, SubPath20Name); } }
        public static string Utilities { get { return Path.Combine(BaseDirectory, UtilitiesName); } }
        public static string SubPath21 { get { return Path.Combine(BaseDirectory, SubPath21Name); } }

        public static string SubPath22
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath22Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath23
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath23Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath24
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath24Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// Each query, Processed and ResultProcessed folder below is combined with BaseDirectory
        /// directly, not with this folder, so a change to ConstSMEV3_CommonPathWorkFolder does not
        /// move them.
        /// </summary>
        public static string PathWorkFolderSMEV3IN { get { return Path.Combine(BaseDirectory, ConstSMEV3_CommonPathWorkFolder); } }

        /// <summary>
        /// ORG, EMPL and CONTR each get nine getters: INN, OGRN and MRFO, each with a plain, a
        /// Processed and a ResultProcessed constant.
        /// </summary>
        public static string PathSMEV3_INN_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_INN_Processed_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_Processed);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_INN_ResultProcessed_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_ResultProcessed);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_Processed_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_Processed);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_ResultProcessed_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_ResultProcessed);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_Processed_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_Processed);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_ResultProcessed_ORG
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_ResultProcessed);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// The EMPL set has the same shape as the ORG set, using the Const_Query_*_EMPL names.
        /// </summary>
        public static string PathSMEV3_INN_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_INN_Processed_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_Processed_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_INN_ResultProcessed_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_ResultProcessed_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_Processed_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_Processed_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_ResultProcessed_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_ResultProcessed_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_Processed_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_Processed_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_ResultProcessed_EMPL
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_ResultProcessed_EMPL);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// The CONTR set repeats that shape, and only the constant names differ.
        /// </summary>
        public static string PathSMEV3_INN_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_INN_Processed_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_Processed_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_INN_ResultProcessed_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_INN_ResultProcessed_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_Processed_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_Processed_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_OGRN_ResultProcessed_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_OGRN_ResultProcessed_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_Processed_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_Processed_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string PathSMEV3_MRFO_ResultProcessed_CONTR
        {
            get
            {
                string path = Path.Combine(BaseDirectory, Const_Query_MRFO_ResultProcessed_CONTR);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        /// <summary>
        /// Like every getter in this class, these only build a string; they neither create the
        /// folder nor check that it exists.
        /// </summary>
        public static string SubPath25 { get { return Path.Combine(BaseDirectory, SubPath25Name); } }
        public static string SubPath26 { get { return Path.Combine(BaseDirectory, SubPath26Name); } }
        public static string SubPath27 { get { return Path.Combine(BaseDirectory, SubPath27Name); } }
        public static string SubPath28 { get { return Path.Combine(BaseDirectory, SubPath28Name); } }
        public static string SubPath29 { get { return Path.Combine(BaseDirectory, SubPath29Name); } }
        public static string SubPath30 { get { return Path.Combine(BaseDirectory, SubPath30Name); } }
        public static string SubPath31 { get { return Path.Combine(BaseDirectory, SubPath31Name); } }

        /// <summary>
        /// SubPath32 is the one block-bodied getter in this run; its value is the same combined
        /// path.
        /// </summary>
        public static string SubPath32
        {
            get
            {
                string path = Path.Combine(BaseDirectory, SubPath32Name);

                if (!string.IsNullOrEmpty(path)) return path;

                return string.Empty;
            }
        }

        public static string SubPath33 { get { return Path.Combine(BaseDirectory, SubPath33Name); } }
        public static string SubPath34 { get { return Path.Combine(BaseDirectory, SubPath34Name); } }
        public static string SubPath35 { get { return Path.Combine(BaseDirectory, SubPath35Name); } }
        public static string SubPath36 { get { return Path.Combine(BaseDirectory, SubPath36Name); } }
        public static string SubPath37 { get { return Path.Combine(BaseDirectory, SubPath37Name); } }
        public static string SubPath38 { get { return Path.Combine(BaseDirectory, SubPath38Name); } }
        public static string SubPath39 { get { return Path.Combine(BaseDirectory, SubPath39Name); } }
    }

    /// <summary>
    /// Extensions on object apply to any value, boxed value types included.
    /// </summary>
    public static class ObjectExtensions
    {
        public static string ToJson(this object obj)
        {
            // JavaScriptSerializer walks public properties and fields, and a circular reference
            // makes Serialize throw.
            JavaScriptSerializer js = new JavaScriptSerializer();
            return js.Serialize(obj);
        }

        /// <summary>
        /// The StringBuilder only ever receives the opening text and the closing brace, so the
        /// returned string is that fixed wrapper. Each name=value pair goes to standard output
        /// instead.
        /// </summary>
        public static string DumpProperties(this object obj)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("new\n{\n");
            // GetProperties lists public instance and static properties. A null receiver throws at
            // GetType, and an indexed property makes GetValue with null index arguments throw.
            foreach (PropertyInfo prop in obj.GetType().GetProperties())
            {
                // A null property value prints as nothing after the equals sign, because composite
                // formatting renders null as an empty string.
                Console.WriteLine("{0}={1}", prop.Name, prop.GetValue(obj, null));
            }
            sb.Append("}");

            return sb.ToString();
        }
    }
}
