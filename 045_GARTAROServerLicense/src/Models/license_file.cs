/*
 * Holds a license that was loaded from a file, kept as a data contract. It stores the envelope,
 * the unpacked license, the managers and a usage date, along with when the record was made and how
 * many hours it stays active.
 */
using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Xml.Serialization;

using log4net;

namespace GARTARO.ServerLicense.Models
{

    /// <summary>
    /// Загруженный через файл конверт.
    /// </summary>
    [DataContract]
    public class license_file
    {
        [DataMember]
        public license_envelope license_envelope { get; set; }

        [DataMember] 
        public license_unpacked license_unpacked { get; set; }

        [DataMember]
        public List<managers> managers { get; set; }

        [DataMember]
        public DateTime usage_date { get; set; }

        [DataMember]
        public DateTime date_recording = DateTime.Now;

        /// <summary>
        /// Copied from the shared SLFunctions.licenseParams setting when the object is constructed,
        /// so later changes to that setting leave existing instances unchanged.
        /// </summary>
        [DataMember]
        public int hours_active_license = SLFunctions.licenseParams.hoursActiveLicenseFile;

        public void BlockObfuscator(){}
    }
}
