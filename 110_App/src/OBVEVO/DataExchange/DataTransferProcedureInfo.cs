/*
 * Extends ProcedureInfo with debtor data, datamart upload state and credentials, and folder paths
 * derived from DebtorFolder.
 */
using System.Collections.Generic;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;
using GARTARO.Domain;
using App.Resources;
using System.IO;
namespace OBVEVO.DataExchange
{
    public class DataTransferProcedureInfo : ProcedureInfo
    {
        /// <summary>
        /// Guarantees DebtorInfo is never null on a fresh instance, which starts as not exported.
        /// </summary>
        public DataTransferProcedureInfo ()
        {
            ExportedToDataMart = false;
            DebtorInfo = new DebtorInfo ();
        }

        public DebtorInfo DebtorInfo
        {
            get;set;
        }

        public string Login
        {
            get; set;
        }

		public string Password
		{
			get; set;
		}

        public bool ExportedToDataMart
        {
            get; set;
        }

		public IEnumerable<global::GARTARO.Domain.Appointment> CourtDates
		{
			get; set;
		}

        public string DataMartFileHash 
        {
            get; set;
        }

		public bool IsDeptorPayer
		{
			get; set;
		}

		public string DebtorFolder
		{
			get;
			set;
		}

		/// <summary>
		/// Computed on each read; Path.Combine throws ArgumentNullException while DebtorFolder is
		/// null.
		/// </summary>
		public string CourtDocsFolder
		{
			get 
			{
				return Path.Combine (DebtorFolder, StringTable.CourtDocsFolderName ());
			}
		}

		public string PhotosFolder
		{
			get 
			{
				return Path.Combine(DebtorFolder, StringTable.LocalText432 ());
			}
		}

        /// <summary>
        /// The exported flag is set before the response is read, so a null response throws after
        /// ExportedToDataMart is already true.
        /// </summary>
        public void ApplyUploadResponse(gartaro.datamart.Client.UploadResponce response)
        {
            ExportedToDataMart = true;
            Login = response.login;
            Password = response.password;
        }


		public bool SendKmForBidding
		{
			get; set;
		}
	}
}
