using System;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Информация о должнике
    /// </summary>
    public class DebtorInfo
    {
        ///<summary>
        ///Идентификатор работы с должником
        ///</summary>
        public Guid ID { get; set; }

        ///<summary>
        ///Наименование
        ///</summary>
        public string FullName { get; set; }

        ///<summary>
        ///Название
        ///</summary>
        public string ShortName { get; set; }

        ///<summary>
        ///ИНН ЮЛ
        ///</summary>
        public string INN { get; set; }

        ///<summary>
        ///ОГРН ЮЛ
        ///</summary>
        public string OGRN { get; set; }

        ///<summary>
        /// СНИЛС
        ///</summary>
        public string SNILS { get; set; }
    }


}
