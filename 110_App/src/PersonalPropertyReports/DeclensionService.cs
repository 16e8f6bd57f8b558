/*
 * Produces a six-case Declension either by analysing a given string or by declining a stored name
 * record looked up by id. When there is no store, FindById yields an empty Declension.
 */
using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Domain.Declension;

namespace PersonalPropertyReports
{
    internal class DeclensionService : IRepository<Declension<string>>
    {
        protected readonly IEntityStore<DeclensionFIOInfo> InfoRepository;
        protected readonly IDictionary<Guid, DeclensionFIOInfo> InfoCache;

        internal DeclensionService(IEntityStore<DeclensionFIOInfo> infoRepository)
        {
            InfoRepository = infoRepository;
            InfoCache = new Dictionary<Guid, DeclensionFIOInfo>();
        }

        /// <summary>
        /// Null or empty text yields an empty Declension. With asName true, which is the default,
        /// the text goes to TitleDeclensionFormatter, and option2 is passed only when extended is
        /// set. With asName false, extended and both options are ignored.
        /// </summary>
        public Declension<string> Find(string text, bool extended = false, bool asName = true, bool option1 = false, bool option2 = false)
        {
            if (string.IsNullOrEmpty(text))
            {
                return new Declension<string>();
            }

            if (asName)
            {
                if (extended)
                {
                    return TitleDeclensionFormatter.BuildDeclension(text, option1, option2);
                }

                return TitleDeclensionFormatter.BuildDeclension(text, option1);
            }

            return DeclensionExtensions.Analyze(text);
        }

        public Declension<string> FindById(Guid id, bool shortName = false)
        {
            if (InfoRepository == null)
            {
                return new Declension<string>();
            }

            // An id already in InfoCache is taken from the cache; otherwise the record is fetched
            // outside any transaction.
            var info = InfoCache.ContainsKey(id) ? InfoCache[id] : InfoRepository.Fetch(id, (IDbTransaction)null);

            // shortName chooses the short or full form for every case. The prepositional slot is
            // filled from PrepositionalNoPreposition.
            Func<Padezh, string> decline = padezh => shortName
                ? DeclensionExtensions.DeclineShortName(info, padezh)
                : DeclensionExtensions.DeclineFullName(info, padezh);

            return new Declension<string>
            {
                Nominative = decline(Padezh.Nominative),
                Genitive = decline(Padezh.Genitive),
                Dative = decline(Padezh.Dative),
                Accusative = decline(Padezh.Accusative),
                Ablative = decline(Padezh.Ablative),
                Prepositional = decline(Padezh.PrepositionalNoPreposition)
            };
        }
    }
}
