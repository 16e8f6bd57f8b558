/*
 * Turns one incoming or outgoing mail record of a procedure into the eight values of a spreadsheet
 * row. Each public constructor chains to the private one, which copies the manager and debtor
 * identity, then fills the mail fields, using empty text or DateTime.MinValue where the record
 * holds null. GetExcelRow returns the values in the order of MailExcelTable's column names.
 */
using OBVEVO.Data;
using static OBVEVO.Data.DBCommon;
using System;
using System.IO;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public class MailExcelRow : IExportExcelRow
    {
        public Guid ManagerId { get; set; }
        public Guid ManProcId { get; set; }
        public string ShortManagerName { get; set; }
        public string ShortDebtorName { get; set; }
        public string MailType { get; set; }
        public string MailNumber { get; set; }
        public DateTime MailDate { get; set; }
        public string MailSender { get; set; }
        public string MailName { get; set; }
        public string FileAttachedPath { get; set; }

        private MailExcelRow(ProcedureInfoModel procedureInfo)
        {
            this.ManagerId = procedureInfo.ManagerId;
            this.ManProcId = procedureInfo.ManProcId;
            this.ShortManagerName = procedureInfo.ShortManagerName;
            this.ShortDebtorName = procedureInfo.ShortDebtorName;
        }

        /// <summary>
        /// Incoming mail takes its receipt date as MailDate.
        /// </summary>
        public MailExcelRow(ProcedureInfoModel procedureInfo, MailDS.MailInRow mailRow) : this(procedureInfo)
        {
            this.MailType = "вх.";
            this.MailNumber = mailRow.Ismail_numberNull() ? string.Empty : mailRow.mail_number;
            this.MailDate = mailRow.Isreceipt_dateNull() ? DateTime.MinValue : mailRow.receipt_date;
            this.MailSender = mailRow.IssenderNull() ? string.Empty : mailRow.sender;
            this.MailName = mailRow.Isdocument_nameNull() ? string.Empty : mailRow.document_name;
            // ManProcId is already set by the chained constructor, and FileAttach needs it to find
            // the storage folder.
            this.FileAttachedPath = FileAttach(mailRow.mail_id, MailTypeEnum.MailIn, mailRow.has_pinned_file);
        }

        /// <summary>
        /// Outgoing mail takes its send date as MailDate.
        /// </summary>
        public MailExcelRow(ProcedureInfoModel procedureInfo, MailOutDS.MailOutRow mailRow) : this(procedureInfo)
        {
            this.MailType = "исх.";
            this.MailNumber = mailRow.Ismail_numberNull() ? string.Empty : mailRow.mail_number;
            this.MailDate = mailRow.Issend_dateNull() ? DateTime.MinValue : mailRow.send_date;
            this.MailSender = mailRow.IssenderNull() ? string.Empty : mailRow.sender;
            this.MailName = mailRow.Isdocument_nameNull() ? string.Empty : mailRow.document_name;
            this.FileAttachedPath = FileAttach(mailRow.mail_id, MailTypeEnum.MailOut, mailRow.has_pinned_file);
        }

        /// <summary>
        /// Returns empty text when no file is pinned; otherwise joins the procedure's storage
        /// folder, a correspondence folder, an incoming or outgoing subfolder and the mail id.
        /// </summary>
        private string FileAttach(Guid mail_id, MailTypeEnum mailType, bool has_pinned_file)
        {
            return has_pinned_file
            	? Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(ManProcId), "Корреспонденция", (mailType == MailTypeEnum.MailIn ? "Входящие" : "Исходящие"), mail_id.ToString())
            	: string.Empty;
        }

        #region IExportExcelRow Members

        public object[] GetExcelRow()
        {
            // Order must match MailExcelTable.ColumnNames; MailDate stays a DateTime so the
            // default formatter applies the date format.
            return new object[]{
                this.ShortManagerName,
                this.ShortDebtorName,
                this.MailType,
                this.MailNumber,
                this.MailDate,
                this.MailSender,
                this.MailName,
                this.FileAttachedPath
                };
        }

        #endregion
    }
}
