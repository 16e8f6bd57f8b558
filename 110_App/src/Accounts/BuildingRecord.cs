using System;

namespace Accounts
{
    /// <summary>
    /// Фасад построек
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class BuildingRecord
    {
        /// <summary>
        /// Идентификатор постройки
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "building_id", IsRequired = true)]
        public System.Guid BuildingId { get; set; }

        /// <summary>
        /// Идентификатор УДС
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "manproc_id", IsRequired = true)]
        public System.Guid ManprocId { get; set; }

        /// <summary>
        /// Порядковый номер постройки
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "number", IsRequired = true)]
        public int Number { get; set; }

        /// <summary>
        /// Наименование постройки
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "name", IsRequired = true)]
        public string Name { get; set; }

        /// <summary>
        /// Почтовый индекс
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "post_index")]
        public string PostIndex { get; set; }

        /// <summary>
        /// Область
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "province")]
        public string Province { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "city")]
        public string City { get; set; }

        /// <summary>
        /// Улица, дом
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "address")]
        public string Address { get; set; }

        /// <summary>
        /// Автор
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "author")]
        public System.Guid? Author { get; set; }

        /// <summary>
        /// Сумма задолженности по постройке
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "building_sum")]
        public decimal BuildingSum { get; set; }

        /// <summary>
        /// Остаток задолженности по постройке
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "building_rest")]
        public decimal BuildingRest { get; set; }
    }
}
