/*
 * Holds one Contact row, binding each property to the column named in its attribute, with
 * contact_id marked as the table key. Several columns come in numbered pairs, such as post_index
 * and post_index2 or region1 and region2.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("Contact")]
    public class ContactDbModel
    {
        [MapToField("contact_id")]
        [TableKey]
        public Guid ContactId { get; set; }

        /// <summary>
        /// TypeId, Author, SyncId, PassportId and AccountContactId are nullable Guids, so an absent
        /// link is null rather than Guid.Empty. ContactId alone is a plain Guid and defaults to
        /// Guid.Empty when never set.
        /// </summary>
        [MapToField("type_id")]
        public Guid? TypeId { get; set; }

        [MapToField("firstname")]
        public string FirstName { get; set; }

        [MapToField("lastname")]
        public string LastName { get; set; }

        [MapToField("middlename")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Sex is a non-nullable bool, so an unset value reads as false and there is no third
        /// state.
        /// </summary>
        [MapToField("sex")]
        public bool Sex { get; set; }

        [MapToField("post_index")]
        public string PostIndex { get; set; }

        [MapToField("region1")]
        public string Region1 { get; set; }

        [MapToField("city")]
        public string City { get; set; }

        [MapToField("a_address")]
        public string AAddress { get; set; }

        [MapToField("phone_code")]
        public string PhoneCode { get; set; }

        [MapToField("phone")]
        public string Phone { get; set; }

        [MapToField("celphone")]
        public string Celphone { get; set; }

        [MapToField("fax")]
        public string Fax { get; set; }

        [MapToField("description")]
        public string Description { get; set; }

        [MapToField("inn")]
        public string INN { get; set; }

        [MapToField("kpp")]
        public string KPP { get; set; }

        [MapToField("bank_name")]
        public string BankName { get; set; }

        [MapToField("bank_bik")]
        public string BankBik { get; set; }

        [MapToField("bank_korrschet")]
        public string BankKorrschet { get; set; }

        [MapToField("bank_schet")]
        public string BankSchet { get; set; }

        /// <summary>
        /// Unlike the snake_case columns around it, this column is named in camel case, and the
        /// attribute string carries that spelling.
        /// </summary>
        [MapToField("isAccredited")]
        public bool IsAccredited { get; set; }

        [MapToField("ogrn")]
        public string OGRN { get; set; }

        [MapToField("author")]
        public Guid? Author { get; set; }

        [MapToField("bank_branch_name")]
        public string BankBranchName { get; set; }

        [MapToField("bank_licschet")]
        public string BankLicSchet { get; set; }

        /// <summary>
        /// A plain bool defaulting to false, kept beside the separate bank columns and the
        /// bank_requisites string.
        /// </summary>
        [MapToField("bank_is_structured")]
        public bool BankIsStructured { get; set; }

        [MapToField("bank_requisites")]
        public string BankRequisites { get; set; }

        [MapToField("sync_id")]
        public Guid? SyncId { get; set; }

        /// <summary>
        /// Second address block: post_index2, region2, city2 and a_address2 mirror the first set,
        /// whose region column is region1.
        /// </summary>
        [MapToField("post_index2")]
        public string PostIndex2 { get; set; }

        [MapToField("region2")]
        public string Region2 { get; set; }

        [MapToField("city2")]
        public string City2 { get; set; }

        [MapToField("a_address2")]
        public string AAddress2 { get; set; }

        [MapToField("email")]
        public string Email { get; set; }

        [MapToField("passport_id")]
        public Guid? PassportId { get; set; }

        [MapToField("passport_series")]
        public string PassportSeries { get; set; }

        [MapToField("passport_number")]
        public string PassportNumber { get; set; }

        [MapToField("passport_given")]
        public string PassportGiven { get; set; }

        /// <summary>
        /// The same column name appears on DebtorDbModel and DebtorAccountDbModel as a non-nullable
        /// Guid, but here it may be null.
        /// </summary>
        [MapToField("account_contact_id")]
        public Guid? AccountContactId { get; set; }

        [MapToField("director")]
        public string Director { get; set; }

        [MapToField("shortname")]
        public string ShortName { get; set; }
    }
}
