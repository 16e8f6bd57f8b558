/*
 * Sort options for the user action log; None is the default.
 */
using System.ComponentModel;

namespace GARTARO.Domain
{
    public enum UserActionLogSortBy { None, DateChange, ManagerProcedureName, Author, Description, NameSection, ActEvent }
}
