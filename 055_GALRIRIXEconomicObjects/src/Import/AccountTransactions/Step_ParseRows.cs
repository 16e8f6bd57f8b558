/*
 * Turns each table row into a preview Row holding one Income or Outcome item. Step_ParseRows
 * supplies the row factory and the SelectPanelItem. Row first picks the item type from the cells,
 * then creates the item by reflection. It then runs every mapped column's parsers over that
 * column's cell text to fill the item.
 */
using System;
using System.Collections;
using System.Data;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class Step_ParseRows : Step_ParseRowsBase
    {
        protected override ISelectPanelItem DefaultSelectPanelItem => m_defSelectPanel ?? (m_defSelectPanel = new SelectPanelItem());
        private ISelectPanelItem m_defSelectPanel;

        protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
        {
            return new Row(settings, orow, cvmap, itypecolumn, note);
        }


        protected override bool IsVisibleFieldName => false;
    }

    class Row : PreviewRowBase
    {
        public override IEconomicItem Item => m_item;
        private IAccountTransaction m_item;

        public override string Name => m_item.Contact;

        /// <summary>
        /// Any item that is not an Income, such as an Outcome, gets the outcome label.
        /// </summary>
        public override string Type => m_item is GALRIRIX.Economic.Objects.AccountTransactions.Income ? "доход" : "расход";

        public Row(GALRIRIX.Economic.Import.SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note)
        {
            original_row = orow;
            column_values_map = cvmap;
            status = Status.isUndefined;
            // Income is the fallback type when no parser decides the type.
            type = GetItemType(orow, settings.columns, cvmap, typeof(GALRIRIX.Economic.Objects.AccountTransactions.Income));
            m_item = Activator.CreateInstance(type) as IAccountTransaction;
            m_item.Note = note;
            // Each index in the map selects both the settings column and the same table cell. The
            // parsers then run in their listed order, so a later parser can overwrite a property
            // an earlier one set.
            foreach (int i in column_values_map)
            {
                ColumnFormatBase cf = (ColumnFormatBase)settings.columns[i];
                string data = original_row[i].ToString();

                foreach (ICellParser parser in cf.Parsers)
                {
                    parser.ParseToItem(data, m_item);
                }
            }
        }

        /// <summary>
        /// Scans the mapped columns in order. A valid IncomeFormat or OutcomeFormat sets the type,
        /// and a later match overwrites an earlier one. For example, an income match in column 1
        /// and an outcome match in column 3 give Outcome. The first IncomeOutcomeFormat found ends
        /// the scan at once, and the columns after it are not checked.
        /// </summary>
        private Type GetItemType(DataRow row, ArrayList columns, int[] cvmap, Type def)
        {
            Type type = def;
            foreach (int cv in cvmap)
            {
                ColumnFormatBase cf = columns[cv] as ColumnFormatBase;
                string data = row[cv].ToString();

                foreach (ICellParser parser in cf.Parsers)
                {
                    if (parser is IncomeFormat inc && inc.IsValid(data))
                        type = typeof(GALRIRIX.Economic.Objects.AccountTransactions.Income);
                    if (parser is OutcomeFormat outc && outc.IsValid(data))
                        type = typeof(GALRIRIX.Economic.Objects.AccountTransactions.Outcome);
                    if (parser is IncomeOutcomeFormat bth)
                    {
                        if (bth.IsOutcome(data))
                            return typeof(GALRIRIX.Economic.Objects.AccountTransactions.Outcome);
                        else
                            return typeof(GALRIRIX.Economic.Objects.AccountTransactions.Income);
                    }
                }
            }
            return type;
        }
    }
}
