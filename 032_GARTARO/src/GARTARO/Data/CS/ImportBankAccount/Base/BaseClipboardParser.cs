using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ImportBankAccount.Base
{
    /// <summary>
    /// Turns text pasted from a spreadsheet into models: the text is checked, cut into rows of cells,
    /// header rows are skipped, and each row that passes its check becomes a model numbered by its line.
    /// </summary>
    public abstract class BaseClipboardParser<T> where T : class
    {
        /// <summary>The line of the pasted text (from 1) that the row being turned into a model came from.</summary>
        protected int _currentRowIndex;

        public abstract T ImportToModel(string[] rowDataArray);

        public abstract bool Validate(string data);

        public abstract bool Validate(string[] dataArray);

        protected abstract IEnumerable<string[]> ParseDataToRowsArray(string data);

        protected abstract void ShowMessageNotValidateArray();

        protected abstract void ShowMessageNotValidateString();

        protected abstract bool CheckIsHeader(string[] dataRow);

        /// <summary>The models of the text on the clipboard.</summary>
        public IEnumerable<T> ImportFromBuffer()
        {
            return Import(System.Windows.Forms.Clipboard.ContainsText() ? System.Windows.Forms.Clipboard.GetText() : string.Empty);
        }

        /// <summary>
        /// The models of the text; rows that fail their check are skipped. When the text is empty, or no row
        /// gives a model, the user is told what the text must hold and nothing is returned.
        /// </summary>
        public IEnumerable<T> Import(string data)
        {
            var models = new List<T>();
            if (!Validate(data))
            {
                ShowMessageNotValidateString();
                return models;
            }
            _currentRowIndex = 0;
            foreach (string[] row in ParseDataToRowsArray(data).ToList())
            {
                _currentRowIndex++;
                if (!Validate(row) || CheckIsHeader(row))
                {
                    continue;
                }
                models.Add(ImportToModel(row));
            }
            if (models.Count == 0)
            {
                ShowMessageNotValidateArray();
            }
            return models;
        }
    }
}
