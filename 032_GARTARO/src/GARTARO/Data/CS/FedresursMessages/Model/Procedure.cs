using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Информация по процедуре
    /// </summary>
    public class Procedure
    {
        /// <summary>
        /// Заполняется кодом из словаря "Виды процедур банкротства" (обязательно к заполнению)
        /// </summary>
        [JsonProperty("procedureType")]
        public string ProcedureType { get; set; }
    }
}
