using System;
using System.Linq;
using GARTARO.NameDeclension.Core.Interfaces;
using GARTARO.NameDeclension.Data.Interfaces;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core.Decliner.StrDecliner
{
    /// <summary>
    /// Склонятель строк: текст склоняется как название, ФИО - по частям, сохранённое ФИО берётся из базы
    /// </summary>
    internal class StrDecliner : IDecliner<Declension<string>>
    {
        private readonly INameDeclensionDAO<DeclensionFIOInfo> _nameDeclensionDAO;

        public StrDecliner(INameDeclensionDAO<DeclensionFIOInfo> nameDeclensionDAO)
        {
            _nameDeclensionDAO = nameDeclensionDAO;
        }

        public Declension<string> GetDeclension(string text, bool shortEn = false, bool declined = false, bool womanIfNull = false, bool reverse = false)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return new Declension<string>() { Nominative = text, Genitive = text, Dative = text, Accusative = text, Ablative = text, Prepositional = text };
            }
            if (!declined)
            {
                return DeclensionUtils.GetTextToDeclension(text);
            }
            return ToStrings(new PersonWithDbDecliner().GetDeclensionByFullName(text, womanIfNull), shortEn, reverse);
        }

        /// <summary>
        /// ФИО, сохранённое в базе; null, если записи нет.
        /// </summary>
        public Declension<string> GetDeclension(Guid declensionId, bool shortEn)
        {
            var info = _nameDeclensionDAO?.GetById(declensionId);
            return info == null ? null : ToStrings(info, shortEn, false);
        }

        private static Declension<string> ToStrings(DeclensionFIOInfo info, bool shortEn, bool reverse)
        {
            return new Declension<string>()
            {
                Nominative = ToString(info.Nominative, shortEn, reverse),
                Genitive = ToString(info.Genitive, shortEn, reverse),
                Dative = ToString(info.Dative, shortEn, reverse),
                Accusative = ToString(info.Accusative, shortEn, reverse),
                Ablative = ToString(info.Ablative, shortEn, reverse),
                Prepositional = ToString(info.Prepositional, shortEn, reverse),
            };
        }

        /// <summary>
        /// "Фамилия И.О." / "Фамилия Имя Отчество"; reverse puts the last name at the end: "И.О. Фамилия" / "Имя Отчество Фамилия".
        /// </summary>
        private static string ToString(DeclensionFIO fio, bool shortEn, bool reverse)
        {
            if (!reverse)
            {
                return shortEn ? fio.GetShortName() : fio.GetFullName();
            }
            if (!shortEn)
            {
                return string.Join(" ", new[] { fio.Firstname, fio.Middlename, fio.Lastname }.Where(p => !string.IsNullOrEmpty(p)));
            }
            var initials = fio.GetShortName().Substring((fio.Lastname ?? string.Empty).Length).Trim();
            return string.IsNullOrEmpty(initials) ? fio.Lastname : initials + " " + fio.Lastname;
        }
    }
}
