/*
 * Holds one insurance policy for a data-entry form and for JSON storage; only Name, Number,
 * StartDate and EndDate are serialized, while the validation flags and text proxies are marked
 * JsonIgnore. The form edits dates through the ValidStartDate and ValidEndDate strings, which keep
 * the raw typed text and parse it into the DateTime properties. Binding queries the IDataErrorInfo
 * indexer per property, and that query sets the Is*Valid flags that IsFormValid combines. ToString
 * numbers the policy by its position in CommonInsurance.InsurancesList, so that list must be set
 * before it is called.
 */
using System;
using System.ComponentModel;
using Newtonsoft.Json;
using OBVEVO.Common;

namespace GARTARO.Data.CS.Managers.Insurance.Models
{
    /// <summary>
    /// Класс страхового полиса 
    /// </summary>
    public class DataInsurance : INotifyPropertyChanged, IDataErrorInfo
    {
        private string name;
        private string number;
        private DateTime startDate;
        private DateTime endDate;
        /// <summary>
        /// Setters store an exact match of this empty input mask as "", so a date field the user
        /// never filled counts as empty and skips date validation.
        /// </summary>
        private const string MaskDateEmpty = "__.__.____";

        /// <summary>
        /// Валидация страхования
        /// </summary>
        private bool isNameValid;

        private bool isNumberValid;
        private bool isStartDateValid;
        private bool isEndDateValid;

        /// <summary>
        /// Введённое значение для свойства ValidStartDate, пустая маска "__.__.____" хранится как пустая строка
        /// </summary>
        private string validStartDateString;

        /// <summary>
        /// Введённое значение для свойства ValidEndDate, пустая маска "__.__.____" хранится как пустая строка
        /// </summary>
        private string validEndDateString;

        /// <summary>
        /// Событие изменения св-в для привязки интерфейса
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Наименование страховой
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Номер полиса
        /// </summary>
        public string Number
        {
            get { return number; }
            set { number = value; }
        }

        /// <summary>
        /// Дата начала действия страхового полиса
        /// </summary>
        public DateTime StartDate
        {
            get { return startDate; }
            set { startDate = value; }
        }

        /// <summary>
        /// Дата окончания действия страхового полиса
        /// </summary>
        public DateTime EndDate
        {
            get { return endDate; }
            set { endDate = value; }
        }

        /// <summary>
        /// Переопределяет метод ToString объекта DataInsurance
        /// </summary>
        /// <returns>Возвращает строку, описывающую страховой полис</returns>
        public override string ToString()
        {
            // The match is by reference, so two policies with equal fields still get their own
            // numbers. FindIndex is zero-based, so +1 makes the number 1-based, and a policy not
            // in the list gets 0.
            int index = CommonInsurance.InsurancesList.FindIndex(AnotherRefferenceEqual) + 1;
            // If either date is unset, the short form is used, e.g. "2. 123 c Name", without the
            // validity period.
            if (StartDate == DateTime.MinValue || EndDate == DateTime.MinValue)
            {
                return string.Format("{2}. {0} c {1}", Number, Name, index);
            }
            return string.Format("{4}. {0} c {1}, срок\u00A0действия с\u00A0{2} по\u00A0{3}", Number, Name,
                                 StartDate.ToString("dd.MM.yyyy"), EndDate.ToString("dd.MM.yyyy"), index);
        }

        /// <summary>
        /// Dates start valid so an empty form shows no date error. The name and number flags stay
        /// false, so IsFormValid is false until the indexer has checked those fields.
        /// </summary>
        public DataInsurance()
        {
            IsStartDateValid = true;
            IsEndDateValid = true;
        }

        /// <summary>
        /// Общая валидация страхового поиса
        /// </summary>

        [JsonIgnore]
        public bool IsFormValid
        {
            // It only reads the flags written by the indexer and validates nothing itself, so it
            // reflects the fields binding has already queried.
            get { return IsNameValid && IsNumberValid && IsStartDateValid && IsEndDateValid; }
        }

        /// <summary>
        /// Валидация наименования страховой при публикации
        /// </summary>
        [JsonIgnore]
        public bool IsNameValid
        {
            get { return isNameValid; }
            set { isNameValid = value; }
        }

        /// <summary>
        /// Валидация номера полиса при публикации
        /// </summary>
        [JsonIgnore]
        public bool IsNumberValid
        {
            get { return isNumberValid; }
            set { isNumberValid = value; }
        }

        /// <summary>
        /// Валидация даты начала действия полиса при публикации
        /// </summary>
        [JsonIgnore]
        public bool IsStartDateValid
        {
            get { return isStartDateValid; }
            set
            {
                isStartDateValid = value;
                OnPropertyChanged("IsStartDateValid");
            }
        }

