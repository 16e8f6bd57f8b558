using GARTARO.NameDeclension.Core.Decliner;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core.MorpherDeclension
{
    /// <summary>
    /// Склонение ФИО, записанного одной строкой
    /// </summary>
    public static class ExclusionWordsName
    {
        /// <summary>
        /// ФИО в нужном падеже; пустая строка возвращается как есть.
        /// </summary>
        public static string GetFIOToPadezh(string fio, Padezh padezh, bool isFemale)
        {
            if (string.IsNullOrWhiteSpace(fio)) return fio;
            return new PersonWithDbDecliner().GetDeclensionByFullName(fio, isFemale).GetFullName(padezh);
        }
    }
}
