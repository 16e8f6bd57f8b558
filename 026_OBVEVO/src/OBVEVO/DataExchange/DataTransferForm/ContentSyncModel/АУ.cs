/*
 * Mutable data holder for an АУ: first name, patronymic, surname, ЕФРСБ number and ИНН, all as
 * strings. Each property simply reads and writes a private field with no validation or trimming,
 * so unset values are null. The fields are hidden from the debugger, so values appear once, under
 * the property names.
 */
namespace OBVEVO.DataExchange.DataTransferForm.ContentSyncModel
{
    using System.Diagnostics;

    public class АУ
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string firstName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string middleName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string lastName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string efrsbNumber;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string inn;

        public string Имя
        {
            get => this.firstName;
            set => this.firstName = value;
        }

        public string Отчество
        {
            get => this.middleName;
            set => this.middleName = value;
        }

        public string Фамилия
        {
            get => this.lastName;
            set => this.lastName = value;
        }

        /// <summary>
        /// Stored as a string, so any format is kept exactly as given.
        /// </summary>
        public string Номер_на_ЕФРСБ
        {
            get => this.efrsbNumber;
            set => this.efrsbNumber = value;
        }

        public string ИНН
        {
            get => this.inn;
            set => this.inn = value;
        }
    }
}
