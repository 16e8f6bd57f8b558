/*
 * Declares reporting contracts: a value calculator, a date filter, a task repository and enums
 * whose members carry FormatHelper text. FormatHelper takes a title, a display template, a query
 * template and, for text matching only, a value pattern with % wildcards. StatusCode, Priority,
 * DocumentStage and ItemState have no 0 member, so default(T) for them is not a named value.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Core2;

namespace Reporting
{
    [ComVisible(true)]
    public interface IValueCalculator
    {
        double ComputeValue(Guid id, DateTime date);
        double ComputeValue(DateTime date);
    }

    [ComVisible(true)]
    public enum StatusCode
    {
        Pending = 11,
        Running = 12,
        Completed = 13,
        Failed = 14,
        Cancelled = 15,
    }

    [ComVisible(true)]
    public enum Priority
    {
        Low = 1,
        Normal = 2,
        High = 3,
        Critical = 4,
    }

    public enum TextMatchMode
    {
        /// <summary>
        /// The value pattern wraps the text for LIKE. For abc, Contains gives %abc%, StartsWith
        /// gives abc% and EndsWith gives %abc, while Equals keeps abc and uses = in place of LIKE.
        /// </summary>
        [FormatHelper("содержит значение", "содержит '{0}'", "{0} LIKE {1}", "%{0}%")]
        Contains = 0,
        [FormatHelper("начинается с", "начинается с '{0}'", "{0} LIKE {1}", "{0}%")]
        StartsWith = 1,
        [FormatHelper("заканчивается на", "заканчивается на '{0}'", "{0} LIKE {1}", "%{0}")]
        EndsWith = 2,
        [FormatHelper("равно", "равно '{0}'", "{0}={1}", "{0}")]
        Equals = 3,
    }

    public enum DateMatchMode
    {
        [FormatHelper("точная дата", "равно {0}", "{0} = {1}")]
        ExactDate = 0,
        [FormatHelper("позже или равно определенной дате", "позже или равно {0}", "{0} >= {1}")]
        OnOrAfter = 1,
        [FormatHelper("раньше или равно определенной дате", "раньше или равно {0}", "{0} <= {1}")]
        OnOrBefore = 2,
        /// <summary>
        /// Between's query template takes three arguments, the field and two bounds, as in (D
        /// BETWEEN a AND b), while the other date modes take two.
        /// </summary>
        [FormatHelper("в интервале дат", "в интервале между {0} и {1}", "({0} BETWEEN {1} AND {2})")]
        Between = 3,
    }

    /// <summary>
    /// DateTime members cannot be null, so a date the chosen mode does not use still holds some
    /// value.
    /// </summary>
    public interface IFilterCriteria
    {
        [SpecialName]
        DateMatchMode GetMatchMode();
        [SpecialName]
        void SetMatchMode(DateMatchMode value);
        [SpecialName]
        DateTime GetStartDate();
        [SpecialName]
        void SetStartDate(DateTime value);
        [SpecialName]
        DateTime GetEndDate();
        [SpecialName]
        void SetEndDate(DateTime value);
        [SpecialName]
        bool GetIsNegated();
        [SpecialName]
        void SetIsNegated(bool value);
        [SpecialName]
        bool GetIsEnabled();
        [SpecialName]
        void SetIsEnabled(bool value);
    }

    [ComVisible(true)]
    public enum DocumentStage
    {
        Draft = 1,
        Review = 2,
        Approved = 3,
        /// <summary>
        /// Archived jumps to 10, so numeric comparisons still place it after Approved, and values 4
        /// to 9 are unused.
        /// </summary>
        Archived = 10,
    }

    [ComVisible(true)]
    public enum ItemState
    {
        Sent = 41,
        Received = 42,
        Processed = 43,
        Closed = 44,
    }

    public interface ITaskRepository
    {
        Guid GetTaskById(GARTARO.Domain.ManagerTask task);
        GARTARO.Domain.ManagerTask GetTaskId(Guid id);
        IList<GARTARO.Domain.ManagerTask> GetTasksByGroup(Guid groupId);
        IList<GARTARO.Domain.ManagerTask> GetTasksByCode(int code);
        void AssignTask(Guid id, int code);
    }

    public enum FilterLevel
    {
        None = 0,
        Simple = 1,
        Advanced = 2,
    }

    public enum CompareOperator
    {
        /// <summary>
        /// The query template is formatted with a field name and a value: Greater with Qty and 5
        /// gives Qty &gt; 5. NotEqual uses &lt;&gt;, and Range takes three arguments like
        /// DateMatchMode.Between.
        /// </summary>
        [FormatHelper("равно", "равно {0}", "{0} = {1}")]
        Equal = 0,
        [FormatHelper("больше", "больше {0}", "{0} > {1}")]
        Greater = 1,
        [FormatHelper("больше или равно", "больше или равно {0}", "{0} >= {1}")]
        GreaterOrEqual = 2,
        [FormatHelper("меньше", "меньше {0}", "{0} < {1}")]
        Less = 3,
        [FormatHelper("меньше или равно", "меньше или равно {0}", "{0} <= {1}")]
        LessOrEqual = 4,
        [FormatHelper("в интервале", "в интервале между {0} и {1}", "({0} BETWEEN {1} AND {2})")]
        Range = 5,
        [FormatHelper("не равно", "не равно {0}", "{0} <> {1}")]
        NotEqual = 6,
    }
}
