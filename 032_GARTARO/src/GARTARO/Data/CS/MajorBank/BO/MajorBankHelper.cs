/*
 * Builds MajorBankModel objects from two sources, a service credit organization and a contact row,
 * and turns a model into a new MajorBankDS row with the next free id.
 */
using System.Linq;
using GARTARO.Data.CS.MajorBank.Model;
using gartaro.valvinia.rbnk;
using OBVEVO.Common;
using OBVEVO.Data;

namespace GARTARO.Data.CS.MajorBank.BO
{
    public static class MajorBankHelper
    {
        /// <summary>
        /// The service entry gives one name and one address, so each fills both the full and short
        /// fields. OKPO is left unset and Region is empty.
        /// </summary>
        public static MajorBankModel GetBankModel(this Кредитная_организация bank)
        {
            return new MajorBankModel
            {
                FullName = bank.Наименование,
                ShortName = bank.Наименование,
                INN = bank.ИНН,
                OGRN = bank.ОГРН,
                BIK = bank.БИК,
                FIO = bank.Руководитель,
                Address = bank.Адрес,
                AddressFull = bank.Адрес,
                Region = string.Empty
            };
        }

        /// <summary>
        /// ShortName falls back to the full contact name when shortname is null or empty; the null
        /// test comes first because the typed row property throws on a DBNull value. BIK is taken
        /// from firstname and CorrespondentAccount from middlename.
        /// </summary>
        public static MajorBankModel GetBankModel(this ContactDS.ContactRow contactRow)
        {
            return new MajorBankModel
            {
                Id = contactRow.contact_id.ToString(),
                FullName = contactRow.ContactFullName,
                ShortName = contactRow.IsshortnameNull() || string.IsNullOrEmpty(contactRow.shortname) ? contactRow.ContactFullName : contactRow.shortname,
                INN = contactRow.inn,
                OGRN = contactRow.ogrn,
                Region = contactRow.region1,
                Address = StringUtils.Address(contactRow.post_index, contactRow.region1, contactRow.city, contactRow.a_address, StringUtils.AddressForm.Long),
                BIK = contactRow.firstname,
                CorrespondentAccount = contactRow.middlename
            };
        }

        public static void CreateNewBank(this MajorBankDS ds, MajorBankModel model)
        {
            MajorBankDS.MajorBankRow majorBankRow = ds.MajorBank.NewMajorBankRow();
            // The new id is one more than the largest id in the table, or 1 for an empty table.
            // With ids 3 and 7 stored, the first call assigns 8 and the next assigns 9, because
            // added rows count toward the maximum.
            majorBankRow.major_bank_id = (ds.MajorBank.Count == 0 ? 0 : ds.MajorBank.Max((MajorBankDS.MajorBankRow row) => row.major_bank_id)) + 1;
            majorBankRow.fullname = model.FullName;
            majorBankRow.shortname = model.ShortName;
            majorBankRow.inn = model.INN;
            majorBankRow.ogrn = model.OGRN;
            majorBankRow.okpo = model.OKPO;
            majorBankRow.fio = model.FIO;
            majorBankRow.address = model.Address;
            majorBankRow.address_full = model.AddressFull;
            majorBankRow.region = model.Region;
            majorBankRow.bik = model.BIK;
            ds.MajorBank.AddMajorBankRow(majorBankRow);
        }
    }
}
