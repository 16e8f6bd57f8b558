/*
 * Declares a contract for putting a person's last, first and middle names into a given WordCase,
 * each name part with its own RegexDecliner array.
 */
namespace OBVEVO.Common.CS
{
    public interface INameExclusion
    {
        RegexDecliner[] FirstNameDecliners { get; }
        RegexDecliner[] LastNameDecliners { get; }
        RegexDecliner[] MiddleNameDecliners { get; }

        string DeclineLastName(string lastName, WordCase decCase);
        string DeclineFirstName(string firstName, WordCase decCase);
        string DeclineMiddleName(string middleName, WordCase decCase);
    }
}
