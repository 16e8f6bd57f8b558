/*
 * Builds the data for an Excel export of incoming and outgoing correspondence across selected
 * procedures. MailExcelModel loads both mail datasets for each selected procedure in an
 * ExportExcelModel, either in full or within a parsed period. It wraps every row in a
 * MailInfoModel and sorts the result. MailInfoModel turns nullable row fields into plain strings
 * and dates, works out the attachment folder, and yields eight values through GetExcelRow.
 * ColumnNames, ColumnWidth and GetExcelRow are matched only by position, so their order must
 * change together.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public class MailExcelModel
    {
        /// <summary>
        /// Eight header captions. Index i labels the i-th value returned by
        /// MailInfoModel.GetExcelRow, so adding or reordering a column means editing both arrays
        /// and that method.
        /// </summary>
        private static string[] _columnNames = { "АУ", "Должник", "Тип", "Номер", "Дата отправки/получения", "Отправитель/получатель", "Наименование", "Ссылка на вложение" };
        /// <summary>
        /// Parallel to _columnNames by index, so it must keep the same length.
        /// </summary>
        private static int[] _columnWidth = { 0, 40, 0, 0, 30, 40, 30, 40 };

        public static string[] ColumnNames => _columnNames;
        public static int[] ColumnWidth => _columnWidth;

        /// <summary>
        /// Fixed once per instance from local time: the culture's short date plus the tick count.
        /// Two exports built moments apart therefore usually get different names.
        /// </summary>
        private string _fileName = $"Делопроизводство_{DateTime.Now.ToShortDateString()}_{DateTime.Now.Ticks}.xlsx";
        public string FileName => _fileName;

        private string _folderPath;

        /// <summary>
        /// Computed lazily on first read and then cached. Because the cache test is IsNullOrEmpty,
        /// an empty result from the storage lookup would be recomputed on every read.
        /// </summary>
        public string FolderPath
        {
            get
            {
                if (!String.IsNullOrEmpty(_folderPath))
                    return _folderPath;
                return _folderPath = Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetManagerFolderPath(_managerId), "Делопроизводство");
            }
        }

        /// <summary>
        /// Starts empty, so an instance built from only a manager id has no rows unless MailList is
        /// assigned.
        /// </summary>
        private List<MailInfoModel> _mailList = new List<MailInfoModel>();
        public List<MailInfoModel> MailList { get => _mailList; set => _mailList = value; }

        private Guid _managerId;

        public MailExcelModel(Guid managerId)
        {
            this._managerId = managerId;
        }

        /// <summary>
        /// Only procedures marked Selected are read. Within a procedure, incoming rows are added
        /// before outgoing ones, but the final sort discards that order.
        /// </summary>
        public MailExcelModel(Guid managerId, ExportExcelModel exportExcelModel)
            : this(managerId)
        {
            var mailInfoList = new List<MailInfoModel>();
            OBVEVO.Data.MailDS mailDS;
            OBVEVO.Data.MailOutDS moailDS;
            // TryParse leaves DateTime.MinValue in the out value when the text is null or not a
            // date, so a missing bound becomes MinValue instead of throwing. Both bounds are
            // ignored when ForAllTime is true.
            DateTime d_from = DateTime.MinValue;
            DateTime.TryParse(exportExcelModel.PeriodStartDate, out d_from);
            DateTime d_till = DateTime.MinValue;
            DateTime.TryParse(exportExcelModel.PeriodFinishDate, out d_till);
            foreach (var procedureInfo in exportExcelModel.ProcedureList.Where(p => p.Selected))
            {
                if (exportExcelModel.ForAllTime)
                {
                    mailDS = OBVEVO.Data.BO.Mail.MailInBO.GetByManProcId(procedureInfo.ManProcId);
                    moailDS = OBVEVO.Data.BO.MailOutBO.GetByManProcId(procedureInfo.ManProcId);
                }
                else
                {
                    mailDS = OBVEVO.Data.BO.Mail.MailInBO.GetByManProcIdForPeriod(procedureInfo.ManProcId, d_from, d_till);
                    moailDS = OBVEVO.Data.BO.MailOutBO.GetByManProcIdForPeriod(procedureInfo.ManProcId, d_from, d_till);
                }

                foreach (OBVEVO.Data.MailDS.MailInRow mailRow in mailDS.MailIn)
                {
                    mailInfoList.Add(new MailInfoModel(procedureInfo, mailRow));
                }
                foreach (OBVEVO.Data.MailOutDS.MailOutRow mailRow in moailDS.MailOut)
                {
                    mailInfoList.Add(new MailInfoModel(procedureInfo, mailRow));
                }
            }
            // Sorted by manager name, then debtor name, then newest mail first. Rows with no date
            // hold DateTime.MinValue and so come last for their debtor; for example, a later date,
            // an earlier date and no date come out in that order.
            MailList = mailInfoList
                .OrderBy(rojectGroupRow => rojectGroupRow.ShortManagerName)
                .ThenBy(rojectGroupRow => rojectGroupRow.ShortDebtorName)
                .ThenByDescending(rojectGroupRow => rojectGroupRow.MailDate)
                .ToList();
        }
    }

    public class MailInfoModel
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Guid _ManagerId;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Guid _ManProcId;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _ShortManagerName;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _ShortDebtorName;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _MailType;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _MailNumber;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.DateTime _MailDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _MailSender;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _MailName;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _FileAttachedPath;

        public System.Guid ManagerId
        {
            get => _ManagerId;
            set => _ManagerId = value;
        }

        public System.Guid ManProcId
        {
            get => _ManProcId;
            set => _ManProcId = value;
        }

        public string ShortManagerName
        {
            get => _ShortManagerName;
            set => _ShortManagerName = value;
        }

        public string ShortDebtorName
        {
            get => _ShortDebtorName;
            set => _ShortDebtorName = value;
        }

        public string MailType
        {
            get => _MailType;
            set => _MailType = value;
        }

        public string MailNumber
        {
            get => _MailNumber;
            set => _MailNumber = value;
        }

        public System.DateTime MailDate
        {
            get => _MailDate;
            set => _MailDate = value;
        }

        public string MailSender
        {
            get => _MailSender;
            set => _MailSender = value;
        }

        public string MailName
        {
            get => _MailName;
            set => _MailName = value;
        }

        public string FileAttachedPath
        {
            get => _FileAttachedPath;
            set => _FileAttachedPath = value;
        }

        /// <summary>
        /// Copies only the procedure fields. The mail fields stay null and MailDate stays
        /// DateTime.MinValue, which GetExcelRow prints as an empty string.
        /// </summary>
        public MailInfoModel(ProcedureInfoModel procedureInfo)
        {
            ManagerId = procedureInfo.ManagerId;
            ManProcId = procedureInfo.ManProcId;
            ShortManagerName = procedureInfo.ShortManagerName;
            ShortDebtorName = procedureInfo.ShortDebtorName;
        }

        /// <summary>
        /// Null columns become string.Empty, and a null receipt date becomes DateTime.MinValue.
        /// ManProcId must be assigned before GetFolderName runs, because that method reads the
        /// property to find the folder.
        /// </summary>
        public MailInfoModel(ProcedureInfoModel procedureInfo, OBVEVO.Data.MailDS.MailInRow mailRow)
        {
            ManagerId = procedureInfo.ManagerId;
            ManProcId = procedureInfo.ManProcId;
            ShortManagerName = procedureInfo.ShortManagerName;
            ShortDebtorName = procedureInfo.ShortDebtorName;
            MailType = "вх.";
            MailNumber = mailRow.Ismail_numberNull() ? string.Empty : mailRow.mail_number;
            MailDate = mailRow.Isreceipt_dateNull() ? DateTime.MinValue : mailRow.receipt_date;
            MailSender = mailRow.IssenderNull() ? string.Empty : mailRow.sender;
            MailName = mailRow.Isdocument_nameNull() ? string.Empty : mailRow.document_name;
            FileAttachedPath = GetFolderName(mailRow.mail_id, OBVEVO.Data.DBCommon.MailTypeEnum.MailIn, mailRow.has_pinned_file);
        }

        /// <summary>
        /// Mirrors the incoming constructor. It differs only in the type label, in reading
        /// send_date instead of receipt_date, and in passing MailOut as the folder kind.
        /// </summary>
        public MailInfoModel(ProcedureInfoModel procedureInfo, OBVEVO.Data.MailOutDS.MailOutRow mailRow)
        {
            ManagerId = procedureInfo.ManagerId;
            ManProcId = procedureInfo.ManProcId;
            ShortManagerName = procedureInfo.ShortManagerName;
            ShortDebtorName = procedureInfo.ShortDebtorName;
            MailType = "исх.";
            MailNumber = mailRow.Ismail_numberNull() ? string.Empty : mailRow.mail_number;
            MailDate = mailRow.Issend_dateNull() ? DateTime.MinValue : mailRow.send_date;
            MailSender = mailRow.IssenderNull() ? string.Empty : mailRow.sender;
            MailName = mailRow.Isdocument_nameNull() ? string.Empty : mailRow.document_name;
            FileAttachedPath = GetFolderName(mailRow.mail_id, OBVEVO.Data.DBCommon.MailTypeEnum.MailOut, mailRow.has_pinned_file);
        }

        /// <summary>
        /// Without a pinned file this returns an empty string and makes no storage lookup.
        /// Otherwise the path is the procedure folder, then a correspondence subfolder, then a
        /// subfolder chosen by direction, with the mail id as the last segment.
        /// </summary>
        private string GetFolderName(Guid mailId, OBVEVO.Data.DBCommon.MailTypeEnum mailType, bool hasFiles)
        {
            if (hasFiles)
                return Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(ManProcId), "Корреспонденция", mailType == OBVEVO.Data.DBCommon.MailTypeEnum.MailIn ? "Входящие" : "Исходящие", mailId.ToString());
            else return string.Empty;
        }

        public string[] GetExcelRow()
        {
            // Values are in the same order as MailExcelModel.ColumnNames. A MinValue date becomes
            // an empty string, and any other date uses the current culture's short date format.
            return new string[] { ShortManagerName, ShortDebtorName, MailType, MailNumber, MailDate == DateTime.MinValue ? string.Empty : MailDate.ToShortDateString(), MailSender, MailName, FileAttachedPath };
        }
    }
}
