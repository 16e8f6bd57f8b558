using App.Resources;
using System.Collections.Generic;
using System.Linq;

namespace Reports
{
	/// <summary>
	/// Методы расширения по типовым действиям со связанными объектами
	/// </summary>
	public static class CreditorRelations
    {
        #region Константы

        private const string CreditorRegistryRelationName = "CreditorRegistry_Creditor_FK";
        private const string CreditorClaimRelationName = "CreditorClaim_CreditorRegistry_FK";
        #endregion


        /// <summary>
		/// Добавляет зависимость кредиторов реестра от них кредиторов
		/// </summary>
		/// <param name="dataSet">Целевой набор данных</param>
		public static void AddRelations(this CreditorRegistryDataSet dataSet) {
            // Both relations are added under fixed names. Calling this twice on one dataset throws
            // a duplicate-name error, so call it once before any of the lookups below. Those
            // lookups throw if the relations are missing.
            dataSet.RelationList.Add(StringTable.bjv(), dataSet.CreditorRegistries.IdColumn, dataSet.Creditors.CreditorRegistryIdColumn);
            dataSet.RelationList.Add(StringTable.bjW(), dataSet.Creditors.IdColumn, dataSet.CreditorClaims.CreditorIdColumn);
        }

        /// <summary>
		/// Возвращает зависимые записи набора кредиторов реестра
		/// </summary>
		public static IEnumerable<CreditorRegistryDataSet.CreditorRow> GetCreditorRows(this CreditorRegistryDataSet.CreditorRegistryRow row) {
            // A registry with no creditors yields an empty sequence.
            return row.GetChildRows(StringTable.bjv()).Cast<CreditorRegistryDataSet.CreditorRow>();
        }
        /// <summary>
		/// Возвращает зависимые записи строки кредитор реестра
		/// </summary>
		public static IEnumerable<CreditorRegistryDataSet.CreditorClaimRow> GetClaimRows(this CreditorRegistryDataSet.CreditorRow row) {
            return row.GetChildRows(StringTable.bjW()).Cast<CreditorRegistryDataSet.CreditorClaimRow>();
        }
        /// <summary>
		/// Возвращает все зависимые записи набора кредитор реестра
		/// </summary>
		public static IEnumerable<CreditorRegistryDataSet.CreditorClaimRow> EnumerateAllClaims(this CreditorRegistryDataSet.CreditorRegistryRow row) {
            // The sequence is lazy. Rows are read from the relations only as it is enumerated, so
            // changes to the dataset before enumeration are seen.
            foreach (var parent in row.GetCreditorRows()) {
                foreach (var child in parent.GetClaimRows()) {
                    yield return child;
                }
            }
        }

        /// <summary>
		/// Возвращает родительскую запись строки кредиторов реестра
		/// </summary>
		public static CreditorRegistryDataSet.CreditorRegistryRow GetRegistryOfClaim(this CreditorRegistryDataSet.CreditorClaimRow row) {
            // Returns null when the claim has no parent creditor, or when that creditor has no
            // parent registry.
            var parent = row.GetParentCreditor();
            if (parent == null) return null;
            return parent.GetParentRegistry();
        }

        /// <summary>
		/// Возвращает родительскую запись строки кредитор реестра
		/// </summary>
		public static CreditorRegistryDataSet.CreditorRegistryRow GetParentRegistry(this CreditorRegistryDataSet.CreditorRow row) { return row.GetParentRow(StringTable.bjv()) as CreditorRegistryDataSet.CreditorRegistryRow; }
        /// <summary>
		/// Возвращает родительскую запись строки кредиторы реестра
		/// </summary>
		public static CreditorRegistryDataSet.CreditorRow GetParentCreditor(this CreditorRegistryDataSet.CreditorClaimRow row) { return row.GetParentRow(StringTable.bjW()) as CreditorRegistryDataSet.CreditorRow; }
    }
}
