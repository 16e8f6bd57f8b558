/*
 * Imports deposit data for bankruptcy procedures from an Excel file, reading rows 50 at a time
 * through ExcelFileValidator and reporting each step through two text events. For every row, Start
 * runs IsValidRow, then FindProcedure to locate exactly one matching procedure through
 * DepositProcedureRepository, then IsDuplicate against the INNs and case numbers already imported
 * in this run. Last comes SaveDeposit, which writes the updated InfoAboutDeposit unless the
 * importer was built with saveToDb false. A row that fails any step is counted as an error and the
 * next row follows, but an unexpected exception stops the whole import. Totals are printed in
 * finally, and cancellation is checked between rows and between pages.
 */
using OBVEVO.Data;
using OBVEVO.Domain.ManagerProcedure;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using OBVEVO.Common;
using DataAccess;
using GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model;
using App.DebtorContacts;
using BankStatementImport;
using DebtorAccountsData;
using log4net;
namespace App.DataExchange
{
    /// <summary>
    /// Implements IProgressReporter by raising ProgressMessage for normal output and
    /// ProgressErrorMessage for problems; the constructor fixes the file, connection and options
    /// for the instance.
    /// </summary>
    internal class DepositImporter : IProgressReporter
    {
        /// <summary>
        /// Printed before and after the row-by-row output to frame it.
        /// </summary>
        const string Separator = "──────────────────────────────────────────";

        public event Action<String> ProgressMessage;
        public event Action<String> ProgressErrorMessage;

        private ILog _log = LogManager.GetLogger(typeof(DepositImporter));
        private String _filePath;
        private IDbConnection _connection;
        private Boolean _isProPlus;
        /// <summary>
        /// False makes a dry run: rows are still validated, looked up in the database and checked
        /// for duplicates, but nothing is written.
        /// </summary>
        private Boolean _saveToDb;
        private Guid? _managerId;

