using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Информация о контакте из карточки кредитора
    /// </summary>
    public class ContactInfo : Fio
    {
        /// <summary>
        /// ID типа контакта - физическим лиц
        /// </summary>
        private readonly Guid _physTypeId = new Guid("{00000001-0000-0000-0000-000000000000}");

        /// <summary>
        /// Краткое наименование
        /// </summary>
        private string _shortName;

        /// <summary>
        /// Наименование контакта
        /// </summary>
        public new string ShortName
        {
            // An explicit short name always wins. Without one, a physical person gets the computed
            // Fio short name, such as "Ivanova A. S.", and any other contact type gets LastName
            // alone.
            get 
                => !string.IsNullOrEmpty(_shortName) 
                    ? _shortName 
                    : (IsPhysical ? base.ShortName : LastName);
            // A null or empty value counts as unset, so the getter falls back to the computed
            // name.
            set => _shortName = value;
        }

        /// <summary>
        /// Полное наименование контакта
        /// </summary>
        public new string FullName => IsPhysical ? base.FullName : LastName;

        /// <summary>
        /// ID типа контакта
        /// </summary>
        private Guid _typeId;

        /// <summary>
        /// ID типа контакта
        /// </summary>
        public Guid TypeId
        {
            get => _typeId; 
            set => _typeId = value;
        }

        /// <summary>
        /// Является ли контакт физическим лицом
        /// </summary>
        public bool IsPhysical => TypeId == _physTypeId;

        /// <summary>
        /// ИНН
        /// </summary>
        private string _inn;

        /// <summary>
        /// ИНН
        /// </summary>
        public string INN
        {
            get => _inn; 
            set => _inn = value;
        }

        /// <summary>
        /// ОГРН
        /// </summary>
        private string _ogrn;

        /// <summary>
        /// ОГРН
        /// </summary>
        public string OGRN
        {
            get => _ogrn; 
            set => _ogrn = value;
        }

        /// <summary>
        /// This is the contact card id. It is not used by IsPhysical or by either name getter.
        /// </summary>
        private Guid _contactId;

        public Guid ContactId
        {
            get => _contactId;
            set => _contactId = value;
        }
    }
}
