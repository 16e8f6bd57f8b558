/*
 * Turns clipboard text copied from a spreadsheet into ImportedDebtorAccount objects by overriding
 * the hooks of BaseClipboardParser. Each text line becomes one row, and each row is split on tabs
 * into six cells in a fixed column order. The overrides reject empty input and short rows, detect
 * a header row, and show the user the expected column layout when the data cannot be used.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using GARTARO.Data.CS.ImportBankAccount.Base;
using GARTARO.Data.CS.ImportBankAccount.Model.Serialization;

namespace GARTARO.Data.CS.ImportBankAccount
{
    public sealed class ImportAccountsFromBufferExcel : BaseClipboardParser<ImportedDebtorAccount>
    {
        /// <summary>
        /// Cell indexes follow _columnHeaders. Dates and status stay as raw text for later
        /// validation. Purpose is always "0", and LineNumber comes from the base parser's current
        /// row index.
        /// </summary>
        public override ImportedDebtorAccount ImportToModel(string[] rowDataArray)
        {
            ImportedDebtorAccount importedDebtorAccount = new ImportedDebtorAccount();
            importedDebtorAccount.MainBank = new OBVEVO.Domain.Bank.BankInfo();
            importedDebtorAccount.MainBank.Name = rowDataArray[0];
            importedDebtorAccount.BankAccountNumber = rowDataArray[1];
            importedDebtorAccount.BankAccountDateOpen = rowDataArray[2];
            importedDebtorAccount.BankAccountDateClose = rowDataArray[3];
            importedDebtorAccount.BankAccountType = rowDataArray[4];
            importedDebtorAccount.BankAccountStatus = rowDataArray[5];
            importedDebtorAccount.BankAccountPurpose = "0";
            importedDebtorAccount.LineNumber = _currentRowIndex;
            return importedDebtorAccount;
        }

        public override bool Validate(string data)
        {
            if (string.IsNullOrWhiteSpace(data))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// The tab split is capped at six cells, so a row needs exactly six. Empty trailing columns
        /// must still be separated by tabs. Bank name and account number must not be blank.
        /// </summary>
        public override bool Validate(string[] dataArray)
        {
            if (dataArray.Length < _columnHeaders.Length)
            {
                return false;
            }

            if (string.IsNullOrWhiteSpace(dataArray[0]))
            {
                return false;
            }

            if (string.IsNullOrWhiteSpace(dataArray[1]))
            {
                return false;
            }

            return true;
        }

        protected override IEnumerable<string[]> ParseDataToRowsArray(string data)
        {
            // Rows split only on CRLF, so text separated by lone LF stays a single row. Because of
            // the cap of six, extra tabs remain inside the status cell: "B\t1\t\t\tT\tS\tX" gives
            // a sixth cell of "S\tX".
            return data.Split(new[] { "\r\n" }, System.StringSplitOptions.RemoveEmptyEntries).Select(g => g.Split(new[] { "\t" }, 6, System.StringSplitOptions.None));
        }

        /// <summary>
        /// Shown for rows that fail the cell check. The other message covers an empty clipboard,
        /// and both list the expected columns.
        /// </summary>
        protected override void ShowMessageNotValidateArray()
        {
            MessageBox.Show("Недостаточное количество данных." + System.Environment.NewLine + "Пожалуйста, скопируйте в буфер обмена данные для импорта и повторите попытку." + System.Environment.NewLine + System.Environment.NewLine + "Для импорта банковских счетов в таблице должны быть колонки (именно в таком порядке!):" + System.Environment.NewLine + System.Environment.NewLine + _columnsDescription + System.Environment.NewLine + System.Environment.NewLine + System.Environment.NewLine + System.Environment.NewLine);
        }

        protected override void ShowMessageNotValidateString()
        {
            MessageBox.Show("Буфер обмена не содержит каких-либо данных." + System.Environment.NewLine + "Пожалуйста, скопируйте в буфер обмена данные для импорта и повторите попытку." + System.Environment.NewLine + System.Environment.NewLine + "Для импорта банковских счетов в таблице должны быть колонки (именно в таком порядке!):" + System.Environment.NewLine + System.Environment.NewLine + _columnsDescription + System.Environment.NewLine + System.Environment.NewLine + System.Environment.NewLine + System.Environment.NewLine);
        }

        /// <summary>
        /// Data cells are trimmed and both sides are lowercased. A row counts as a header if either
        /// its first or its second cell matches.
        /// </summary>
        protected override bool CheckIsHeader(string[] dataRow)
        {
            if (dataRow[0].Trim().ToLower() == this._columnHeaders[0].ToLower())
            {
                return true;
            }
            if (dataRow[1].Trim().ToLower() == this._columnHeaders[1].ToLower())
            {
                return true;
            }
            return false;
        }

        private readonly string _columnsDescription = "1) Наименование банка (обязательное поле) - в текстовом формате;" + System.Environment.NewLine + "2) Номер счета (обязательное поле) - в числовом формате;" + System.Environment.NewLine + "3) Дата открытия - в формате \"ДД-ММ-ГГГГ\";" + System.Environment.NewLine + "4) Дата закрытия - в формате \"ДД-ММ-ГГГГ\";" + System.Environment.NewLine + "5) Вид счета - в текстовом формате;" + System.Environment.NewLine + "6) Состояние счета - в текстовом формате;";
        /// <summary>
        /// The order must match the indexes used in ImportToModel. Its length of six sets the
        /// minimum cell count.
        /// </summary>
        private readonly string[] _columnHeaders = new string[] { "Наименование банка", "Номер счета (вклада)", "Дата открытия", "Дата закрытия", "Вид счета", "Состояние счета" };
    }
}
