using System.Runtime.Serialization;


namespace Interop.Mimelio.RegulationContact.Model
{
    /// <summary>
    /// Unlike Debtor and Address, these fields get no defaults, so any that are left unset
    /// serialize as null.
    /// </summary>
    [DataContract]
    public sealed class Manager
    {
        /// <summary>
        /// ИНН арбитражного управляющего
        /// </summary>
        [DataMember(Name = "inn")]
        public string Inn { get; set; }

        /// <summary>
        /// Уникальный идентификатор арбитражного управляющего
        /// </summary>
        [DataMember(Name = "guid")]
        public string ManagerId { get; set; }

        /// <summary>
        /// Фамилия, Имя, Отчество арбитражного управляющего
        /// </summary>
        [DataMember(Name = "fio")]
        public string ShortName { get; set; }
    }
}
