/*
 * Mutable data holder for a Должник: name, ИНН, ОГРН and СНИЛС, all kept as plain strings with no
 * format checks. Identifiers therefore keep whatever leading zeros or separators they are given,
 * and unset values are null. The fields are hidden from the debugger in favour of the properties.
 */
namespace OBVEVO.DataExchange.DataTransferForm.ContentSyncModel
{
    using System.Diagnostics;

    public class Должник
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string name;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string inn;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string ogrn;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string snils;

        public string Наименование
        {
            get => this.name;
            set => this.name = value;
        }

        public string ИНН
        {
            get => this.inn;
            set => this.inn = value;
        }

        public string ОГРН
        {
            get => this.ogrn;
            set => this.ogrn = value;
        }

        public string СНИЛС
        {
            get => this.snils;
            set => this.snils = value;
        }
    }
}
