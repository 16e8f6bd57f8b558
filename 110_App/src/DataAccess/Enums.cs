/*
 * Declares COM-visible enums for requirement status, sort order, field options and export format,
 * plus a requirement check that exposes an enabled flag and Refresh. The zero member of each enum
 * is the value an unassigned field holds.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Core2;

namespace DataAccess
{
    [ComVisible(true)]
    public enum RequirementStatus
    {
        /// <summary>
        /// Each EnumTitles code string repeats the member's integer value, 0 through 4, next to a
        /// Russian display title. A new member keeps its code equal to its number.
        /// </summary>
        [EnumTitles("0", "-")]
        None = 0,
        [EnumTitles("1", "нет включенных требований")]
        NoActiveRequirements = 1,
        [EnumTitles("2", "все требования исключены")]
        AllExcluded = 2,
        [EnumTitles("3", "архивная запись")]
        Archived = 3,
        [EnumTitles("4", "перенесенная запись")]
        Transferred = 4,
    }

    [ComVisible(true)]
    public enum SortOrder
    {
        Unset = 0,
        Ascending = 1,
        Descending = 2,
        Random = 3,
    }

    [ComVisible(true)]
    public enum FieldOption
    {
        /// <summary>
        /// Numbering is offset by one: OptionNN equals NN minus one, so Option01 is 0, Option10 is
        /// 9 and Option27 is 26.
        /// </summary>
        Option01 = 0,
        Option02 = 1,
        Option03 = 2,
        Option04 = 3,
        Option05 = 4,
        Option06 = 5,
        Option07 = 6,
        Option08 = 7,
        Option09 = 8,
        Option10 = 9,
        Option11 = 10,
        Option12 = 11,
        Option13 = 12,
        Option14 = 13,
        Option15 = 14,
        Option16 = 15,
        Option17 = 16,
        Option18 = 17,
        Option19 = 18,
        Option20 = 19,
        Option21 = 20,
        Option22 = 21,
        Option23 = 22,
        Option24 = 23,
        Option25 = 24,
        Option26 = 25,
        Option27 = 26,
    }

    [ComVisible(true)]
    public interface IRequirementCheck
    {
        [SpecialName]
        bool GetIsEnabled();
        void Refresh();
    }

    [ComVisible(true)]
    public enum ExportFormat
    {
        Csv = 0,
        Excel = 1,
        Pdf = 2,
    }
}
