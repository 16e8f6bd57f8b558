/*
 * Declares a form with three public fields whose FormField ids, 629 to 631, match the FieldIds
 * array; it adds no logic of its own, so loading and filling fall to BaseForm.
 */
using Addresses;
using App.Adapters;
using App.Appointments;
using App.Reporting2;
using App.Resources;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{

    [DataSign("Доходы/расходы", "Доходы_расходы")]
    [ComVisible(true)]
    public class ExpenseDocument : BaseForm
    {
        /// <summary>
        /// Расходы_средств_АУ
        /// </summary>
        [FormField(629L, "Расходы_средств_АУ", "________________________"), DataSign("Не погашенные расходы средств АУ")]
        public XmlFieldElement UnpaidExpenses;

        /// <summary>
        /// Сумма_расходов_и_вознаграждения_АУ
        /// </summary>
        [FormField(630L, "Сумма_расходов_и_вознаграждения_АУ", "____"), DataSign("Сумма расходов и вознаграждения АУ")]
        public XmlFieldElement ExpensesAndRemuneration;

        /// <summary>
        /// Сумма_расходов_АУ
        /// </summary>
        [FormField(631L, "Сумма_расходов_АУ", "____"), DataSign("Сумма расходов АУ")]
        public XmlFieldElement AuExpenses;
        protected static long[] FieldIds = new long[]
        {
        629L,
        630L,
        631L
        };

        /// <summary>
        /// Passes ToggleState.Off, where CounterpartyRecord passes On, and gives BaseForm a caption
        /// string separate from the title.
        /// </summary>
        public ExpenseDocument() : base(StringTable.ExpenseTitle(), ToggleState.Off, StringTable.ExpenseCaption())
        {
        }
    }
}