        /// <summary>
        /// Rejects a null, empty or whitespace-only path, then turns it into a full path so
        /// messages and every page read use the same absolute path; the connection is not checked
        /// here and goes straight to the repository in Start.
        /// </summary>
        public DepositImporter(String filepath, IDbConnection conn, Boolean isProPlus, Boolean saveToDb, Guid? managerId = null)
        {
            if (String.IsNullOrWhiteSpace(filepath))
            {
                throw new ArgumentNullException(nameof(filepath));
            }
            _filePath = Path.GetFullPath(filepath);
            _connection = conn;
            _isProPlus = isProPlus;
            _saveToDb = saveToDb;
            _managerId = managerId;
        }
        /// <summary>
        /// Runs the whole import synchronously on the calling thread. A caller may pass its own
        /// CancellationTokenSource to stop the run; without one, a local source is created that
        /// nothing else can cancel.
        /// </summary>
        public void Start(CancellationTokenSource cancellationTokenSource = null)
        {
            ExcelFileValidator fileReader = new ExcelFileValidator();
            DepositProcedureRepository repository = new DepositProcedureRepository(_connection, _isProPlus, _managerId);

            Int32 offset = 0;
            // Page size; offset grows by this amount after each page.
            Int32 limit = 50;
            Int32 totalCount = 0;
            Int32 importedCount = 0;
            Int32 errorCount = 0;
            Int32 rowNumber = 0;
            String errorPrefix = null;
            // True when the source is created below, so finally disposes only a source this method
            // owns and never the caller's.
            Boolean isCommonCancellationTokerSource = cancellationTokenSource == null;
            // These two maps link each imported INN and case number to the row that imported it,
            // so later rows with the same key are rejected with a message citing the first row;
            // they are filled only after a row succeeds.
            Dictionary<String, Int32> importedInns = new Dictionary<String, Int32>();
            Dictionary<String, Int32> importedCaseNumbers = new Dictionary<String, Int32>();

            ReportProgress("Начало импорта данных из файла \"" + _filePath + "\"");
            try
            {
                if (cancellationTokenSource == null)
                {
                    cancellationTokenSource = new CancellationTokenSource();
                }
                // Открытие Excel-документа и получение с него данных


                PagedResult<ImportedDepositInfoRow> page = fileReader.ReadDepositRows(_filePath, offset, limit);
                // The first page's TotalCount is the total shown in every row prefix.
                totalCount = page.TotalCount;
                ReportProgress($"Количество строк для обработки \"{totalCount}\"");
                ReportProgress(Separator);

                // Ends when a read returns null or no rows, or once cancellation is requested.
                while (page != null && page.Data.Count > 0 && !cancellationTokenSource.IsCancellationRequested)
                {
                    for (Int32 i = 0; i < page.Data.Count && !cancellationTokenSource.IsCancellationRequested; i++)
                    {
                        // Absolute 1-based row number: on the second page (offset 50), i = 3 gives
                        // row 54.
                        rowNumber = offset + i + 1;
                        ImportedDepositInfoRow headerPageRow = page.Data[i];
                        errorPrefix = $"Строка {rowNumber} из {totalCount}:";
                        // Проверка валидности импортируемых строк
                        Boolean isValidImportedData = IsValidRow(headerPageRow, errorPrefix);
                        // Stays false unless every step succeeds; each failure was already
                        // reported by the helper that found it, so the else branch below only
                        // counts it.
                        Boolean isImportCompleted = false;

                        if (isValidImportedData)
                        {
                            KeyValuePair<Guid, InfoAboutDeposit>? procedure = FindProcedure(headerPageRow, repository, errorPrefix);

                            // The duplicate check comes after the lookup, so a duplicate row is
                            // still looked up in the database first.
                            if (procedure.HasValue && !IsDuplicate(headerPageRow, importedInns, importedCaseNumbers, errorPrefix))
                            {
                                if (_saveToDb)
                                {
                                    if (SaveDeposit(headerPageRow, repository, procedure.Value, errorPrefix))
                                    {
                                        isImportCompleted = true;
                                    }
                                }
                                else
                                {
                                    // Dry run: the row counts as imported and its keys are
                                    // recorded, so duplicate detection behaves as in a real
                                    // import.
                                    isImportCompleted = true;
                                }
                            }
                        }



                        if (isImportCompleted)
                        {
                            ReportProgress(errorPrefix + " данные успешно импортированы");

                            // Keys are recorded only when present, so a row identified by case
                            // number alone adds no INN entry.
                            if (!String.IsNullOrWhiteSpace(headerPageRow.DebtorINN))
                            {
                                importedInns.Add(headerPageRow.DebtorINN, rowNumber);
                            }
                            if (!String.IsNullOrWhiteSpace(headerPageRow.CaseNumber))
                            {
                                importedCaseNumbers.Add(headerPageRow.CaseNumber, rowNumber);
                            }

                            importedCount++;
                        }
                        else
                        {
                            errorCount++;
                        }
                    }

                    // Skips reading the next page once cancellation is requested.
                    if (cancellationTokenSource.IsCancellationRequested)
                        break;

                    offset += limit;
                    page = fileReader.ReadDepositRows(_filePath, offset, limit);
                }
            }
            catch (Exception ex)
            {
                // Any exception the helpers do not catch, for example from ReadDepositRows, ends
                // the import here and the remaining rows are neither processed nor counted.
                // errorPrefix names the last row reached and is null if the failure came before
                // the first row.
                _log.Error("Непредвиденная ошибка в ходе импорта депозитов из Excel документа.", ex);
                ReportError(errorPrefix + " Непредвиденная ошибка в ходе импорта депозитов из Excel документа.");
            }
            finally
            {
                // Runs after completion, cancellation or an exception, so the totals are always
                // printed.
                ReportProgress(Separator);

                if (!cancellationTokenSource.IsCancellationRequested)
                {
                    ReportProgress(string.Format("Импорт завершен"));

                }
                else
                {
                    ReportProgress(string.Format("Импорт отменён."));
                }

                ReportProgress("");
                ReportProgress("ИТОГИ ИМПОРТА:");
                // Only rows actually reached are counted, so rows skipped after cancellation or an
                // exception are left out.
                ReportProgress(String.Format(" Всего обработано строк: {0}", (importedCount + errorCount)));
                ReportProgress(string.Format(" Успешно импортировано: {0}", importedCount));
                ReportProgress(String.Format(" С ошибками: {0}", errorCount));

                if (isCommonCancellationTokerSource)
                    cancellationTokenSource.Dispose();
            }
        }

