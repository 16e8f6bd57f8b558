using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core.MorpherDeclension
{
    /// <summary>
    /// Склонение строки, вызываемое на самой строке (текст — через DeclensionUtils, ФИО одной строкой —
    /// через ExclusionWordsName).
    /// </summary>
    public static class StringDeclensionExtensions
    {
        public static string GetTextToPadezh(this string text, Padezh padezh)
        {
            return DeclensionUtils.GetTextToPadezh(text, padezh);
        }

        public static string GetFIOToPadezh(this string fio, Padezh padezh, bool isFemale)
        {
            return ExclusionWordsName.GetFIOToPadezh(fio, padezh, isFemale);
        }
    }
}
