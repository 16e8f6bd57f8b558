/*
 * Bank contacts use the contact DAO's queries and row reading, with two additions: @type_id is
 * bound to the bank contact type, and a second reader maps bank fields from the shared contact
 * columns.
 */
using System;
using System.Data;

namespace GARTARO.Data.CS.DebtorWorkers.DAO
{
    public class BankDAO<T> : ContactDAO<T> where T : Models.Bank, new()
    {
        public BankDAO(IDbConnection dbConnection) : base(dbConnection)
        {
            // The base constructors have already created extraParams, so this entry joins the
            // dictionary that GetWhere binds to every query and fills the @type_id used in its
            // WHERE clause.
            extraParams.Add("@type_id", Models.ContactTypeConverter.GetTypeId(Models.ContactType.Bank));

            ReadMethods.Add(new Action<T, IDataReader>(ReadBankData));
        }

        /// <summary>
        /// ContactDAO's constructor assigns joinExpr through the virtual setter, which reaches this
        /// override, so its backing field holds "Contact As C".
        /// </summary>
        protected override string joinExpr { get; set; }

        protected void ReadBankData(T bank, IDataReader reader)
        {
            try
            {
                // Bank fields reuse the person columns: lastname holds the name, firstname the
                // BIK, middlename the correspondent account and city the region.
                bank.Name = GetByColumn("lastname", reader) as string;
                bank.BIK = GetByColumn("firstname", reader) as string;
                bank.CorrespondentAccount = GetByColumn("middlename", reader) as string;
                bank.INN = GetByColumn("inn", reader) as string;
                bank.OGRN = GetByColumn("ogrn", reader) as string;
                bank.KPP = GetByColumn("kpp", reader) as string;
                bank.Region = GetByColumn("city", reader) as string;
            }
            catch
            {

            }
        }
    }
}