        /// <summary>
        /// Runs every check without stopping at the first failure, so one row reports all its
        /// problems. An INN, when present, stands in for both the debtor name and the case number;
        /// the procedure name is always required.
        /// </summary>
        Boolean IsValidRow(ImportedDepositInfoRow headerPageRow, String errorPrefix)
        {
            Boolean isValid = true;

            if (string.IsNullOrEmpty(headerPageRow.DebtorINN) && String.IsNullOrWhiteSpace(headerPageRow.DebtorFIO))
            {
                isValid = false;
                ReportMissingField(errorPrefix, "ФИО должника");
            }

            if (string.IsNullOrEmpty(headerPageRow.DebtorINN) && String.IsNullOrWhiteSpace(headerPageRow.CaseNumber))
            {
                isValid = false;
                ReportError(errorPrefix + ": ОШИБКА - отсутствует номер дела и ИНН, идентификация процедуры невозможна.");
            }

            if (String.IsNullOrWhiteSpace(headerPageRow.ProcedureTypeName))
            {
                isValid = false;
                ReportMissingField(errorPrefix, "Процедура");
            }


            // Format checks apply only to values that are present; presence was checked above.
            if (!string.IsNullOrEmpty(headerPageRow.CaseNumber) && !IsCorrectLawCaseNumber(headerPageRow.CaseNumber))
            {
                isValid = false;
                ReportError(errorPrefix + ": ОШИБКА - некорректный формат номера дела (ожидаемый формат: А12-12345/2026) в поле «Номер дела»");
            }
            // A whitespace-only INN passes the IsNullOrEmpty presence checks above but fails here,
            // because IsCorrectINN rejects it.
            if (!string.IsNullOrEmpty(headerPageRow.DebtorINN) && !IsCorrectINN(headerPageRow.DebtorINN))
            {
                isValid = false;
                ReportError(errorPrefix + ": ОШИБКА - некорректный формат ИНН (должен содержать 10 или 12 цифр) в поле «ИНН»");
            }

            // A non-empty raw cell whose parsed value is null could not be parsed, while an empty
            // cell is simply absent; the sum and date below follow the same rule.
            if (!string.IsNullOrEmpty(headerPageRow.PaymentToCourtRaw))
            {
                if (!headerPageRow.PaymentToCourt.HasValue)
                {
                    isValid = false;
                    ReportInvalidSum(errorPrefix, "Оплата в суд");
                }


            }
            if (!string.IsNullOrEmpty(headerPageRow.DepositSumRaw))
            {
                if (!headerPageRow.DepositSum.HasValue)
                {
                    isValid = false;
                    ReportInvalidSum(errorPrefix, "Сумма депозита");

                }

            }
            if (!string.IsNullOrEmpty(headerPageRow.DepositTransferFromCourtDateRaw))
            {
                if (!headerPageRow.DepositTransferFromCourtDate.HasValue)
                {
                    isValid = false;
                    ReportInvalidDate(errorPrefix, "Дата перевода депозита с суда", headerPageRow.DepositTransferFromCourtDateRaw);

                }

            }

            // Besides the identifying fields, at least one of the three deposit values must have
            // parsed, otherwise there is nothing to write.
            if (headerPageRow.PaymentToCourt == null)
            {
                if (headerPageRow.DepositSum == null)
                {
                    if (headerPageRow.DepositTransferFromCourtDate == null)
                    {
                        isValid = false;
                        ReportError(errorPrefix + " ОШИБКА -  отсутствуют данные для заполнения сведений о депозите.");
                    }
                }
            }

            return isValid;
        }
        /// <summary>
        /// Expects a letter А, any number of П, 2 or 3 digits, a hyphen, 1 to 7 digits, a slash and
        /// a 4-digit year; for example А12-12345/2026 matches.
        /// </summary>
        static Boolean IsCorrectLawCaseNumber(String caseNumber)
        {
            String pattern = "^АП*\\d{2,3}-\\d{1,7}\\/\\d{4}$";
            return Regex.IsMatch(caseNumber, pattern);
        }

