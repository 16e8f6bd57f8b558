using System;
namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// информация о кредиторе/контакте
    /// </summary>
    public class ContactInfo : Fio
    {
        /// <summary>
        /// Hides Fio.ShortName with new members. Code that reads the property through a Fio
        /// reference gets the base version and never sees the stored short name.
        /// </summary>
        public string ShortName 
        {
            get
            {
                // Order of choice: an explicit short name first; then, for a non-person, LastName,
                // which holds the organisation name; otherwise the initials built by Fio.
                return (!string.IsNullOrEmpty(this._shortName)) 
                    ? this._shortName 
                    : !IsPhysical
                        ? LastName
                        : base.ShortName;
            }
            set
            {
                this._shortName = value;
            }
        }
        private string _shortName;

        /// <summary>
        /// полное имя, приоритет компании, для физ лист фио
        /// </summary>
        public string FullName
        {
            get
            {
                return !IsPhysical
                    ? LastName
                    : base.FullName;
            }
        }

        /// <summary>
        /// тип контакта FA, всего их 4:
        /// организация, физическое лицо, орган власти и общество с ограниченной ответственностью
        /// </summary>
        public Guid TypeId { get; set; }
        /// <summary>
        /// Type id that marks a natural person; any other TypeId counts as an organisation.
        /// </summary>
        private readonly Guid personalGuid = new Guid("{00000001-0000-0000-0000-000000000000}");

        /// <summary>
        /// проверка, является ли контакт физическим лицом
        /// </summary>
        public bool IsPhysical
        {
            // TypeId defaults to Guid.Empty when the type column is NULL, so such a contact is
            // treated as an organisation.
            get { return TypeId == personalGuid; }
        }

        /// <summary>
        /// индентификационный номер налогоплательщика
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// основной государственный регистрационный номер
        /// </summary>
        public string OGRN { get; set; }

        /// <summary>
        /// Contact id filled from c_contact_id.
        /// </summary>
        public Guid ContactId { get; set; }
        
    }
}
