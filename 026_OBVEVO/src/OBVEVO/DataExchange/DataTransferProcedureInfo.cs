/*
 * Holds the data kept for one procedure when it is exchanged with the data mart. It extends
 * ProcedureInfo with debtor details, court dates, a file hash, an export flag and the login and
 * password that an upload returns. The constructor starts each instance with an empty DebtorInfo
 * and the export flag cleared. FixUploaded then records a finished upload. The court-documents and
 * photos folders are not stored: each read builds the path from DebtorFolder, so DebtorFolder must
 * be set first, because Path.Combine throws on a null path.
 */
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace OBVEVO.DataExchange
{
    public class DataTransferProcedureInfo : ProcedureInfo
    {
        /// <summary>
        /// A new instance counts as not yet exported and always has a DebtorInfo, so callers can
        /// fill debtor fields without a null check.
        /// </summary>
        public DataTransferProcedureInfo()
            : base()
        {
            ExportedToDataMart = false;
            DebtorInfo = new DebtorInfo();
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DebtorInfo debtorInfo;
        public DebtorInfo DebtorInfo
        {
            get { return debtorInfo; }
            set { debtorInfo = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string login;
        public string Login
        {
            get { return login; }
            set { login = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string password;
        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool exportedToDataMart;
        public bool ExportedToDataMart
        {
            get { return exportedToDataMart; }
            set { exportedToDataMart = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IEnumerable<global::GARTARO.Domain.Appointment> courtDates;
        public IEnumerable<global::GARTARO.Domain.Appointment> CourtDates
        {
            get { return courtDates; }
            set { courtDates = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string dataMartFileHash;
        public string DataMartFileHash
        {
            get { return dataMartFileHash; }
            set { dataMartFileHash = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isDeptorPayer;
        public bool IsDeptorPayer
        {
            get { return isDeptorPayer; }
            set { isDeptorPayer = value; }
        }

        private string debtorFolder;
        public string DebtorFolder
        {
            get { return debtorFolder; }
            set { debtorFolder = value; }
        }

        public string CourtDocsFolder
        {
            // The path is built again on every read, so a later change to DebtorFolder is picked
            // up. For example, a DebtorFolder of "D:\Case" gives "D:\Case\Определения суда".
            get { return Path.Combine(debtorFolder, "Определения суда"); }
        }

        public string PhotosFolder
        {
            get { return Path.Combine(debtorFolder, "Фотографии"); }
        }

        /// <summary>
        /// Marks the procedure as exported and keeps the credentials from the response. A null
        /// response throws NullReferenceException after ExportedToDataMart has already been set to
        /// true.
        /// </summary>
        public void FixUploaded(gartaro.datamart.Client.UploadResponce uploadResponse)
        {
            ExportedToDataMart = true;
            Login = uploadResponse.login;
            Password = uploadResponse.password;
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool sendKmForBidding;
        /// <summary>
        /// Когда извещения сформированы по записям из километража
        /// </summary>
        public bool SendKmForBidding
        {
            get { return sendKmForBidding; }
            set { sendKmForBidding = value; }
        }

        /// <summary>
        /// The case card of the procedure in the case book (its documents' links name it).
        /// </summary>
        public System.Guid CaseBookProcedureId { get; set; }
    }
}
