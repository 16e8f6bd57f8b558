namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Расход.
    /// </summary>
    public class Расход
    {
        /// <summary>
        /// Номер.
        /// </summary>
        public int Номер { get; set; }

        /// <summary>
        /// Вид расхода.
        /// </summary>
        public string Вид_расхода { get; set; }

        /// <summary>
        /// Цель расхода.
        /// </summary>
        public string Цель_расхода { get; set; }

        /// <summary>
        /// Сумма расхода.
        /// </summary>
        public string Сумма { get; set; }

        /// <summary>
        /// Дата расхода.
        /// </summary>
        public string Дата_расхода { get; set; }

        /// <summary>
        /// Дата и номер протокола.
        /// </summary>
        public string Дата_и_номер_протокола { get; set; }
    }

    /// <summary>
    /// Расходы на процедуру.
    /// </summary>
    public class РасходыНаПроцедуру
    {
        /// <summary>
        /// Список расходов.
        /// </summary>
        public Расход[] Расходы { get; set; }

        /// <summary>
        /// Итоговая сумма.
        /// </summary>

        public string Итого { get; set; }
    }
}
