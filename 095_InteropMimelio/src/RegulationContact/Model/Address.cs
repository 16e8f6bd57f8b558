using System.Runtime.Serialization;


namespace Interop.Mimelio.RegulationContact.Model
{
    /// <summary>
    /// Json.NET honours DataContract, so these Name values are the JSON keys sent. Coordinates are
    /// kept as strings, and every field starts empty so serialized output holds "" rather than
    /// null.
    /// </summary>
    [DataContract]
    public sealed class Address
    {
        /// <summary>
        /// Полный текст адреса
        /// </summary>
        [DataMember(Name = "addressText")]
        public string Text { get; set; }

        /// <summary>
        /// Код Региона по ФИАС
        /// </summary>
        [DataMember(Name = "regionCode")]
        public string RegionCode { get; set; }

        /// <summary>
        /// Северная широта
        /// </summary>
        [DataMember(Name = "latitude")]
        public string Latitude { get; set; }

        /// <summary>
        /// Восточная долгота
        /// </summary>
        [DataMember(Name = "longitude")]
        public string Longitude { get; set; }

        public Address()
        {
            this.Text = string.Empty;
            this.RegionCode = string.Empty;
            this.Latitude = string.Empty;
            this.Longitude = string.Empty;
        }
    }
}
