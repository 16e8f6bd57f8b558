using System;
using System.Linq;
using GARTARO.NameDeclension.Core.Interfaces;
using GARTARO.NameDeclension.Data.Interfaces;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core.Decliner
{
    /// <summary>
    /// Склонятель ФИО человека по падежам
    /// </summary>
    internal class PersonWithDbDecliner : IKnowlendgePersonDecliner<DeclensionFIOInfo, Padezh>
    {
        private readonly INameDeclensionDAO<DeclensionFIOInfo> _nameDeclensionDAO;

        public PersonWithDbDecliner()
        {
        }

        public PersonWithDbDecliner(INameDeclensionDAO<DeclensionFIOInfo> nameDeclensionDAO)
        {
            _nameDeclensionDAO = nameDeclensionDAO;
        }

        /// <summary>
        /// Склонение ФИО: фамилия, имя и отчество склоняются вместе, так что пол берётся из самого ФИО;
        /// пустые части остаются пустыми.
        /// </summary>
        public DeclensionFIOInfo GetDeclensionByName(string lastname, string firstname, string middlename, bool isWomen)
        {
            var parts = new[] { lastname, firstname, middlename };
            var result = new DeclensionFIOInfo();
            var cases = new[] { result.Nominative, result.Genitive, result.Dative, result.Accusative, result.Ablative, result.Prepositional };
            var filled = parts.Where(p => !string.IsNullOrWhiteSpace(p)).Select(p => p.Trim()).ToArray();
            var analysis = filled.Length == 0 ? null : DeclensionUtils.Morpher.Проанализировать(string.Join(" ", filled));
            var forms = analysis == null ? null : new[] { analysis.Именительный, analysis.Родительный, analysis.Дательный, analysis.Винительный, analysis.Творительный, analysis.ПредложныйБезПредлога };
            for (int c = 0; c < cases.Length; c++)
            {
                // A form that does not split into the same words as the name keeps the name as written.
                var words = forms?[c]?.Split(' ');
                if (words == null || words.Length != filled.Length) words = filled;
                int w = 0;
                cases[c].Lastname = string.IsNullOrWhiteSpace(lastname) ? lastname : words[w++];
                cases[c].Firstname = string.IsNullOrWhiteSpace(firstname) ? firstname : words[w++];
                cases[c].Middlename = string.IsNullOrWhiteSpace(middlename) ? middlename : words[w++];
            }
            return result;
        }

        /// <summary>
        /// Склонение, сохранённое в базе под идентификатором; null, когда его нет (или склонятель без базы).
        /// </summary>
        public DeclensionFIOInfo GetDeclensionById(Guid declensionId)
        {
            return _nameDeclensionDAO?.GetById(declensionId);
        }

        /// <summary>
        /// Склонение ФИО, записанного одной строкой: фамилия, имя, затем отчество (всё остальное).
        /// </summary>
        internal DeclensionFIOInfo GetDeclensionByFullName(string fullName, bool isWomen)
        {
            var parts = (fullName ?? string.Empty).Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            return GetDeclensionByName(parts.ElementAtOrDefault(0), parts.ElementAtOrDefault(1), parts.Length > 2 ? string.Join(" ", parts.Skip(2)) : null, isWomen);
        }
    }
}
