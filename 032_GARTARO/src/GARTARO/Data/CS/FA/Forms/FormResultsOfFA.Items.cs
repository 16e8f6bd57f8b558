using System.Linq;
using System.Windows.Forms;
using OBVEVO.Domain.FA;

namespace GARTARO.Data.CS.FA.Forms
{
    // The combo boxes' items and the checks of the form.
    public partial class FormResultsOfFA
    {
        private static void BindItems<T>(ComboBox comboBox, readable<T>[] items)
        {
            comboBox.Items.Clear();
            comboBox.Items.AddRange(items);
            comboBox.SelectedIndex = 0;
        }

        private static T GetTo<T>(ComboBox comboBox)
        {
            var selected = comboBox.SelectedItem as readable<T>;
            return selected == null ? default(T) : selected.Value;
        }

        private static void SetTo<T>(ComboBox comboBox, T value)
        {
            comboBox.SelectedItem = comboBox.Items.Cast<readable<T>>().FirstOrDefault(i => Equals(i.Value, value));
        }

        /// <summary>The petition entries that share a value differ by the procedure.</summary>
        private static void SetTo(ComboBox comboBox, Ходатайствовать value, Тип_процедуры procedure)
        {
            var items = comboBox.Items.Cast<readable_to>().Where(i => i.Value == value).ToList();
            comboBox.SelectedItem = items.FirstOrDefault(i => i.Procedure == procedure) ?? items.FirstOrDefault();
        }

        /// <summary>
        /// Marks each answer still at its question entry, and opens the other source's text only
        /// when the costs are not paid from the debtor's funds.
        /// </summary>
        private void UpdateUI()
        {
            foreach (var comboBox in new[] { comboBox_Средств, comboBox_Востановить, comboBox_Ходатайствовать, comboBox_Источник })
                errorProvider.SetError(comboBox, comboBox.SelectedIndex > 0 ? "" : "Выберите ответ");
            textBox_Другой_источник.Enabled = GetTo<Источник>(comboBox_Источник) == Источник.Не_средства_должника;
        }
    }
}
