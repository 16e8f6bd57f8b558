/*
 * Copies group fields in both directions between the domain PersonalPropertyGroup and the typed
 * data set row, as extension methods on the row.
 */
using OBVEVO.Domain.PersonalProperty;

namespace PersonalPropertyReports
{
    internal static class GroupMapping
    {
        public static void ApplyDomainGroup(this PersonalPropertyDataSet.GroupRecord row, PersonalPropertyGroup group)
        {
            row.GroupId = group.GroupId;
            row.Title = group.Title;
            row.IsCustom = group.IsCustom;
            // Columns with no domain counterpart get fixed values: Number and Level are 0,
            // IsDeleted is false and IsVisible is true.
            row.Number = 0;
            row.Level = 0;
            row.ReportOrderBy = group.ReportOrderBy;
            row.IsDeleted = false;
            row.IsVisible = true;
        }

        public static PersonalPropertyGroup ToDomainGroup(this PersonalPropertyDataSet.GroupRecord row)
        {
            var group = new PersonalPropertyGroup()
            {
                GroupId = row.GroupId,
                Title = row.Title,
                ReportOrderBy = row.IsReportOrderByNull() ? 1 : row.ReportOrderBy,
                IsCustom = row.IsCustom,
            };
            return group;
        }
    }
}
