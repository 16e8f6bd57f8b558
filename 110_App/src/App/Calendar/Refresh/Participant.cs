/*
 * Meeting-participant subform with fields for the name, the representative's name, address,
 * status, passport data and authority document, and the vote count and percentage. Numbers come
 * only from the FormField attributes. It keeps the inherited GetFieldIds, and Meeting2 merges an
 * instance and appends FieldIds to its own list.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [Documents.Caption("Участник", "Участник")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Participant : Addresses.BaseForm
    {
        [App.Reporting2.FormField(509L, "ФИО", "________________")]
        [Documents.Caption("Наименование/ФИО")]
        protected App.Adapters.XmlFieldElement FullName;

        /// <summary>
        /// Separator between the participant's own name and the representative fields; it holds no
        /// data.
        /// </summary>
        [Documents.Caption("Sep32", "Sep32", Documents.CaptionKind.Separator)]
        private object separator32;

        [App.Reporting2.FormField(501L, "Представитель.ФИО", "________________")]
        [Documents.Caption("ФИО Представителя")]
        protected App.Adapters.XmlFieldElement RepresentativeName;

        [App.Reporting2.FormField(502L, "Представитель.Адрес", "________________________")]
        [Documents.Caption("Адрес представителя")]
        protected App.Adapters.XmlFieldElement RepresentativeAddress;

        [App.Reporting2.FormField(503L, "Представитель.Статус", "________________")]
        [Documents.Caption("Статус представителя")]
        protected App.Adapters.XmlFieldElement RepresentativeStatus;

        [App.Reporting2.FormField(504L, "Представитель.Паспорт", "________________")]
        [Documents.Caption("Паспортные данные представителя")]
        protected App.Adapters.XmlFieldElement RepresentativePassport;

        [App.Reporting2.FormField(505L, "Представитель.Документ", "________________")]
        [Documents.Caption("Документ предоставляющий полномочия представителя")]
        protected App.Adapters.XmlFieldElement RepresentativeDocument;

        [App.Reporting2.FormField(506L, "Число_голосов", "________________")]
        [Documents.Caption("Число голосов")]
        protected App.Adapters.XmlFieldElement VoteCount;

        [App.Reporting2.FormField(507L, "Процент_голосов", "________________")]
        [Documents.Caption("Процент голосов")]
        protected App.Adapters.XmlFieldElement VotePercent;

        /// <summary>
        /// Starts Off; the constructor only clears the separator.
        /// </summary>
        public Participant()
            : base(App.Resources.StringTable.ParticipantName(), App.Appointments.ToggleState.Off, App.Resources.StringTable.ParticipantName())
        {
            this.separator32 = null;
        }

        /// <summary>
        /// Eight numbers, 509 and then 501 to 507: the attribute ids in declaration order.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            509L, 501L, 502L, 503L, 504L, 505L, 506L, 507L
        };
    }
}
