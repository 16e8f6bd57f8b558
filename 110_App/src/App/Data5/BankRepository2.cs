/*
 * Reads bank entities by adding a second row mapper that fills the bank fields, after the keyed
 * base mapper has set the identifier, kind and label. It also adds a kind filter parameter to
 * every query this repository runs. The base constructor runs first, so the query parameter
 * dictionary already exists and the base mapper is already registered when this constructor adds
 * to them.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using App.Resources;
using System;
using System.Data;

namespace App.Data5
{
    public class BankRepository2<T0> : KeyedRepository<T0> where T0 : Bank, new()
    {
        private string tableName;

        protected override string TableName
        {
            get { return tableName; }
            set { tableName = value; }
        }

        public BankRepository2(IDbConnection db) : base(db)
        {
            // Stored in the fixed query parameters, so every read through this repository sends
            // this kind value along with the per-call parameters.
            QueryParameters.Add(StringTable.KindParameterName(), KindGuidMap.ToGuid(Category.StandardLegacy));
            // Appended after the base mapper, so for each row the base fields are set before the
            // bank fields.
            rowMappers.Add(new Action<T0, IDataReader>(GetColumnValue));
        }

        protected void GetColumnValue(T0 mmm, IDataReader di)
        {
            // A missing or null column yields null rather than an exception. If anything does
            // throw, the fields after it keep their previous values and the row is still added.
            try
            {
                mmm.Label = GetColumnValue(StringTable.LocalText704(), di) as string;
                mmm.Code = GetColumnValue(StringTable.LocalText705(), di) as string;
                mmm.AccountNumber = GetColumnValue(StringTable.LocalText706(), di) as string;
                mmm.SortCode = GetColumnValue(StringTable.LocalText702(), di) as string;
                mmm.Branch = GetColumnValue(StringTable.LocalText703(), di) as string;
                mmm.City = GetColumnValue(StringTable.CityColumn(), di) as string;
                mmm.Country = GetColumnValue(StringTable.CountryColumn(), di) as string;
            }
            catch
            {
            }
        }
    }
}
