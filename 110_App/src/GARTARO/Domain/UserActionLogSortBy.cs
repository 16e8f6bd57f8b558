/*
 * The sort keys are numbered implicitly from 0, so None is the default value.
 */
namespace GARTARO.Domain
{
    public enum UserActionLogSortBy
    {
        None,
        DateChange,
        ManagerProcedureName,
        Author,
        Description,
        NameSection,
        ActEvent,
    }
}
