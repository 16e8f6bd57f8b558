using System;
using System.Runtime.Serialization;

namespace GARTARO.License.GARTAROModels
{
    [DataContract]
    class license_file
    {
        /// <summary>
        /// Дата постановки в сопровождение
        /// </summary>
        [DataMember]
        public DateTime date_recording = DateTime.Now;
                
        [DataMember]
        public license_envelope license_envelope { get; set; }

        [DataMember]
        public license_unpacked license_unpacked { get; set; }
        
        /// <summary>
        /// Кол-во часов активности лицензии
        /// </summary>
        [DataMember]
        public int hours_active_license;

        /// <summary>
        /// Дата создания лицензии
        /// </summary>
        [DataMember]
        public DateTime usage_date { get; set; }

        /// <summary>
        /// Номер лицензии
        /// </summary>
        [DataMember]
        public string license_id { get; set; }

    }
}
