/*
 * Describes one contract with a title, number, start date and end date, editable through bindable
 * text properties. Date text is stored raw and parsed into DateTime fields. The IDataErrorInfo
 * indexer runs the checks, records the validity flags behind IsComplete, and raises
 * PropertyChanged for the date flags. ToString reads ContractStore's shared list to number the
 * entry, so that list must be loaded first.
 */
namespace App.Mail.Tracking {
    using System;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using AmaCore;
    using App.Dialogs2;
    using App.Resources;
    using Newtonsoft.Json;

    public class ContractEntry : INotifyPropertyChanged, IDataErrorInfo {
        private string title;
        private string number;
        private DateTime start;
        private DateTime end;
        /// <summary>
        /// Input-mask text that stands for an empty date. The date setters store it as empty text.
        /// </summary>
        private const string __dateEmthyPattern = "__.__.____";
        private bool isTitleValid = false;
        private bool isNumberValid = false;
        private bool isStartValid = false;
        private bool isEndValid = false;
        /// <summary>
        /// Raw text as typed. StartDateText returns it while the parsed date is MinValue, and
        /// validation treats empty text as valid.
        /// </summary>
        private string startText; ///< Поле с датой начала действия

        private string endText; ///< Поле с датой конца действия

        public string GetTitle() {
            return this.title;
        }

        public void SetTitle(string value) {
            this.title = value;
        }

        public string GetNumber() {
            return this.number;
        }

        public void SetNumber(string value) {
            this.number = value;
        }

        public DateTime GetStart() {
            return this.start;
        }

        public void SetStart(DateTime value) {
            this.start = value;
        }

        public DateTime GetEnd() {
            return this.end;
        }

        public void SetEnd(DateTime value) {
            this.end = value;
        }

        public override string ToString() {
            // 1-based position found by reference in the shared list. An entry not in the list
            // gets 0, because FindIndex returns -1.
            int position = ContractStore.GetContracts().FindIndex(this.IsSame) + 1;
            // If either date is unset, the short format is used, with number, title and position
            // only.
            if (this.GetStart() == DateTime.MinValue || this.GetEnd() == DateTime.MinValue) {
                return string.Format(StringTable.ContractShortFormat(), this.GetNumber(), this.GetTitle(), position);
            }

            return string.Format(StringTable.ContractFullFormat(), this.GetNumber(), this.GetTitle(), this.GetStart().ToString(StringTable.DisplayDateFormat()), this.GetEnd().ToString(StringTable.DisplayDateFormat()), position);
        }

        /// <summary>
        /// Dates start valid and title and number start invalid, so a new entry is incomplete until
        /// the indexer has validated both text fields.
        /// </summary>
        public ContractEntry() {
            this.IsStartValid = true;
            this.IsEndValid = true;
        }

        [JsonIgnore]
        public bool IsComplete {
            // Reflects only the flags left by the most recent indexer calls; it does not
            // revalidate.
            get => this.IsTitleValid && this.IsNumberValid && this.IsStartValid && this.IsEndValid;
        }

        [JsonIgnore]
        public bool IsTitleValid {
            get => this.isTitleValid;
            set => this.isTitleValid = value;
        }

        [JsonIgnore]
        public bool IsNumberValid {
            get => this.isNumberValid;
            set => this.isNumberValid = value;
        }

        [JsonIgnore]
        public bool IsStartValid {
            get => this.isStartValid;

            set {
                this.isStartValid = value;
                this.OnPropertyChanged(StringTable.IsStartValidKey());
            }
        }

        [JsonIgnore]
        public bool IsEndValid {
            get => this.isEndValid;

            set {
                this.isEndValid = value;
                this.OnPropertyChanged(StringTable.IsEndValidKey());
            }
        }

        [JsonIgnore]
        public string Title {
            get => this.GetTitle();
            set => this.SetTitle(value);
        }

        [JsonIgnore]
        public string Number {
            get => this.GetNumber();
            set => this.SetNumber(value);
        }

        [JsonIgnore]
        public string StartDateText {
            get {
                if (this.GetStart() == System.DateTime.MinValue) {
                    return this.startText;
                }

                return this.GetStart().ToString(StringTable.InputDateFormat());
            }

            // The mask text is stored as empty, while the original value is still passed to
            // ParseExactDate. The PropertyChanged notification then lets bindings re-query the
            // indexer.
            set {
                this.startText = value == __dateEmthyPattern ? StringTable.EmptyText() : value;
                this.SetStart(TextUtils.ParseExactDate(value));
                this.OnPropertyChanged(StringTable.StartDateKey());
            }
        }

        [JsonIgnore]
        public string EndDateText {
            get {
                if (this.GetEnd() == System.DateTime.MinValue) {
                    return this.endText;
                }

                return this.GetEnd().ToString(StringTable.InputDateFormat());
            }

            set {
                this.endText = value == __dateEmthyPattern ? StringTable.EmptyText() : value;
                this.SetEnd(TextUtils.ParseExactDate(value));
                this.OnPropertyChanged(StringTable.EndDateKey());
            }
        }

        [JsonIgnore]
        public string Error {
            get => string.Empty;
        }

        [IndexerName("F")]
        [JsonIgnore]
        public string this[string columnName] {
            get {
                string error = string.Empty;

                // Asking about the end date revalidates the start date, and asking about the start
                // date revalidates the end date. A change to one date therefore refreshes the
                // other's flag, and the returned error belongs to the other field. Empty raw text
                // counts as valid.
                if (columnName == StringTable.EndDateKey()) {
                    this.IsStartValid = string.IsNullOrEmpty(this.startText) || this.ValidateDate(this.GetStart(), out error);
                } else if (columnName == StringTable.StartDateKey()) {
                    this.IsEndValid = string.IsNullOrEmpty(this.endText) || this.ValidateDate(this.GetEnd(), out error);
                } else if (columnName == StringTable.TitleKey()) {
                    this.IsTitleValid = this.ValidateText(this.GetTitle(), out error);
                } else if (columnName == StringTable.NumberKey()) {
                    this.IsNumberValid = this.ValidateText(this.GetNumber(), out error);
                }

                return error;
            }
        }

        private bool ValidateText(string text, out string error) {
            error = string.Empty;
            bool isValid = !string.IsNullOrWhiteSpace(text);
            if (!isValid) {
                error = StringTable.RequiredFieldError();
            }

            return isValid;
        }

        /// <summary>
        /// MinValue gives the required-date error. When both dates are set and Start &gt;= End, the
        /// order error overrides it: a start of 10.05 and an end of 01.05 fail, and equal dates
        /// fail too.
        /// </summary>
        private bool ValidateDate(DateTime date, out string error) {
            error = string.Empty;
            bool isValid = true;

            if (date == System.DateTime.MinValue) {
                isValid = false;
                error = StringTable.DateRequiredError();
            }

            if (this.GetStart() != System.DateTime.MinValue && this.GetEnd() != System.DateTime.MinValue && this.GetStart() >= this.GetEnd()) {
                isValid = false;
                error = StringTable.DateOrderError();
            }

            return isValid;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName = "") {
            if (this.PropertyChanged != null) {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// /Функция сравнения двух объектов
        /// </summary>
        /// <param name="other">Второй соглашение</param>
        private bool IsSame(ContractEntry other) {
            // Reference comparison, so ToString finds this exact instance even when another entry
            // has equal values.
            return (object)other == (object)this;
        }
    }
}
