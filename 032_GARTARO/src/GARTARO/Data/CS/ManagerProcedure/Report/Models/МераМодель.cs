/*
 * Holds the same four values as Мера, in fields of the same names, but exposes them under property
 * names without underscores. Nothing here converts between the two classes.
 */
using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class МераМодель
    {
        private string measureType;
        private string takenMeasure;
        private System.Nullable<DateTime> measureDate;
        private string result;
        public string ВидМеры
        {
            get => measureType;
            set => measureType = value;
        }
        public string ПринятаяМера
        {
            get => takenMeasure;
            set => takenMeasure = value;
        }
        /// <summary>
        /// As in Мера, a new instance reports null here. Reading .Value while it is null throws
        /// InvalidOperationException.
        /// </summary>
        public System.Nullable<DateTime> ДатаПринятойМеры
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