        /// <summary>
        /// Валидация даты окончания действия полиса при публикации
        /// </summary>
        [JsonIgnore]
        public bool IsEndDateValid
        {
            get { return isEndDateValid; }
            set
            {
                isEndDateValid = value;
                OnPropertyChanged("IsEndDateValid");
            }
        }

        [JsonIgnore]
        public string ValidName
        {
            get { return Name; }
            set { Name = value; }
        }

        [JsonIgnore]
        public string ValidNumber
        {
            get { return Number; }
            set { Number = value; }
        }

        [JsonIgnore]
        public string ValidStartDate
        {
            get
            {
                // While the date is unset, the raw typed text is returned so bad input stays
                // visible in the field. Otherwise the date is shown in the current culture's short
                // date format.
                if (StartDate == DateTime.MinValue)
                {
                    return validStartDateString;
                }
                return StartDate.ToString("d");
            }
            set
            {
                validStartDateString = value == MaskDateEmpty ? "" : value;
                // IsDateValid treats a MinValue result here as a bad date format.
                StartDate = StringUtils.GetDateFromString(value);
                // The other date is announced so binding re-queries its validation: the
                // start-before-end check depends on both dates, and the other field's error must
                // update too.
                OnPropertyChanged("ValidEndDate");
            }
        }

        [JsonIgnore]
        public string ValidEndDate
        {
            get
            {
                if (EndDate == DateTime.MinValue)
                {
                    return validEndDateString;
                }
                return EndDate.ToString("d");
            }
            set
            {
                validEndDateString = value == MaskDateEmpty ? "" : value;
                EndDate = StringUtils.GetDateFromString(value);
                // The start date is announced for the same reason the start setter announces the
                // end date.
                OnPropertyChanged("ValidStartDate");
            }
        }

        [JsonIgnore]
        public string Error
        {
            // There is no object-level error; errors are reported only per property through the
            // indexer.
            get { return string.Empty; }
        }


        [JsonIgnore]
        public string this[string columnName]
        {
            get
            {
                var error = string.Empty;
                switch (columnName)
                {
                    case "ValidStartDate":
                        // An empty field is valid. A policy loaded from JSON has a null raw
                        // string, so its dates pass until the user types into them.
                        if (!string.IsNullOrEmpty(validStartDateString))
                            IsStartDateValid = IsDateValid(StartDate, out error);
                        else
                            IsStartDateValid = true;
                        break;
                    case "ValidEndDate":
                        if (!string.IsNullOrEmpty(validEndDateString))
                            IsEndDateValid = IsDateValid(EndDate, out error);
                        else
                            IsEndDateValid = true;
                        break;
                    case "ValidName":
                        // The flag is set as a side effect of the error query, so IsFormValid
                        // depends on binding having asked for this column.
                        IsNameValid = IsValid(Name, out error);
                        break;
                    case "ValidNumber":
                        IsNumberValid = IsValid(Number, out error);
                        break;
                }
                // Returns the message from the checked case, or "" for any other column name.
                return error;
            }
        }

        /// <summary>
        /// Вызывает событие изменения св-ва интерфейса 
        /// </summary>
        /// <param name="propertyName">Название изменяемого св-ва</param>
        private void OnPropertyChanged(string propertyName = "")
        {
            var handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }

        private bool IsValid(string value, out string error)
        {
            error = string.Empty;
            // Whitespace-only text counts as empty, e.g. "  " fails.
            bool result = !string.IsNullOrWhiteSpace(value);
            if (!result) error = "Не может быть пустым";
            return result;
        }


        private bool IsDateValid(DateTime date, out string error)
        {
            error = string.Empty;
            bool result = true;

            // The date passed in is StartDate or EndDate itself, so when it is MinValue the range
            // check below cannot also fire, and the format message stands.
            if (date == DateTime.MinValue)
            {
                result = false;
                error = "Неверный формат даты! Пример: 28.01.2015";
            }

            if (StartDate != DateTime.MinValue && EndDate != DateTime.MinValue)
            {
                // Equal dates fail too. Example: start 10.02.2015 and end 01.02.2015 give false
                // with the ordering message, whichever date field is queried.
                if (StartDate >= EndDate)
                {
                    result = false;
                    error = "Дата начала страховки должна быть меньше даты окончания страховки";
                }
            }
            
            return result;
        }




        /// <summary>
        /// Сравнивает объекты по ссылке в памяти
        /// </summary>
        /// <param name="i">Сравниваемый полис</param>
        /// <returns>Возвращает true, если объекты ссылаются на один и тот же объект в памяти</returns>
        private bool AnotherRefferenceEqual(DataInsurance i)
        {
            return ReferenceEquals(i, this);
        }
    }
}
