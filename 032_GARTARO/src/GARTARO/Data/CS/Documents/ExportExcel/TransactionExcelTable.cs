/*
 * Builds the "Денежные операции" sheet of an Excel export. The constructor picks the column set
 * from the model's ShowINN flag, PrepeData gathers the rows and TableFilling writes them to a
 * worksheet, so PrepeData must run before TableFilling enumerates Rows. PrepeData walks each
 * selected procedure and loads its transactions for the period, leaving out reserve entries. It
 * joins each transaction with its debtor account, that account's contact, the account row and a
 * creditor claim, and caches contacts and claims across procedures. TableFilling writes one sheet
 * row per transaction from row 2 in the name array's column order, then adds borders, auto-fit,
 * font size and wrapping.
 */
using Excel = Microsoft.Office.Interop.Excel;

using static OBVEVO.Data.AccountDS;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.CreditorRegistryDS;
using static OBVEVO.Data.DeptorAccountDS;
using static OBVEVO.Data.ManagerProcedureDS;

using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.IO;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// Таблица "Денежные операции" excel-документа.
    /// </summary>
    public class TransactionExcelTable : IExportExcelTable
    {
        /// <summary>
        /// Used only to ask FileStorageBO for the manager's folder when FolderPath is first read;
        /// row building and filling do not use it.
        /// </summary>
        private readonly Guid managerId;

        /// <summary>
        /// InitTable and TableFilling both read ShowINN, so the header columns and the written
        /// cells line up only while the flag keeps the value it had at construction.
        /// </summary>
        private ExportExcelModel exportExcelModel;

        /// <summary>
        /// Ссылка на строку для заполнения excel-таблицы.
        /// </summary>
        private int currentRowReference;

        /// <summary>
        /// Имена колонок в таблице.
        /// </summary>
        private static string[] columnNamesArray;

        /// <summary>
        /// Имена колонок в таблице.
        /// </summary>
        public string[] ColumnNames => columnNamesArray;

        /// <summary>
        /// Ширина колонок в таблице.
        /// </summary>
        private static double[] columnWidthArray;

        /// <summary>
        /// Ширина колонок в таблице.
        /// </summary>
        public double[] ColumnWidth => columnWidthArray;

        /// <summary>
        /// Уникальное  имя файла.
        /// </summary>
        private readonly string fileName = string.Format("Денежные_операции_{0}_{1}.xlsx", DateTime.Now.ToShortDateString(), DateTime.Now.Ticks);

        /// <summary>
        /// Имя файла.
        /// </summary>
        public string FileName => fileName;

        /// <summary>
        /// Путь к папке, из которой будет выгружаться документ в AFS.
        /// </summary>
        private string folderPath;

        /// <summary>
        /// Путь к папке, из которой будет выгружаться документ в AFS.
        /// </summary>
        public string FolderPath
        {
            get
            {
                // The path is computed once and cached: the first read asks FileStorageBO for the
                // manager's folder and appends the subfolder, and later reads return the stored
                // value.
                if (!string.IsNullOrEmpty(folderPath))
                {
                    return folderPath;
                }

                var requestFolderPath = FileStorageBO.GetManagerFolderPath(managerId, null);
                // The assignment inside return stores the combined path. The subfolder name is
                // non-empty, so the cached value is never empty and the service is not called
                // again.
                return folderPath = Path.Combine(requestFolderPath, "Денежные операции");
            }
        }

        /// <summary>
        /// Внутренняя коллекция строк.
        /// </summary>
        private IEnumerable<IExportExcelRow> innerExcelRows;

        /// <summary>
        /// Внутренняя коллекция строк.
        /// </summary>
        public IEnumerable<IExportExcelRow> Rows
        {
            get => innerExcelRows;
            // PrepeData assigns a lazily ordered query here. TableFilling casts each element to
            // TransactionExcelRow, so any sequence set from outside must hold only that type.
            set => innerExcelRows = value;
        }

        /// <summary>
        /// Конструктор класса.
        /// </summary>
        /// <param name="managerId">Идентификатор менеджера.</param>
        /// <param name="exportExcelModel">Модель выгрузки отчетов в excel-файл.</param>
        public TransactionExcelTable(Guid managerId, ExportExcelModel exportExcelModel)
        {
            this.managerId = managerId;
            this.exportExcelModel = exportExcelModel;

            // Runs in the constructor so ColumnNames and ColumnWidth are ready before any rows are
            // prepared or written.
            InitTable();
        }

        /// <summary>
        /// Инициализация таблицы.
        /// </summary>
        private void InitTable()
        {
            // ShowINN adds "ИНН должника" as the third entry, giving 14 names instead of 13.
            // TableFilling checks the same flag so its cells line up with these names.
            if (exportExcelModel.ShowINN)
            {
                // The arrays are static fields, so every instance shares them, and the instance
                // constructed last decides which set ColumnNames and ColumnWidth return.
                columnNamesArray = new string[]
                {
                    "АУ",
                    "Процедура",
                    "ИНН должника",
                    "Дата документа",
                    "Дата платежа",
                    "Очередь текущего требования",
                    "Расход на процедуру",
                    "Расход на залоговое имущество",
                    "Учетная группа",
                    "Расход/Доход",
                    "Счет",
                    "Контрагент",
                    "Описание",
                    "Обоснование платежа",
                };

                // Widths are matched to names by index, so both arrays must keep the same length
                // and order. Here both have 14 entries, with 15 at index 2 for the INN column.
                columnWidthArray = new double[]
                {
                    0,
                    25,
                    15,
                    12.86,
                    0,
                    11,
                    11,
                    11.33,
                    25,
                    14,
                    25,
                    30,
                    35,
                    35
                };
            }
            else
            {
                columnNamesArray = new string[]
                {
                    "АУ",
                    "Процедура",
                    "Дата документа",
                    "Дата платежа",
                    "Очередь текущего требования",
                    "Расход на процедуру",
                    "Расход на залоговое имущество",
                    "Учетная группа",
                    "Расход/Доход",
                    "Счет",
                    "Контрагент",
                    "Описание",
                    "Обоснование платежа"
                };

                // Same widths as the INN variant with the 15 at index 2 removed, leaving 13
                // entries to match the 13 names.
                columnWidthArray = new double[]
                {
                    0,
                    25,
                    12.86,
                    0,
                    11,
                    11,
                    11.33,
                    25,
                    14,
                    25,
                    30,
                    35,
                    35
                };
            }
        }

        /// <summary>
        /// Получаем контакт, связанный с банковским счётом контакт
        /// </summary>
        private ContactRow GetContact(List<ContactRow> contacts, DeptorAccountRow account)
        {
            // An account without a linked contact, stored as null or as an empty Guid, yields null
            // without touching the cache or the data store.
            if (account.Isaccount_contact_idNull() || account.account_contact_id == Guid.Empty)
                return null;
            // The list is the caller's cache, shared for the whole PrepeData run, so a contact
            // that exists is loaded from the store at most once.
            var contact = contacts.FirstOrDefault(c => c.contact_id == account.account_contact_id);
            if (contact == null)
            {
                var contactDS = ContactBO.GetById(account.account_contact_id);
                // When the lookup returns no rows nothing is cached and the method returns null,
                // so a later account with the same id triggers another lookup.
                if (contactDS.Contact.Any())
                {
                    contact = contactDS.Contact[0];
                    // Adding to the caller's list is what lets later calls for this contact hit
                    // the cache.
                    contacts.Add(contact);
                }
            }
            return contact;
        }

        /// <summary>
        /// Получаем требование кредитора текущей очереди, связанное с транзакцией
        /// </summary>
        private CreditorClaimRow GetCreditorClaim(List<CreditorClaimRow> claims, AccountTransactionRow transactionRow)
        {
            // A transaction with no current claim id, null or an empty Guid, gets no claim.
            if (transactionRow.Iscur_claim_idNull() || transactionRow.cur_claim_id == Guid.Empty)
                return null;
            // Only claims that passed the queue check below are ever added, so a cache hit needs
            // no recheck.
            var claim = claims.FirstOrDefault(c => c.claim_id == transactionRow.cur_claim_id);
            if (claim == null)
            {
                claim = CreditorClaimBO.GetById(transactionRow.cur_claim_id);
                // Claims that are not found, have no queue, or have a queue outside 11 to 15
                // inclusive return null and are not cached, so they are looked up again each time.
                // For example, a queue of 12 is kept and a queue of 16 returns null.
                if (claim == null || claim.Is_queueNull() || claim._queue < 11 || claim._queue > 15)
                {
                    return null;
                }

                claims.Add(claim);
            }
            return claim;
        }

        /// <summary>
        /// Задает значения в Footer.
        /// </summary>
        /// <param name="workSheet">Лист.</param>
        public void SetFooter(Excel.Worksheet workSheet) { }

        /// <summary>
        /// Подготовка данных
        /// </summary>
        public void PrepeData()
        {
            // Per-run lists. transactions collects the output rows, accounts gathers debtor
            // accounts from every procedure processed, and contacts and claims cache lookups
            // across all procedures.
            var transactions = new List<TransactionExcelRow>();
            var accounts = new List<DeptorAccountRow>();
            var contacts = new List<ContactRow>();
            var claims = new List<CreditorClaimRow>();

            DateTime startDate, endDate;
            // For all time the bounds are the widest DateTime values, passed to the period query
            // as they are.
            if (exportExcelModel.ForAllTime)
            {
                startDate = DateTime.MinValue;
                endDate = DateTime.MaxValue;

            }
            else
            {
                // TryParse leaves default(DateTime), equal to DateTime.MinValue, when a string
                // cannot be parsed. An unparsable start therefore acts as an open start, and an
                // unparsable finish also becomes DateTime.MinValue.
                DateTime.TryParse(exportExcelModel.PeriodStartDate, out startDate);
                DateTime.TryParse(exportExcelModel.PeriodFinishDate, out endDate);
            }
            // Only procedures marked Selected are exported. They are processed in list order, but
            // the output order comes from the sort at the end.
            foreach (var info in exportExcelModel.ProcedureList.Where(p => p.Selected))
            {
                //получаю все транзакции по периоду и исключаю "резервирование"
                var repaymentTransactions = AccountTransactionBO.GetByManProcIdForPeriod(info.ManProcId, startDate, endDate)
                    .AccountTransaction
                    .Where(t => !t.Istransaction_typeNull() && ((AccountTransactionType)t.transaction_type != AccountTransactionType.Reserve)); ;
                // Loaded for every selected procedure, even one with no transactions.
                // FirstOrDefault gives null when none is found, and the row constructor receives
                // that null.
                var managerProcedure = ManagerProcedureBO.GetByManProcId(info.ManProcId).ManagerProcedure.FirstOrDefault();

                // repaymentTransactions is a deferred query, so Any here and the foreach below
                // each evaluate the filter. Rows whose transaction_type is null are dropped along
                // with reserves.
                if (repaymentTransactions.Any())
                {
                    // Accounts are appended to the shared list, so the lookup below can also match
                    // accounts loaded for earlier procedures.
                    var deptorAccounts = DeptorAccountBO.GetByManprocId(info.ManProcId);
                    accounts.AddRange(deptorAccounts.DeptorAccount);
                    // Account rows are loaded per procedure and searched only within this
                    // procedure's set.
                    var accountDS = AccountBO.GetAll(info.ManProcId);
                    foreach (var transactionRow in repaymentTransactions)
                    {
                        // Each lookup result starts as null and stays null when its id is missing
                        // or unmatched; the transaction still yields one row.
                        DeptorAccountRow currentAccount = null;
                        ContactRow currentContact = null;
                        AccountRow currentAccountRow = null;
                        CreditorClaimRow claim = null;
                        if (!transactionRow.Isdeptor_account_idNull())
                        {
                            // A transaction whose account id is not in the list gets neither an
                            // account nor a contact.
                            currentAccount = accounts.FirstOrDefault(a => a.deptor_account_id == transactionRow.deptor_account_id);
                            if (currentAccount != null)
                            {
                                currentContact = GetContact(contacts, currentAccount);
                            }
                        }

                        currentAccountRow = accountDS.Account.FirstOrDefault(a => a.account_id == transactionRow.account_id);

                        claim = GetCreditorClaim(claims, transactionRow);

                        // One output row per non-reserve transaction, combining the procedure
                        // info, the raw transaction and whichever lookups succeeded.
                        transactions.Add(new TransactionExcelRow(info, transactionRow, currentAccountRow, currentAccount, currentContact, claim, managerProcedure));
                    }
                }
            }

            //Упорядочение по имени АУ, имени процедуры, дате транзакции
            Rows = transactions.OrderBy(t => t.ShortManagerName)
                .ThenBy(t => t.ShortProcedureName)
                .ThenByDescending(t => t.TransactionDate);
        }

        /// <summary>
        /// Применить формат для ячейки.
        /// </summary>
        /// <param name="formatRange">Диапазон с параметрами формата.</param>
        /// <param name="excelRow">Строка excel-таблицы.</param>
        /// <returns>True - формат успешно установлен, иначе - false.</returns>
        public bool ApplyCellFormatAndSetValue(Excel.Range formatRange, object excelRow) => false;

        /// <summary>
        /// Заполнение excel-таблицы.
        /// </summary>
        /// <param name="TraceProgress">Функция для отображения информации хода выполнения операции.</param>
        /// <param name="workSheet">Лист.</param>
        /// <returns>True - заполнение прошло успешно, иначе False.</returns>
        public bool TableFilling(Action<string, int> TraceProgress, Excel.Worksheet workSheet)
        {
            // Only bolds row 1 across as many columns as the name array holds; the header text is
            // not written here.
            var jobHeaderRange = workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[1, columnNamesArray.Length]];
            jobHeaderRange.Font.Bold = true;

            int count = 1;
            // The counter starts at the header row and is incremented before each row is written,
            // so the first transaction lands on row 2.
            currentRowReference = count;

            // Cast throws InvalidCastException if Rows holds any other IExportExcelRow type.
            foreach (var row in Rows.Cast<TransactionExcelRow>())
            {
                // The column index restarts at 1 for each row and advances after each cell, so the
                // cell order must stay in step with the name array.
                int column = 1;

                currentRowReference++;

                // АУ
                var manager = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                // Each cell is a one-cell range that is formatted and filled on its own; the same
                // Merge, alignment and Value pattern repeats for every column below.
                manager.Merge();
                manager.VerticalAlignment = manager.HorizontalAlignment = Excel.Constants.xlCenter;
                manager.Value = row.ShortManagerName;

                column++;

                // Процедура
                var managerProcedure = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                managerProcedure.Merge();
                managerProcedure.VerticalAlignment = Excel.Constants.xlCenter;
                managerProcedure.HorizontalAlignment = Excel.Constants.xlLeft;
                // The text is the short procedure name, plus a newline and the verdict when there
                // is one.
                var progressStr = GetManagerProcedureName(row);
                // The gray colouring that follows starts at character ShortProcedureName.Length +
                // 1, since Excel counts characters from 1, so only the newline and verdict turn
                // gray. For the name "ABC" and verdict "XY", the text "ABC\nXY" is gray from
                // character 4.
                managerProcedure.Value = progressStr;

                // Покрасить серым всё, кроме имени процедуры
                managerProcedure.Characters[row.ShortProcedureName.Length + 1, progressStr.Length].Font.Color = System.Drawing.Color.Gray;

                column++;

                //ИНН должника
                if (exportExcelModel.ShowINN)
                {
                    // Present only with ShowINN, which also decides whether column advances,
                    // keeping later cells aligned with the 14-name header.
                    var INN = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                    INN.Merge();
                    INN.VerticalAlignment = INN.HorizontalAlignment = Excel.Constants.xlCenter;
                    // The "@" format stores the INN as text, so Excel does not turn it into a
                    // number or drop leading zeros.
                    INN.NumberFormat = "@";
                    INN.Value = row.INN;

                    column++;
                }

                //Дата документа
                var datetransactiongDate = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                datetransactiongDate.Merge();
                datetransactiongDate.VerticalAlignment = datetransactiongDate.HorizontalAlignment = Excel.Constants.xlCenter;
                // The date format is set on the whole column for every row. The value is
                // TransactionDate, which also drives the descending sort in PrepeData.
                datetransactiongDate.EntireColumn.NumberFormat = "DD/MM/YYYY";
                datetransactiongDate.Value = row.TransactionDate;

                column++;

                //Дата платежа
                var datePayment = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                datePayment.Merge();
                datePayment.VerticalAlignment = datePayment.HorizontalAlignment = Excel.Constants.xlCenter;
                // Same whole-column date format as the document date, applied to the payment date
                // column.
                datePayment.EntireColumn.NumberFormat = "DD/MM/YYYY";
                datePayment.Value = row.PaymentDate;

                column++;


                //Очередь
                var registryQueue = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                registryQueue.Merge();
                registryQueue.VerticalAlignment = registryQueue.HorizontalAlignment = Excel.Constants.xlCenter;
                registryQueue.Value = row.RegistryQueue;

                column++;

                //Расход на процедуру
                var outcomeOnProcedure = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                outcomeOnProcedure.Merge();
                outcomeOnProcedure.VerticalAlignment = outcomeOnProcedure.HorizontalAlignment = Excel.Constants.xlCenter;
                outcomeOnProcedure.Value = row.OutcomeOnProcedure;

                column++;

                //Расход на залоговое имущество
                var isMortgagedProperty = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                isMortgagedProperty.Merge();
                isMortgagedProperty.VerticalAlignment = isMortgagedProperty.HorizontalAlignment = Excel.Constants.xlCenter;
                isMortgagedProperty.Value = row.IsMortgagedProperty;

                column++;

                //Учетная группа
                var accountTypeName = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                accountTypeName.Merge();
                accountTypeName.VerticalAlignment = accountTypeName.HorizontalAlignment = Excel.Constants.xlCenter;
                accountTypeName.Value = row.AccountTypeName;

                column++;

                //Расход/Доход
                var amount = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                amount.Merge();
                amount.VerticalAlignment = amount.HorizontalAlignment = Excel.Constants.xlCenter;
                // The whole column gets a thousands separator and two decimals. For example,
                // 1234.5 is shown as 1,234.50 with English separators.
                amount.EntireColumn.NumberFormat = "#,0.00";
                amount.Value = row.Amount;

                column++;

                //Счет
                var account = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                account.Merge();
                account.VerticalAlignment = account.HorizontalAlignment = Excel.Constants.xlCenter;
                account.Value = row.Account;

                column++;

                //Контрагент
                var payer = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                payer.Merge();
                payer.VerticalAlignment = payer.HorizontalAlignment = Excel.Constants.xlCenter;
                payer.Value = row.Payer;

                column++;

                //Описание
                var description = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                description.Merge();
                description.VerticalAlignment = description.HorizontalAlignment = Excel.Constants.xlCenter;
                description.Value = row.Description;

                column++;

                //Обоснование платежа
                var paymentJustification = workSheet.Range[workSheet.Cells[currentRowReference, column], workSheet.Cells[currentRowReference, column]];
                paymentJustification.Merge();
                paymentJustification.VerticalAlignment = paymentJustification.HorizontalAlignment = Excel.Constants.xlCenter;
                paymentJustification.Value = row.PaymentJustification;

                // This last increment has no effect, because column is reset at the top of the
                // next row.
                column++;
            }

            // Progress is reported once, at 90, after all rows are written.
            TraceProgress("Размечаем границы", 90);

            // After the loop currentRowReference is the last written row, or 1 when there are no
            // rows, so the range spans the header and all data across every named column.
            var cellsRange = workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[currentRowReference, ColumnNames.Length]];
            // AutoFit runs on the entire columns of the range, before the font size and wrapping
            // are changed below.
            cellsRange.EntireColumn.AutoFit();
            Excel.Borders lineStyle = cellsRange.Borders;
            lineStyle.LineStyle = Excel.XlLineStyle.xlContinuous;
            // Continuous lines with Weight 2, the value of XlBorderWeight.xlThin, on every border
            // of the range.
            lineStyle.Weight = 2d;

            // Applied to every cell of the sheet, not only the table range.
            workSheet.Cells.Font.Size = 11;
            workSheet.Cells.WrapText = true;

            // Returns true whenever the method completes. Nothing here catches exceptions, so
            // failing Excel calls propagate to the caller.
            return true;
        }

        /// <summary>
        /// Получить имя процедуры.
        /// </summary>
        /// <param name="excelRow">Строка таблицы "Денежные операции" excel-документа.</param>
        /// <returns>Имя процедуры.</returns>
        private string GetManagerProcedureName(TransactionExcelRow excelRow)
        {
            string result = string.Empty;
            // A null row gives an empty string instead of an exception.
            if (excelRow == null)
            {
                return result;
            }
            if (string.IsNullOrEmpty(excelRow.Verdict))
            {
                result = excelRow.ShortProcedureName;
            }
            else
            {
                // The newline puts the verdict on a second line in the cell. TableFilling relies
                // on ShortProcedureName being the prefix when it grays the rest.
                result = excelRow.ShortProcedureName + "\n" + excelRow.Verdict;
            }
            return result;
        }
    }
}