        /// <summary>
        /// Accepts only 10 or 12 ASCII digits whose check digits match. Each check multiplies the
        /// leading digits by weights, sums them and takes the sum mod 11 mod 10, so a remainder of
        /// 10 becomes 0.
        /// </summary>
        static Boolean IsCorrectINN(string value)
        {
            String inn = value;
            Boolean isValid = false;
            
            // Проверка на null и пустую строку
            if (String.IsNullOrWhiteSpace(inn) || Regex.IsMatch(inn, "[^0-9]"))
            {
                return false;
            }
           
            // Проверка на длину
            if (inn.Length == 10 || inn.Length == 12)
            {
                // Метод GetControlSum считает контрольную сумму
                Func<Int32[], Int32> getControlSum = arr =>
                {
                    Int32 sum = default(Int32);
                    for (Int32 i = 0; i < arr.Length; i++)
                    {
                        // One weight per leading digit, so the weight array's length decides how
                        // many digits enter the sum; the digits-only rule above keeps Int32.Parse
                        // of each character from throwing.
                        sum += (arr[i] * Int32.Parse(inn[i].ToString()));
                    }

                    return sum % 11 % 10;
                };

                switch (inn.Length)
                {
                    case 10:
                        // 10 digits: digits 0 to 8 must give digit 9. Example 1234567894:
                        // 1·2+2·4+3·10+4·3+5·5+6·9+7·4+8·6+9·8 = 279, 279 mod 11 = 4, 4 mod 10 =
                        // 4, which equals the last digit, so it passes.
                        if (getControlSum.Invoke(new Int32[] { 2, 4, 10, 3, 5, 9, 4, 6, 8 }) == Int32.Parse(inn[9].ToString()))
                        { isValid = true; }
                        break;
                    case 12:
                        // 12 digits: the first sum over digits 0 to 9 must equal digit 10, and the
                        // second, over digits 0 to 10 including that check digit, must equal digit
                        // 11.
                        Int32 twoFirstSum = getControlSum.Invoke(new Int32[] { 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 }),
                            twoLastSum = getControlSum.Invoke(new Int32[] { 3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 });

                        if (twoFirstSum == Int32.Parse(inn[10].ToString()))
                        {
                            if (twoLastSum == Int32.Parse(inn[11].ToString()))
                            {
                                isValid = true;
                            }
                        }
                        break;
                }
            }

            return isValid;
        }
        void ReportMissingField(String prefix, String fieldName)
        {
            ReportError(prefix + " ОШИБКА - отсутствует обязательное поле «" + fieldName + "»");
        }



        void ReportInvalidSum(String prefix, String fieldName)
        {
            ReportError(prefix + " ОШИБКА - некорректный формат суммы в поле «" + fieldName + "»");
        }

        void ReportInvalidDate(String prefix, String fieldName, String value)
        {
            ReportError(prefix + ": ОШИБКА - некорректный формат даты (значение «" + value + "» не соответствует формату ДД.ММ.ГГГГ) в поле «" + fieldName + "»");
        }

        /// <summary>
        /// Returns the single procedure matching the row's INN, name, manager, procedure type and
        /// case number. Otherwise it reports why and returns null: a database error, no match or
        /// several matches. A null result makes Start count the row as an error.
        /// </summary>
        KeyValuePair<Guid, InfoAboutDeposit>? FindProcedure(ImportedDepositInfoRow headerPageRow, DepositProcedureRepository repository, String errorPrefix)
        {
            DebtorReportRow searchRow = CreateSearchRow(headerPageRow);

            List<KeyValuePair<Guid, InfoAboutDeposit>> procedures = null;

            try
            {
                procedures = repository.FindDepositProcedures(searchRow, null);
            }
            catch (Exception ex)
            {
                // The log entry carries the file path and row prefix, while the user sees only a
                // short message.
                _log.Error("Произошла ошибка при поиске процедур по данным из файла excel для импорта информации о депозитах. (Файл: " + _filePath + ", Строка: " + errorPrefix + ").", ex);
                ReportError(errorPrefix + " ОШИБКА - не удалось найти процедуры по данным из строки из-за ошибки при обращении к базе данных");
                return null;
            }


            if (procedures.Count == 1)
            {
                return procedures.First();
            }
            else if (procedures.Count == 0)
            {
                // The message treats zero matches as either an unknown procedure or one whose
                // deposit payment is already filled in.
                ReportError(errorPrefix + " ОШИБКА – данные о выплате с депозита уже указаны или процедура по ФИО «" + headerPageRow.DebtorFIO + "» не найдена в LORDATEC");
            }
            else
            {
                ReportError(errorPrefix + " ОШИБКА - по ИНН " + headerPageRow.DebtorINN + " найдено несколько процедур, требуется уточнение идентификатора");
            }

            return null;
        }

        DebtorReportRow CreateSearchRow(ImportedDepositInfoRow headerPageRow)
        {
            return new DebtorReportRow()
            {
                DebtorINN = headerPageRow.DebtorINN,
                DebtorName = headerPageRow.DebtorFIO,
                ManagerName = headerPageRow.ManagerFIO,
                ProcedureTypeName = headerPageRow.ProcedureTypeName,
                CaseNumber = headerPageRow.CaseNumber
            };
        }

