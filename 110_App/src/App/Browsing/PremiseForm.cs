/*
 * Extends PremiseInfo with a single Formulation string, kept in a private field and serialized by
 * Json.NET under the JSON key "formulation".
 */
using Newtonsoft.Json;
using OBVEVO.Domain.RegistryBuilding.Premise;

namespace App.Browsing
{
    /// <summary>
    /// Описывает помещение
    /// </summary>
    public class PremiseForm : PremiseInfo
    {
        private string _formulation;

        /// <summary>
        /// Формулировка
        /// </summary>
        [JsonProperty(PropertyName = "formulation")]
        public string Formulation
        {
            get { return _formulation; }
            set { _formulation = value; }
        }
    }
}
