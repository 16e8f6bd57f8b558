namespace GARTARO.Data.CS.DebitorDebt.Model
{
    using Newtonsoft.Json;
    using System;


    /// <summary>
    /// Класс, хранящий информацию о погашении дебиторской задолженности.
    /// </summary>
    public class RepaynmentInfo
    {
        /// <summary>
        /// Получить или установить сумму погашения.
        /// </summary>
        [JsonProperty("sum")]
        public double Sum { get; set; }

        /// <summary>
        /// Получить или установить дату проведения погашеня.
        /// </summary>
        [JsonProperty("date")]
        [JsonConverter(typeof(JsonConvertorAddition.DateConverter))]
        public DateTime? Date 
        { 
            // The getter drops the time of day, so a value set with a time reads back as midnight
            // of that date.
            get => _date?.Date; 
            set => _date = value; 
        }

        /// <summary>
        /// The backing field keeps the full value; only the property is serialized.
        /// </summary>
        [JsonIgnore]
        private DateTime? _date;

        /// <summary>
        /// Получить или установить идентификатор операции дохода.
        /// </summary>
        [JsonProperty("idIncome")]
        public Guid? IdIncome { get; set; }
    }
}
