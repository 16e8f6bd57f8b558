/*
 * Turns clipboard text into AccountRecord items for the base class's ReadAll. Contains decides
 * whether there is any text at all. SplitLines breaks it into rows of fields, and ContainsAll must
 * accept every row before any record is produced. IsHeaderRow then skips heading rows and ReadItem
 * maps the rest. ShowHelp and ShowExample show the format text when rows are rejected or the text
 * is blank.
 */
namespace Persistence
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using App.Reports;
    using App.Resources;

    /// <summary>
    /// Менеджер проверяющий строки выгруженные из листа с данными для открытия счетов
    /// </summary>
    public sealed class AccountImporter : RowImporterBase<AccountRecord>
    {
        /// <inheritdoc/>
        public override bool ContainsAll(string[] fields)
        {
            // With six header columns, each accepted row has at least six fields, which ReadItem's
            // indexes 0 to 5 rely on; the first two fields, mapped to the bank name and to a, must
            // also be non-blank.
            if (fields.Length < headerColumns.Length)
            {
                return false;
            }

            if (string.IsNullOrWhiteSpace(fields[0]))
            {
                return false;
            }

            if (string.IsNullOrWhiteSpace(fields[1]))
            {
                return false;
            }

            return true;
        }

        /// <inheritdoc/>
        public override AccountRecord ReadItem(string[] fields)
        {
            var record = new AccountRecord();
            record.e = new OBVEVO.Domain.Bank.BankInfo();
            record.e.Name = fields[0];
            record.a = fields[1];
            record.b = fields[2];
            record.C = fields[3];
            record.B = fields[4];
            record.amed = fields[5];
            record.D = StringTable.LocalText511();
            record.LineNumber = CurrentLine;

            return record;
        }

        /// <inheritdoc/>
        public override bool Contains(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return false;
            }

            return true;
        }

        protected override IEnumerable<string[]> SplitLines(string text)
        {
            // Rows split on one separator with empty rows dropped, and each row splits on another
            // into at most six fields. Extra separators stay inside the sixth field, while a row
            // with four separators yields five fields, which ContainsAll rejects.
            return text.Split(new[] { StringTable.CachedString745() }, StringSplitOptions.RemoveEmptyEntries).Select(line => line.Split(new[] { StringTable.CachedString785() }, 6, StringSplitOptions.None));
        }

        protected override void ShowHelp()
        {
            System.Windows.MessageBox.Show(StringTable.CwM() + Environment.NewLine
                + StringTable.Cwm() + Environment.NewLine
                + Environment.NewLine
                + StringTable.CwN() + Environment.NewLine
                + Environment.NewLine
                + note + Environment.NewLine
                + Environment.NewLine + Environment.NewLine + Environment.NewLine);
        }

        protected override void ShowExample()
        {
            System.Windows.MessageBox.Show(StringTable.Cwn() + Environment.NewLine
                + StringTable.Cwm() + Environment.NewLine
                + Environment.NewLine + StringTable.CwN() + Environment.NewLine
                + Environment.NewLine + note + Environment.NewLine
                + Environment.NewLine + Environment.NewLine + Environment.NewLine);
        }

        /// <inheritdoc/>
        protected override bool IsHeaderRow(string[] fields)
        {
            // A match on either of the first two columns, trimmed and compared case-insensitively,
            // marks a header; ContainsAll has already run on header rows, so a header also needs
            // six fields.
            if (fields[0].Trim().ToLower() == headerColumns[0].ToLower())
            {
                return true;
            }

            if (fields[1].Trim().ToLower() == headerColumns[1].ToLower())
            {
                return true;
            }

            return false;
        }
        
        /// <summary>
        /// Примечание.
        /// </summary>
        private readonly string note = StringTable.CwO() + Environment.NewLine
            + StringTable.Cwo() + Environment.NewLine
            + StringTable.CwP() + Environment.NewLine
            + StringTable.Cwp() + Environment.NewLine
            + StringTable.CwQ() + Environment.NewLine
            + StringTable.Cwq();

        /// <summary>
        /// Заголовок таблицы импортируемых банковских счетов.
        /// </summary>
        private readonly string[] headerColumns = new[] { StringTable.CeU(), StringTable.CwR(), StringTable.Cwr(), StringTable.CwS(), StringTable.CeV(), StringTable.Cws() };
    }
}
