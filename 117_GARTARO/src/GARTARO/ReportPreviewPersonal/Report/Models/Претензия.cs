using Newtonsoft.Json;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Претензия
    /// </summary>
    public class Претензия
    {
        /// <summary>
        /// Претензия_отправлена
        /// </summary>
        public bool Отправлена { get => _Отправлена; set => _Отправлена = value; } private bool _Отправлена { get; set; }

        /// <summary>
        /// Ответ_на_претензию_получен
        /// </summary>
        public bool Ответ_получен { get => _Ответ_получен; set => _Ответ_получен = value; } private bool _Ответ_получен { get; set; }


        /// <summary>
        /// Дата_отправки_претензии
        /// </summary>
        public DateTime? Дата_отправки { get => _Дата_отправки; set => _Дата_отправки = value; } private DateTime? _Дата_отправки { get; set; }

        /// <summary>
        /// Дата_получения_ответа_на_претензию
        /// </summary>
        public DateTime? Дата_получения_ответа { get => _Дата_получения_ответа; set => _Дата_получения_ответа = value; } private DateTime? _Дата_получения_ответа { get; set; }

        /// <summary>
        /// Подтвержденная_на_дату_собрания_кредиторов_сумма_задолженности_должника_по_обязательным_платежам
        /// </summary>
        public double Подтвержденная_сумма { get => _Подтвержденная_сумма; set => _Подтвержденная_сумма = value; } private double _Подтвержденная_сумма { get; set; }

        /// <summary>
        /// Примечания
        /// </summary>
        public string Примечания { get => _Примечания; set => _Примечания = value; } private string _Примечания { get; set; }
    }
}
