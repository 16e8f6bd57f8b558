/*
 * Holds one record of four values as mutable properties over private fields: a type, a taken
 * measure, a date and a result. There is no validation and no derived state.
 */
using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Мера
    {
        private string measureType;
        private string takenMeasure;
        private System.Nullable<DateTime> measureDate;
        private string result;
        public string Вид_меры
        {
            get => measureType;
            set => measureType = value;
        }
        public string Принятая_мера
        {
            get => takenMeasure;
            set => takenMeasure = value;
        }
        /// <summary>
        /// The date is Nullable&lt;DateTime&gt;, so it stays null until assigned. Readers must
        /// check HasValue before using Value.
        /// </summary>
        public System.Nullable<DateTime> Дата_принятой_меры
        {
            get => measureDate;
            set => measureDate = value;
        }
        public string Результат
        {
            get => result;
            set => result = value;
        }
    }
}
