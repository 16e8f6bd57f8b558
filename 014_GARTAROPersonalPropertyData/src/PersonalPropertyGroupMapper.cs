/*
 * Extension methods copy a personal property group between the typed ItemGroup row and the domain
 * object, in both directions. Filling a row sets group_type, kind and showall to fixed values and
 * flags the row as a personal property group.
 */
using GARTARO.PersonalProperty.Data.DataSet;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Data
{
    internal static class PersonalPropertyGroupMapper
    {
        public static void Map(this PersonalPropertyDS.ItemGroupRow row, PersonalPropertyGroup groupItem)
        {
            row.group_id = groupItem.GroupId;
            row.name = groupItem.Title;
            row.iscustom = groupItem.IsCustom;
            row.group_type = 0;
            row.kind = 0;
            row.report_order_by = groupItem.ReportOrderBy;
            row.showall = false;
            row.is_personal_property_group = true;
        }

        public static PersonalPropertyGroup Map(this PersonalPropertyDS.ItemGroupRow row)
        {
            // A null report_order_by reads back as 1, so groups stored without an order still
            // load.
            return new PersonalPropertyGroup()
            {
                GroupId = row.group_id,
                Title = row.name,
                ReportOrderBy = row.Isreport_order_byNull() ? 1 : row.report_order_by,
                IsCustom = row.iscustom
            };
        }
    }
}
