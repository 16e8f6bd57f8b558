/*
 * Declares a request form with three protected fields, ids 821 to 823, and no logic beyond passing
 * title, caption and ToggleState.Off to BaseForm.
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
    [DataSign("Данные о запросе", "Запрос")]
    [ComVisible(true)]
    public class RequestDocument : BaseForm
    {
        [FormField(821L, "Получатель", "________________"), DataSign("Получатель")]
        protected XmlFieldElement Recipient;

        [FormField(822L, "Исходящее", "от __.__.____ г."), DataSign("Исходящее")]
        protected XmlFieldElement OutgoingReference;

        [FormField(823L, "Запрашиваемые_сведения", "________________"), DataSign("Запрашиваемые сведения")]
        protected XmlFieldElement RequestedInfo;
        /// <summary>
        /// Left empty, so OutgoingMailDocument, which appends these ids to its own, gains none from
        /// this form.
        /// </summary>
        protected internal static long[] FieldIds = new long[0];

        public RequestDocument() : base(StringTable.RequestTitle(), ToggleState.Off, StringTable.RequestCaption())
        {
        }
    }
}
