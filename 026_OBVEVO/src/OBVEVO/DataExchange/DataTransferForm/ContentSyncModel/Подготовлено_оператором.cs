/*
 * Mutable data holder for operator-prepared details: a disk link, a contract number and a user
 * category as strings, and a contract id as a long. The properties have lower-case-first names,
 * and each accessor reads or writes its hidden field directly.
 */
namespace OBVEVO.DataExchange.DataTransferForm.ContentSyncModel
{
    using System.Diagnostics;

    public class Подготовлено_оператором
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string diskLink;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string contractNo;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string category;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private long contractId;

        public string yandexDisk
        {
            get => this.diskLink;
            set => this.diskLink = value;
        }

        public string contractNumber
        {
            get => this.contractNo;
            set => this.contractNo = value;
        }

        public string userCategory
        {
            get => this.category;
            set => this.category = value;
        }

        /// <summary>
        /// An unset id reads as 0.
        /// </summary>
        public long id_Contract
        {
            get => this.contractId;
            set => this.contractId = value;
        }
    }
}