        /// <summary>
        /// INN is checked before case number, and only the first hit is reported. The maps hold
        /// only rows already counted as imported in this run, so a row that failed earlier never
        /// blocks a later one.
        /// </summary>
        Boolean IsDuplicate(
               ImportedDepositInfoRow headerPageRow,
               Dictionary<String, Int32> inns,
               Dictionary<String, Int32> caseNumbers,
               String errorPrefix)
        {
            if (!String.IsNullOrEmpty(headerPageRow.DebtorINN) && inns.ContainsKey(headerPageRow.DebtorINN))
            {
                Int32 importedRow = inns[headerPageRow.DebtorINN];

                ReportError(String.Format("{0} ОШИБКА - обнаружен дубликат строки (процедура (ИНН {1}) уже импортирована в строке {2})",
                    errorPrefix, headerPageRow.DebtorINN, importedRow));
                return true;
            }
            else if (!String.IsNullOrEmpty(headerPageRow.CaseNumber) && caseNumbers.ContainsKey(headerPageRow.CaseNumber))
            {
                Int32 importedRow = caseNumbers[headerPageRow.CaseNumber];

                ReportError(String.Format("{0} ОШИБКА - обнаружен дубликат строки (процедура (№ {1}) уже импортирована в строке {2})",
                    errorPrefix, headerPageRow.CaseNumber, importedRow));
                return true;
            }

            return false;
        }



        /// <summary>
        /// Overwrites the deposit record returned by FindProcedure with the row's values and saves
        /// it under the procedure id. A missing payment to court or date keeps the stored value,
        /// while a missing deposit sum sets the received sum to 0. Returns false after logging and
        /// reporting a database error.
        /// </summary>
        Boolean SaveDeposit(ImportedDepositInfoRow headerPageRow,
            DepositProcedureRepository repository, KeyValuePair<Guid, InfoAboutDeposit> dataForUpdate, string errorPrefix)
        {


            Guid procedureId = dataForUpdate.Key;
            InfoAboutDeposit infoAboutDeposit = dataForUpdate.Value;

            // Set to true for every saved row, whatever the file holds.
            infoAboutDeposit.TransferInFavorOfAU = true;
            infoAboutDeposit.TransferredToDeposit = headerPageRow.PaymentToCourt.HasValue ? headerPageRow.PaymentToCourt.Value :
                infoAboutDeposit.TransferredToDeposit;
            infoAboutDeposit.ReceivedSum = headerPageRow.DepositSum.HasValue ? headerPageRow.DepositSum.Value : 0.00;
            infoAboutDeposit.ReciveDate = headerPageRow.DepositTransferFromCourtDate.HasValue ? headerPageRow.DepositTransferFromCourtDate.Value :
             infoAboutDeposit.ReciveDate;


            // Compares with TransferredToDeposit after the update above: paid 10000 with deposit
            // 10000 gives true, deposit 8000 gives false, no deposit sum gives false. Deposit
            // actions count as finished exactly when received.
            infoAboutDeposit.IsReceived = headerPageRow.DepositSum.HasValue ? headerPageRow.DepositSum.Value >= infoAboutDeposit.TransferredToDeposit : false;
            infoAboutDeposit.IsDepositActionsFinished = infoAboutDeposit.IsReceived;
            try
            {
                repository.SaveDepositInfo(infoAboutDeposit, procedureId, null);
                return true;
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка при сохранении данных депозитов по процедуре manproc_id='{procedureId}'", ex);
                ReportError(errorPrefix + " ОШИБКА - не удалось сохранить информацию о депозите по процедуре " + headerPageRow.DebtorFIO + " в базу данных.");
                return false;

            }
        }

        /// <summary>
        /// With no subscribers the message is dropped; handlers run synchronously on the thread
        /// running Start.
        /// </summary>
        void ReportProgress(String message)
        {
            if (ProgressMessage == null)
            {
                return;
            }
            ProgressMessage(message);
        }

        /// <summary>
        /// Same as ReportProgress, but for the error event.
        /// </summary>
        void ReportError(String message)
        {
            if (ProgressErrorMessage == null)
            {
                return;
            }
            ProgressErrorMessage(message);
        }
    }
}
