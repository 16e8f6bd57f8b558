/*
 * Supplies the mail register export to ExportExcelController: fixed column names and widths, a
 * file name and folder, and rows built by PrepeData. PrepeData loads incoming and outgoing mail
 * for each selected procedure in the model, over all time or the chosen period, and sorts the
 * rows. The other interface methods return false or do nothing, so the controller writes each cell
 * with default formatting, adds no footer and draws the borders itself.
 */
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using static OBVEVO.Data.DBCommon;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public class MailExcelTable : IExportExcelTable
    {
        public string[] ColumnNames
        {
            get
            {
                return new string[] {
                    "АУ",
                    "Должник",
                    "Тип",
                    "Номер",
                    "Дата отправки/получения",
                    "Отправитель/получатель",
                    "Наименование",
                    "Ссылка на вложение"
                };
            }
        }

        public double[] ColumnWidth
        {
            get
            {
                // One entry per column; 0 keeps the auto-fitted width.
                return new double[] {
                    0,
                    40,
                    0,
                    0,
                    30,
                    40,
                    30,
                    40,
                };
            }
        }

        /// <summary>
        /// Built once per instance; the tick count keeps names from the same day apart.
        /// </summary>
        private string fileName = string.Format("Делопроизводство_{0}_{1}.xlsx", DateTime.Now.ToShortDateString(), DateTime.Now.Ticks);
        public string FileName { get { return fileName; } }
        private string folderPath;
        public string FolderPath
        {
            get
            {
                if (!string.IsNullOrEmpty(folderPath))
                    return folderPath;
                // Computed on first use under the manager's storage folder, then cached.
                return folderPath = System.IO.Path.Combine(FileStorageBO.GetManagerFolderPath(managerId), "Делопроизводство");
            }
        }

        private IEnumerable<IExportExcelRow> rows;
        public IEnumerable<IExportExcelRow> Rows { get { return rows; } set { rows = value; } }

        private Guid managerId;
        private ExportExcelModel ExportExcelModel;

        public MailExcelTable(Guid managerId, ExportExcelModel exportExcelModel)
        {
            this.managerId = managerId;
            ExportExcelModel = exportExcelModel;
        }

        public void PrepeData()
        {
            List<MailExcelRow> list = new List<MailExcelRow>();
            MailDS mailDS;
            MailOutDS mailOutDS;
            DateTime startDate, endDate;
            // A failed parse leaves DateTime.MinValue; the dates are used only when ForAllTime is
            // false.
            DateTime.TryParse(ExportExcelModel.PeriodStartDate, out startDate);
            DateTime.TryParse(ExportExcelModel.PeriodFinishDate, out endDate);
            // Only procedures marked as selected are exported; with none selected, Rows ends up
            // empty.
            foreach (var item in ExportExcelModel.ProcedureList.Where(p => p.Selected))
            {
                if (ExportExcelModel.ForAllTime)
                {
                    mailDS = MailInBO.GetByManProcId(item.ManProcId);
                    mailOutDS = MailOutBO.GetByManProcId(item.ManProcId);
                }
                else
                {
                    mailDS = MailInBO.GetByManProcIdForPeriod(item.ManProcId, startDate, endDate);
                    mailOutDS = MailOutBO.GetByManProcIdForPeriod(item.ManProcId, startDate, endDate);
                }
                foreach (var mail in mailDS.MailIn)
                    list.Add(new MailExcelRow(item, mail));
                foreach (var mail in mailOutDS.MailOut)
                    list.Add(new MailExcelRow(item, mail));
            }
            // Sorted by manager, then debtor, then newest mail first. The query is deferred, so
            // the controller's Count() and its row loop each run it against list.
            Rows = list.OrderBy(c => c.ShortManagerName).ThenBy(c => c.ShortDebtorName).ThenByDescending(c => c.MailDate);
        }

        /// <summary>
        /// Поставить данные подвала, если, таковой имеется
        /// </summary>
        public void SetFooter(Excel.Worksheet workSheet)
        {
        }

        public bool ApplyCellFormatAndSetValue(Excel.Range formatRange, object excelRow)
        {
            return false;
        }

        /// <summary>
        /// False hands filling to the controller's SendTable path, which also calls SetFooter and
        /// draws the borders.
        /// </summary>
        public bool TableFilling(System.Action<string, int> TraceProgress, Excel.Worksheet workSheet)
        {
            return false;
        }
    }


}
