/*
 * Builds name records in which each part of a full name is declined separately into six cases, or
 * declines a whole name into one case as a string. A full-name string is first normalised by
 * replacing its prefix and extracting protected parts. It is then split into last, first and
 * middle names and passed to the part-wise builder. Fetching a stored record by id comes from the
 * base class.
 */
using System;
using App.Resources;
using OBVEVO.Domain.Declension;

namespace PersonalPropertyReports
{
    internal class FioDeclensionService : RepositoryProviderBase<DeclensionFIOInfo>,
        IDeclensionBuilder<DeclensionFIOInfo, Padezh>,
        IQueryBuilder<DeclensionFIOInfo, Padezh>,
        IFactory<DeclensionFIOInfo>
    {
        internal FioDeclensionService(IEntityStore<DeclensionFIOInfo> repository) : base(repository)
        {
        }

        /// <summary>
        /// With no store, Create always returns a new empty DeclensionFIOInfo.
        /// </summary>
        internal FioDeclensionService() : base(null)
        {
        }

        public DeclensionFIOInfo Build(string fullName, bool option)
        {
            if (string.IsNullOrWhiteSpace(fullName))
            {
                return null;
            }

            var prefix = TitleDeclensionFormatter.FindPrefix(fullName);
            if (!string.IsNullOrEmpty(prefix))
            {
                // The prefix is replaced only where it is directly followed by the name separator.
                fullName = fullName.Replace(prefix + StringTable.NameSeparator(), StringTable.PrefixReplacement());
            }

            var protectedParts = new string[0];
            fullName = TitleDeclensionFormatter.ExtractProtectedParts(fullName, ref protectedParts);

            // The split yields at most three parts and drops empty entries, so repeated separators
            // add no blank names. From a fourth word on, everything stays in the third part, the
            // middle name, together with its separators.
            var parts = fullName.Split(new[] { StringTable.NameSeparator() }, 3, StringSplitOptions.RemoveEmptyEntries);
            var lastName = parts[0];
            var firstName = string.Empty;
            var middleName = string.Empty;
            if (parts.Length > 1)
            {
                firstName = parts[1];
            }

            if (parts.Length > 2)
            {
                middleName = parts[2];
            }

            return Build(lastName, firstName, middleName, option);
        }

        public DeclensionFIOInfo Build(string lastName, string firstName, string middleName, bool option)
        {
            // Nominative keeps the parts exactly as given, and every other case is declined part
            // by part.
            return new DeclensionFIOInfo
            {
                Nominative = new DeclensionFIO { Lastname = lastName, Firstname = firstName, Middlename = middleName },
                Genitive = DeclineParts(lastName, firstName, middleName, Padezh.Genitive, option),
                Dative = DeclineParts(lastName, firstName, middleName, Padezh.Dative, option),
                Accusative = DeclineParts(lastName, firstName, middleName, Padezh.Accusative, option),
                Ablative = DeclineParts(lastName, firstName, middleName, Padezh.Ablative, option),
                Prepositional = DeclineParts(lastName, firstName, middleName, Padezh.PrepositionalNoPreposition, option)
            };
        }

        public string Build(string fullName, Padezh padezh, bool option)
        {
            return TitleDeclensionFormatter.Decline(fullName, padezh, option);
        }

        public string Build(string lastName, string firstName, string middleName, Padezh padezh, bool option)
        {
            // No protected parts are passed on this path.
            return TitleDeclensionFormatter.DeclineFullName(lastName, firstName, middleName, padezh, option, (string[])null);
        }

        private static DeclensionFIO DeclineParts(string lastName, string firstName, string middleName, Padezh padezh, bool option)
        {
            return new DeclensionFIO
            {
                Lastname = TitleDeclensionFormatter.DeclineLastName(lastName, padezh, option),
                Firstname = TitleDeclensionFormatter.DeclineFirstName(firstName, padezh, option),
                Middlename = TitleDeclensionFormatter.DeclineMiddleName(middleName, padezh, option)
            };
        }
    }
}
