/*
 * The column-format step for the GARTARO variant, which replaces the column context menu with a
 * grouped menu of Predefined parsers. Every entry is built by CreateMenuItem against the clicked
 * column's current parser list. Entries fall under headings for usual formats, address, names,
 * passport, organisation and bank details, plus a separate column of smart rules.
 */
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Common.CS.UI;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class Step_FormatForColumnsGARTARO : Step_FormatForColumns
    {
        public override PredefinedBase PredefinedIns
        {
            get { return Predefined.Instance; }
        }

        /// <summary>
        /// Both flags are recomputed from the column's parsers each time the menu opens.
        /// </summary>
        bool haveAddressData = false;
        bool haveNamesData = false;

        /// <summary>
        /// The column is selected in both the format grid and the preview before the menu is built,
        /// so the highlighted column matches the one being edited.
        /// </summary>
        protected override void RunContextMenuForColumnNumber(Control ctrl, int icol, Point pos)
        {
            var colfmt = (ColumnFormatBase)m_Settings.columns[icol];
            gridFormatSelectRow(icol);
            gridPreviewSelectColumn(icol);

            
            var cm = new ContextMenu();

            //Создаем Меню
            //Обычные форматы
            var mi = new MenuItem("Обычные форматы:");
            // Disabled items serve as non-clickable headings; NameToFormat parsers are left out of
            // the usual list.
            mi.Enabled = false;
            cm.MenuItems.Add(mi);
            foreach (var cp in Predefined.UsualParsers)
            {
                if (cp is NameToFormat) continue;
                cm.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            //Адресные данные
            mi = new MenuItem("Данные об адресе:");            
            foreach (var cp in Predefined.AddressShortParsers)
            {
                mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            // A "-" caption renders as a separator between the short address parsers and the
            // DataFor entries, from which AddressReal is excluded.
            mi.MenuItems.Add(new MenuItem("-"));
            haveAddressData = NotContainsType(colfmt.Parsers, "Address");
            // True when NotContainsName returns false for any of the three name parts tested.
            haveNamesData = !NotContainsName(colfmt.Parsers, "Имя") || !NotContainsName(colfmt.Parsers, "Фамилия") || !NotContainsName(colfmt.Parsers, "Отчество");            
            foreach (var cp in Predefined.DataFor)
            {
                if (cp is AddressReal) continue;
                mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            cm.MenuItems.Add(mi);
            //ФИО
            mi = new MenuItem("ФИО:");
            foreach (var cp in Predefined.NamesParsers)
            {
                mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            mi.MenuItems.Add(new MenuItem("-"));
            foreach (var cp in Predefined.NamesForParser)
            {
                mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }           
            cm.MenuItems.Add(mi);
            //Паспортные данные
            mi = new MenuItem("Паспортные данные:");
            foreach (var cp in Predefined.PassportDataParsers)
            {
               mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }           
            cm.MenuItems.Add(mi);
            //Реквизиты организации:            


            mi = new MenuItem("Реквизиты организации:");
            foreach (var cp in Predefined.RussianTaxInfoShortParsers)
            {
                mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            cm.MenuItems.Add(mi);

            mi = new MenuItem("Банковские реквизиты:");
            foreach (var cp in Predefined.BankAccountParser)
            {
                mi.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            cm.MenuItems.Add(mi);

            //Умные правила:
            mi = new MenuItem("Умные правила распознавания:");
            mi.Enabled = false;
            // BarBreak starts a new menu column, so the smart rules appear beside the other
            // groups.
            mi.BarBreak = true;
            cm.MenuItems.Add(mi);
            foreach (var cp in Predefined.SmartParsers)
            {
                cm.MenuItems.Add(CreateMenuItem(cp, colfmt.Parsers));
            }
            // The menu opens 30 pixels above the requested point.
            pos.Y = pos.Y - 30;
            cm.Show(ctrl, pos);
       }


        /// <summary>
        /// Editing formats opens the same context menu through the overload that takes only the
        /// column index.
        /// </summary>
        protected override void EditFormatsForColumnNumber(int icol)
        {
            RunContextMenuForColumnNumber(icol);
        }

    }

}
