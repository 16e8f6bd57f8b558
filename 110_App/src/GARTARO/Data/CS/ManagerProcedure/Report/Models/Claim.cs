namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Претензия.
    /// </summary>
    public class Претензия
    {
        /// <summary>
        /// Отправлена.
        /// </summary>
        public bool Отправлена { get; set; }

        /// <summary>
        /// Ответ получен.
        /// </summary>
        public bool Ответ_получен { get; set; }

        /// <summary>
        /// Дата отправки.
        /// </summary>
        public System.DateTime? Дата_отправки { get; set; }

        /// <summary>
        /// Дата получения ответа.
        /// </summary>
        public System.DateTime? Дата_получения_ответа { get; set; }

        /// <summary>
        /// Подтвержденная сумма
        /// </summary>
        public double Подтвержденная_сумма { get; set; }
        
        /// <summary>
        /// Примечания.
        /// </summary>
        public string Примечания { get; set; }
    }
}
