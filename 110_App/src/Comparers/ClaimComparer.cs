/*
 * Four comparers order rows of typed dataset tables by fixed lists of column names taken from
 * StringTable. Each passes its list to the inherited CompareByColumns, which returns the result of
 * the first column where the two rows differ. Each can be used wherever an IComparer of its row
 * type is accepted, for example by List.Sort.
 */
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace Comparers
{
    public class RecordComparer : DataRowComparerBase, System.Collections.Generic.IComparer<CreditorRegistryDataSet.CreditorRow>
    {
        public int Compare(CreditorRegistryDataSet.CreditorRow left, CreditorRegistryDataSet.CreditorRow right)
        {
            // The array order sets the key priority: rows equal on LocalText700 are then compared
            // on CommonSortColumn, and only then on RecordSortColumn.
            return CompareByColumns(left, right, new[] { StringTable.LocalText700(), StringTable.CommonSortColumn(), StringTable.RecordSortColumn() });
        }
    }

    public class ItemComparer : DataRowComparerBase, System.Collections.Generic.IComparer<CreditorRegistryDataSet.CreditorRegistryRow>
    {
        public int Compare(CreditorRegistryDataSet.CreditorRegistryRow left, CreditorRegistryDataSet.CreditorRegistryRow right)
        {
            return CompareByColumns(left, right, new[] { StringTable.LocalText700(), StringTable.CommonSortColumn(), StringTable.ItemSortColumn() });
        }
    }

    public class ItemDetailComparer : DataRowComparerBase, System.Collections.Generic.IComparer<CreditorRegistryDataSet.CreditorRow2>
    {
        public int Compare(CreditorRegistryDataSet.CreditorRow2 left, CreditorRegistryDataSet.CreditorRow2 right)
        {
            // Unlike the other three comparers, this one starts from DetailKeyColumn instead of
            // LocalText700, then uses GroupSortColumn before the common and detail keys.
            return CompareByColumns(left, right, new[] { StringTable.DetailKeyColumn(), StringTable.GroupSortColumn(), StringTable.CommonSortColumn(), StringTable.DetailSortColumn() });
        }
    }

    public class DetailComparer : DataRowComparerBase, System.Collections.Generic.IComparer<CreditorRegistryDataSet.CreditorAccountRow>
    {
        public int Compare(CreditorRegistryDataSet.CreditorAccountRow left, CreditorRegistryDataSet.CreditorAccountRow right)
        {
            // This uses four keys like ItemDetailComparer, but LocalText700 comes first and the
            // last key is AccountSortColumn.
            return CompareByColumns(left, right, new[] { StringTable.LocalText700(), StringTable.GroupSortColumn(), StringTable.CommonSortColumn(), StringTable.AccountSortColumn() });
        }
    }
}
