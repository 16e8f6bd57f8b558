/*
 * Rule checked against one access level or a list of them; CommandFactory lists each registered
 * rule's Description.
 */
using System.Collections.Generic;

namespace GARTARO.UserPermission.CommandRuleBase
{
    internal interface ICommandRule<T>
    {
        string Description { get; }
        string WarningMessage { get; }
        bool IsAvailable(T accessLevel);
        bool IsAvailable(IList<T> accessLevels);

    }
}
