using System;
using System.Text;

namespace GARTARO.CurrentClaims.Data.Models
{
    /// <summary>
    /// Модель кредитора.
    /// </summary>
    public class CurCreditorRegistry
    {
        /// <summary>
        /// ID записи.
        /// </summary>
        public Guid RegistryId { get; set; }
        /// <summary>
        /// ID контакта.
        /// </summary>
        public Guid ContactId { get; set; }
        /// <summary>
        /// Номер кредитора.
        /// </summary>
        public int CreditorNo { get; set; }
        /// <summary>
        /// Номер записи.
        /// </summary>
        public int NumberLine { get; set; }
        /// <summary>
        /// Очередь кредиторов.
        /// </summary>
        public short Queue { get; set; }
        /// <summary>
        /// ID процедуры.
        /// </summary>
        public Guid ManprocId { get; set; }
        /// <summary>
        /// Дата последнего изменения.
        /// </summary>
        public DateTime? SaveChangedDate { get; set; }
        /// <summary>
        /// Фамилия из контакта.
        /// </summary>
        public string ContactLastName { get; set; }
        /// <summary>
        /// Имя из контакта.
        /// </summary>
        public string ContactFirstName { get; set; }
        /// <summary>
        /// Отчество из контакта.
        /// </summary>
        public string ContactMiddleName { get; set; }
        /// <summary>
        /// ФИО из контакта.
        /// </summary>
        public string ContactFullName
        {
            // Physical persons get "Last First Middle" with single spaces; any other contact
            // returns ContactLastName unchanged, which may be null.
            get
            {
                if (IsPhysicalPerson == true)
                {
                    StringBuilder res = new StringBuilder();
                    res.Append(ContactLastName?.Trim());
                    // The separator is added only after a non-empty part, so a missing last name
                    // gives no leading space, but a missing first name with a present middle name
                    // still leaves two spaces, and a missing middle name leaves a trailing space.
                    if (res.Length > 0) res.Append(" ");
                    res.Append(ContactFirstName?.Trim());
                    if (res.Length > 0) res.Append(" ");
                    res.Append(ContactMiddleName?.Trim());
                    return res.ToString();
                }
                else
                {
                    return ContactLastName;
                }
            }
        }
        /// <summary>
        /// Является ли контакт физлицом.
        /// </summary>
        public bool IsPhysicalPerson { get; set; }
        /// <summary>
        /// ИНН.
        /// </summary>
        public string INN { get; set; }
        /// <summary>
        /// Дата добавления требования в реестр.
        /// </summary>
        public DateTime DateIn { get; set; }
    }
}
