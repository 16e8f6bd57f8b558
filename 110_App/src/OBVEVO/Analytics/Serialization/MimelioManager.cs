/*
 * Data contracts for JSON replies: MimelioManager maps snake_case keys to properties and derives
 * Fio from the name parts, and a generic envelope carries a status flag plus paged data with
 * limit, offset, total and a typed item list.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.Serialization
{
    [DataContract]
    public class MimelioManager
    {

        [DataMember(Name = "inn")]
        public string Inn { get; set; }

        /// <summary>
        /// Fio has no DataMember attribute, so it is computed and never serialized. The parts are
        /// joined with single spaces, so a null MiddleName leaves a trailing space.
        /// </summary>
        public string Fio { get { return LastName + " " + FirstName + " " + MiddleName; } }

        [DataMember(Name = "au_regnum")]
        public string EfrsbNum { get; set; }
        [DataMember(Name = "last_name")]
        public string LastName { get; set; }       
        [DataMember(Name = "first_name")]
        public string FirstName { get; set; }       
        [DataMember(Name = "middle_name")]
        public string MiddleName { get; set; }
        [DataMember(Name = "sro_title")]
        public string SroTitle { get; set; }
        [DataMember(Name = "sro_stitle")]
        public string SroName { get; set; }
        [DataMember(Name = "sro_regnum")]
        public string SroRegNum { get; set; }
        [DataMember(Name = "sro_inn")]
        public string SroInn { get; set; }
        [DataMember(Name = "sro_ogrn")]
        public string SroOgrn { get; set; }
        [DataMember(Name = "sro_adress")]
        public string SroAddress { get; set; }
        [DataMember(Name = "id_au")]
        public string Id { get; set; }       
        
    }

    
    /// <summary>
    /// Plain public fields, with no contract attributes, hold the success flag and the paged
    /// payload.
    /// </summary>
    public class MimelioServerResponse<T>
    {
        public bool status;
        public MimelioServerResponseData<T> data;
    }
    public class MimelioServerResponseData<T>
    {
        /// <summary>
        /// limit, offset and total describe which slice of the full result the items list holds.
        /// </summary>
        public int limit;
        public int offset;
        public int total;
        public IList<T> items;
    }

        public class MimelioSRO
        {

        }
}
