using System.Linq;

namespace OBVEVO.Common.CS
{
    public abstract class BaseNameExclusion : INameExclusion
    {
        public abstract RegexDecliner[] FirstNameDecliners { get; }
        public abstract RegexDecliner[] LastNameDecliners { get; }
        public abstract RegexDecliner[] MiddleNameDecliners { get; }

        public virtual string DeclineFirstName(string firstName, WordCase decCase) => DeclineIfRequired(firstName, decCase, FirstNameDecliners);

        public virtual string DeclineLastName(string lastName, WordCase decCase)
        {
            if (exclusionnamesifnedeclinenecessary.Contains(lastName))
            {
                return lastName;
            }

            return DeclineIfRequired(lastName, decCase, LastNameDecliners);
        }

        public virtual string DeclineMiddleName(string middleName, WordCase decCase) => DeclineIfRequired(middleName, decCase, MiddleNameDecliners);

        readonly string[] exclusionnamesifnedeclinenecessary = new[]
        {
            "Шургая",
            "Шония",
            "Марий",
        };

        private string DeclineIfRequired(
            string name,
            WordCase decCase,
            RegexDecliner[] decliners)
        {
            var entry = decliners.FirstOrDefault(d => d.HasEntry(name));
            name = entry?.DeclineByCase(name, decCase) ?? string.Empty;
            return name;
        }
    }
}
