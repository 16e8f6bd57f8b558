/*
 * Meeting subform. It holds dates, times and addresses for the meeting itself, for reviewing
 * materials, for registration and for reviewing the decisions taken, plus the agenda text and the
 * dates of related meetings. Fields with a Separator caption mark the boundaries between these
 * groups. The constructor merges a new AgendaItem2 and a new Participant. GetFieldIds joins the
 * meeting's own 19 numbers with theirs into one 32-entry array. All numbers live in the FormField
 * attributes, and no SetOwner calls are made.
 */
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    // Собрание
    [Documents.Caption("Собрание", "Собрание")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Meeting2 : Addresses.BaseForm
    {
        [App.Reporting2.FormField(481L, "Дата", "«__» _____ 20__ г.")]
        [Documents.Caption("Дата собрания")]
        protected App.Adapters.XmlFieldElement MeetingDate;

        [App.Reporting2.FormField(459L, "Адрес", "________________________")]
        [Documents.Caption("Адрес собрания")]
        protected App.Adapters.XmlFieldElement MeetingAddress;

        [App.Reporting2.FormField(385L, "Время_начала", "«__» _____ 20__ г.")]
        [Documents.Caption("Время начала собрания")]
        protected App.Adapters.XmlFieldElement MeetingStartTime;

        /// <summary>
        /// Carries only a Separator caption, holds no data and is set to null in the constructor;
        /// the later separator fields work the same way.
        /// </summary>
        [Documents.Caption("Sep30", "Sep30", Documents.CaptionKind.Separator)]
        private object separator30;

        /// <summary>
        /// Review of materials: date 514, start 399, end 400, address 421.
        /// </summary>
        [App.Reporting2.FormField(514L, "Ознакомление.Дата", "«__» _____ 20__ г.")]
        [Documents.Caption("Дата ознакомления с материалами")]
        protected App.Adapters.XmlFieldElement ReviewDate;

        [App.Reporting2.FormField(399L, "Ознакомление.Время_начала", "«__» _____ 20__ г.")]
        [Documents.Caption("Время начала ознакомления с материалами")]
        protected App.Adapters.XmlFieldElement ReviewStartTime;

        [App.Reporting2.FormField(400L, "Ознакомление.Время_окончания", "«__» _____ 20__ г.")]
        [Documents.Caption("Время окончания ознакомления с материалами")]
        protected App.Adapters.XmlFieldElement ReviewEndTime;

        [App.Reporting2.FormField(421L, "Ознакомление.Адрес", "________________")]
        [Documents.Caption("Адрес ознакомления с материалам")]
        protected App.Adapters.XmlFieldElement ReviewAddress;

        [Documents.Caption("Sep31", "Sep31", Documents.CaptionKind.Separator)]
        private object separator31;

        /// <summary>
        /// Registration: date 515, start 387, end 386.
        /// </summary>
        [App.Reporting2.FormField(515L, "Регистрация.Дата", "________________")]
        [Documents.Caption("Дата регистрации")]
        protected App.Adapters.XmlFieldElement RegistrationDate;

        [App.Reporting2.FormField(387L, "Регистрация.Время_начала", "________________")]
        [Documents.Caption("Время начала регистрации")]
        protected App.Adapters.XmlFieldElement RegistrationStartTime;

        [App.Reporting2.FormField(386L, "Регистрация.Время_окончания", "________________")]
        [Documents.Caption("Время окончания регистрации")]
        protected App.Adapters.XmlFieldElement RegistrationEndTime;

        [Documents.Caption("Sep32", "Sep32", Documents.CaptionKind.Separator)]
        private object separator32;

        /// <summary>
        /// Agenda text, number 570. The individual questions come from the merged AgendaItem2.
        /// </summary>
        [App.Reporting2.FormField(570L, "Повестка", "________________________")]
        [Documents.Caption("Повестка дня")]
        protected App.Adapters.XmlFieldElement AgendaText;

        protected App.Calendar.Refresh.AgendaItem2 agendaItem;

        protected App.Calendar.Refresh.Participant participant;

        [Documents.Caption("Sep33", "Sep33", Documents.CaptionKind.Separator)]
        private object separator33;

        [App.Reporting2.FormField(617L, "Дата_собрания_продление_РИ", "________________________")]
        [Documents.Caption("Дата собрания с вопросом о продлении РИ")]
        protected App.Adapters.XmlFieldElement ExtensionVoteDate;

        [Documents.Caption("Sep34", "Sep34", Documents.CaptionKind.Separator)]
        private object separator34;

        [App.Reporting2.FormField(695L, "Дата_СК_с_избранием_КК", "________________________")]
        [Documents.Caption("Дата собрания кредиторов с избранием комитета кредиторов")]
        protected App.Adapters.XmlFieldElement CommitteeElectionDate;

        [App.Reporting2.FormField(740L, "Дата_последнего_собрания", "________________________")]
        [Documents.Caption("Дата последнего собрания")]
        protected App.Adapters.XmlFieldElement LastMeetingDate;

        [App.Reporting2.FormField(683L, "Дата_первого_собрания", "________________________")]
        [Documents.Caption("Дата первого собрания")]
        protected App.Adapters.XmlFieldElement FirstMeetingDate;

        /// <summary>
        /// Review of the decisions taken: date 714, start 715, end 716, address 717.
        /// </summary>
        [App.Reporting2.FormField(714L, "Ознакомление_с_принятыми_решениями.Дата", "________________________")]
        [Documents.Caption("Дата ознакомления с принятыми решениями")]
        protected App.Adapters.XmlFieldElement DecisionsReviewDate;

        [App.Reporting2.FormField(715L, "Ознакомление_с_принятыми_решениями.Время_начала", "________________________")]
        [Documents.Caption("Время начала ознакомления с принятыми решениями")]
        protected App.Adapters.XmlFieldElement DecisionsReviewStartTime;

        [App.Reporting2.FormField(716L, "Ознакомление_с_принятыми_решениями.Время_окончания", "________________________")]
        [Documents.Caption("Время окончания ознакомления с принятыми решениями")]
        protected App.Adapters.XmlFieldElement DecisionsReviewEndTime;

        [App.Reporting2.FormField(717L, "Ознакомление_с_принятыми_решениями.Адрес", "________________________")]
        [Documents.Caption("Адрес ознакомления с принятыми решениями")]
        protected App.Adapters.XmlFieldElement DecisionsReviewAddress;

        /// <summary>
        /// Builds a new array on each call: 19 own ids, then 5 from AgendaItem2 and 8 from
        /// Participant, 32 in all. AddRange boxes the longs and ToArray(typeof(long)) unboxes them,
        /// so changing the result leaves the static arrays untouched.
        /// </summary>
        [SpecialName]
        public override long[] GetFieldIds()
        {
            ArrayList ids = new ArrayList();
            ids.AddRange(FieldIds);
            ids.AddRange(AgendaItem2.FieldIds);
            ids.AddRange(Participant.FieldIds);
            return (long[])ids.ToArray(typeof(long));
        }

        /// <summary>
        /// AgendaItem2 is merged first and then Participant, the same order in which GetFieldIds
        /// appends their ids.
        /// </summary>
        public Meeting2()
            : base(App.Resources.StringTable.MeetingName(), App.Appointments.ToggleState.Off, App.Resources.StringTable.MeetingName())
        {
            this.separator30 = null;
            this.separator31 = null;
            this.separator32 = null;
            this.agendaItem = null;
            this.participant = null;
            this.separator33 = null;
            this.separator34 = null;
            Merge(new AgendaItem2());
            Merge(new Participant());
        }

        /// <summary>
        /// The same 19 numbers as the attributes, but not in declaration order: 514 and 515 follow
        /// the registration times, and 683 comes last. Unlike the arrays of the merged forms, only
        /// this class and its subclasses can see it.
        /// </summary>
        protected static long[] FieldIds = new long[]
        {
            481L, 459L, 385L, 399L, 400L, 421L, 387L, 386L, 514L, 515L, 570L, 617L, 695L, 740L, 714L, 715L, 716L, 717L, 683L
        };
    }
}
