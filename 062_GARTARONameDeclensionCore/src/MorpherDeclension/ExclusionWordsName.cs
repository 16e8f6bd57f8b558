using System.Linq;
using GARTARO.NameDeclension.Core.Decliner;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core.MorpherDeclension
{
    /// <summary>
    /// Склонение ФИО, записанного одной строкой
    /// </summary>
    public static partial class ExclusionWordsName
    {
        /// <summary>
        /// ФИО в нужном падеже; пустая строка возвращается как есть.
        /// </summary>
        public static string GetFIOToPadezh(string fio, Padezh padezh, bool isFemale)
        {
            if (string.IsNullOrWhiteSpace(fio)) return fio;
            return new PersonWithDbDecliner().GetDeclensionByFullName(fio, isFemale).GetFullName(padezh);
        }

        /// <summary>
        /// ФИО по частям (пустые части пропускаются) в нужном падеже.
        /// </summary>
        public static string GetFIOToPadezh(string lastName, string firstName, string middleName, Padezh padezh, bool isFemale)
        {
            return GetFIOToPadezh(string.Join(" ", new[] { lastName, firstName, middleName }.Where(x => !string.IsNullOrWhiteSpace(x))), padezh, isFemale);
        }

        /// <summary>
        /// Фамилия в нужном падеже (склоняется как ФИО из одной фамилии).
        /// </summary>
        public static string GetLastNameToPadezh(string lastName, Padezh padezh, bool isFemale)
        {
            return GetFIOToPadezh(lastName, padezh, isFemale);
        }
    }
}
