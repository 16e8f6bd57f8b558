/*
 * Describes one agenda question of a meeting. It has five numbered fields: title, ballot type,
 * question number, decision wording and a table of decision variants. It keeps the inherited
 * GetFieldIds; Meeting2 merges an instance and appends this class's FieldIds to its own list.
 * ContainsDefaultValue is a static helper that checks a list of values for the default agenda
 * text.
 */
using System;
using System.Collections;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    // Вопрос повестки дня
    [Documents.Caption("Вопрос повестки дня", "Вопрос")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class AgendaItem2 : Addresses.BaseForm
    {
        [App.Reporting2.FormField(508L, "Название", "________________________")]
        [Documents.Caption("Название")]
        protected App.Adapters.XmlFieldElement Title;

        [App.Reporting2.FormField(498L, "Тип_бюллетеня", "________________")]
        [Documents.Caption("Тип бюллетеня")]
        protected App.Adapters.XmlFieldElement BulletinType;

        [App.Reporting2.FormField(499L, "Номер_вопроса", "________________")]
        [Documents.Caption("Номер вопроса для голосования")]
        protected App.Adapters.XmlFieldElement QuestionNumber;

        [App.Reporting2.FormField(500L, "Формулировка_решения", "________________________")]
        [Documents.Caption("Формулировка решения по вопросу")]
        protected App.Adapters.XmlFieldElement DecisionWording;

        [App.Reporting2.FormField(510L, "Варианты_решения", "________________________")]
        [Documents.Caption("Таблица с вариантами решения", "AddBookMarkAgendaVariants")]
        protected App.Adapters.XmlFieldElement VariantsTable;

        /// <summary>
        /// Compares each element's string form to the default text with exact, case-sensitive
        /// equality. It returns true on the first hit and false for an empty list.
        /// </summary>
        public static bool ContainsDefaultValue(ArrayList values)
        {
            string defaultValue = App.Resources.StringTable.DefaultAgendaValue();
            foreach (object obj in values)
            {
                bool flag = Conversions.ToString(obj).Equals(defaultValue);
                if (flag)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Starts in the Off toggle state; name and title come from the string table.
        /// </summary>
        public AgendaItem2()
            : base(App.Resources.StringTable.AgendaItemName(), App.Appointments.ToggleState.Off, App.Resources.StringTable.AgendaItemTitle())
        {
        }

        /// <summary>
        /// The same numbers as the FormField ids above, in declaration order. Meeting2.GetFieldIds
        /// reads this array.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            508L, 498L, 499L, 500L, 510L
        };
    }
}
