namespace Interop.Elrolor.Controller.MessageActions.Messages.CreateCreditorsMeetingMessage
{
    /// <summary> Вид формы собрания </summary>
    public enum MeetingFormKind
    {
        /// <summary>
        /// Очное
        /// </summary>
        [MeetingForm("Очное", "Очная")]
        InPerson = 0,

        /// <summary>
        /// Заочное
        /// </summary>
        [MeetingForm("Заочное", "Заочная")]
        Absentee = 1,

        /// <summary>
        /// Заочное (электронное)
        /// </summary>
        [MeetingForm("Заочное (электронное)", "Заочная (электронная)")]
        AbsenteeElectronic = 2
    }
}
