/*
 * Builds an EntryList statement of amounts received for a debt account up to a cut-off date. It
 * merges three sources into one list of LineItem rows: account item rows (received payments and
 * protected amounts), debtor rows whose Category holds a JSON sale record, and personal property
 * items whose ItemInfo holds a JSON dictionary. BuildStatement loads these sources by the
 * procedure's IdentifierValue4, while BuildStatementFromContext takes them from a
 * PersonalPropertyContext; both follow the same steps. Amounts are summed through AddAmounts into
 * two nullable totals and formatted by FormatAmount, and the rows are finally ordered by parsed
 * date, then by document name.
 */
namespace Reports2
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Web.Script.Serialization;
    using GARTARO.Domain.DebtorDebt;
    using App.Core;
    using App.Data4;
    using App.Formats2;
    using App.Forms2;
    using App.Resources;
    using CreditorRegistry;
    using DataAccess;
    using Dialogs2;
    using PersonalPropertyReports;
    using OBVEVO.Domain.PersonalProperty;

    public class StatementBuilder
    {
        /// <summary>
        /// Получение сведений о поступивших в пользу взыскателя и возвращенных
        /// ему средствах и иных документов о движении взысканных сумм
        /// </summary>
        /// <param name="aProcedure">Данные о процедуре</param>
        /// <param name="isGmu">Выводить суммы в тысячах</param>
        /// <param name="aDate">Дата по которую считать</param>
        public static EntryList BuildStatement(
                                                                ManagerProcedureDataSet.ManagerProcedureRow aProcedure,
                                                                bool isGmu,
                                                                DateTime? aDate = null)
        {
            string ProcedureType = aProcedure.ProcedureType;
            DebtAccount _account = RecordRepository2.LoadByKey(aProcedure.IdentifierValue4);
            DebtorsDataSet _debtors = OrderDataAccess.FetchByIdOnConnection(aProcedure.IdentifierValue4, null, null);

            if (ProcedureType == StringTable.CachedString956() || ProcedureType == StringTable.atv())
            {
                ReportDataReader _reader = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid));
                IList<PersonalPropertyItem> _pppitems = _reader.GetItems(aProcedure.IdentifierValue4);
                return BuildStatementCore(_account, _debtors, _pppitems, isGmu, aDate);
            }

            return null;
        }

        /// <summary>
        /// Unlike BuildStatement, there is no procedure-type check here, and the thousands flag
        /// comes from the context's IsEligibleForTenancy.
        /// </summary>
        public static EntryList BuildStatementFromContext(PersonalPropertyContext aContext, DateTime? aDate = null)
        {
            return BuildContextStatement(aContext, aDate);
        }

        /// <summary>
        /// Without aDate, every account payment is skipped and sales are listed only when their
        /// sale date is empty. Protection and usage rows are added regardless of aDate.
        /// </summary>
        private static EntryList BuildStatementCore(
                                                                    DebtAccount aAccount,
                                                                    DebtorsDataSet aDebtors,
                                                                    IList<PersonalPropertyItem> aPPItems,
                                                                    bool isGmu,
                                                                    DateTime? aDate = null)
        {
            // Totals start null and stay null until a non-null amount is added, so FormatAmount
            // then yields null instead of a zero.
            decimal? TotalDebitReceived = null;
            decimal? TotalDebitRefunded = null;

            EntryList retVal = new EntryList
            {
                items = new List<LineItem>(),
                totalDebtAdded = string.Empty,
                totalDebtReturned = string.Empty
            };

            // раздел 2 - полученные средства
            foreach (DebtAccount.ItemListRow _debtItem in aAccount.ItemList)
            {
                // A payment row is listed only if it has a payment date, aDate is given, the date
                // part is on or before aDate, and IsReceived is set.
                if (!_debtItem.IsPaymentDateNull() && aDate.HasValue)
                {
                    DateTime PaymentDate = _debtItem.PaymentDate;

                    if (PaymentDate.Date <= aDate.Value && _debtItem.IsReceived)
                    {
                        LineItem _itemInfo = new LineItem();

                        _itemInfo.date = PaymentDate.Date.ToShortDateString();
                        _itemInfo.docNum = _debtItem.DocumentNumber;
                        _itemInfo.docName = _debtItem.DocumentName;
                        _itemInfo.dohod = (decimal)_debtItem.Amount;
                        _itemInfo.gmu_extra = new Option();
                        _itemInfo.debtTypeId = _debtItem.PaymentTypeId;
                        _itemInfo.IsActive = _debtItem.IsPaid;

                        retVal.items.Add(_itemInfo);

                        // Every listed payment adds to the received total. Only rows flagged
                        // IsPaid, copied to IsActive, also add to the second total that feeds
                        // totalDebtReturned.
                        TotalDebitReceived = AddAmounts(TotalDebitReceived, (decimal)_debtItem.Amount);

                        if (_itemInfo.IsActive)
                        {
                            TotalDebitRefunded = AddAmounts(TotalDebitRefunded, (decimal)_debtItem.Amount);
                        }
                    }
                }

                // Protection is checked independently of the payment branch, so one account row
                // can produce both a payment line and a protection line.
                if (_debtItem.IsProtected)
                {
                    string protectingDocName = string.Empty;
                    if (!_debtItem.IsProtectorIdNull())
                    {
                        // The protector's document name comes from a separate lookup by
                        // ProtectorId.
                        protectingDocName = AmountQueries.LoadFirst(_debtItem.ProtectorId, null).DocumentName;
                    }

                    Option protecting = new Option();
                    protecting.hasProtecting = _debtItem.IsProtected;
                    protecting.protectingPersonName = _debtItem.IsProtectorNameNull() ? string.Empty : _debtItem.ProtectorName;
                    protecting.protectingDocName = protectingDocName;
                    // protectingDate receives the formatted protected amount, not a date, and a
                    // null or zero amount gives an empty string. For example, 12500 with isGmu is
                    // formatted from 12.5.
                    protecting.protectingDate = _debtItem.IsProtectedAmountNull() || _debtItem.ProtectedAmount == 0d
                        ? string.Empty
                        : FormatAmount(_debtItem.ProtectedAmount, isGmu);

                    LineItem _itemInfofull = new LineItem();
                    // The empty date parses to DateTime.MinValue in the final sort, so protection
                    // lines come before dated lines.
                    _itemInfofull.date = string.Empty;
                    _itemInfofull.docNum = string.Empty;
                    _itemInfofull.docName = _debtItem.IsDocumentNameNull() ? string.Empty : _debtItem.DocumentName;
                    _itemInfofull.dohod = null;
                    _itemInfofull.gmu_extra = protecting;

                    retVal.items.Add(_itemInfofull);

                    // The protected amount counts toward the received total only; a null amount
                    // leaves the total unchanged through AddAmounts.
                    TotalDebitReceived = AddAmounts(TotalDebitReceived, _debtItem.IsProtectedAmountNull() ? (decimal?)null : (decimal)_debtItem.ProtectedAmount);
                }
            }

            foreach (DebtorsDataSet.DebtorsRow _sale in aDebtors.Debtors)
            {
                // Debtor rows without a Category carry no sale record and add nothing.
                if (!_sale.IsCategoryNull())
                {
                    //заполнение тегов
                    DebtSaleData _debtSourceInfo = new JavaScriptSerializer().Deserialize<DebtSaleData>(_sale.Category);

                    // Text matching the StringTable.Bnp() pattern is replaced in the sale sum
                    // before parsing.
                    var soldsumexp = Regex.Replace(_debtSourceInfo.SoldSum, StringTable.Bnp(), StringTable.ao());

                    // An empty sale date always qualifies. Otherwise aDate must be given and the
                    // date, parsed by DateTime.Parse in the current culture, must be on or before
                    // it; unparsable text throws FormatException.
                    if (string.IsNullOrEmpty(_debtSourceInfo.SoldDate) || !string.IsNullOrEmpty(_debtSourceInfo.SoldDate) && aDate.HasValue && DateTime.Parse(_debtSourceInfo.SoldDate) <= aDate.Value)
                    {
                        LineItem _itemInfo = new LineItem();

                        // The debtor's Code serves as document name and its Reason as debt type.
                        _itemInfo.docName = _sale.Code;
                        _itemInfo.date = _debtSourceInfo.SoldDate;
                        _itemInfo.docNum = _debtSourceInfo.SoldDocNum;
                        _itemInfo.dohod = ParseAmount(soldsumexp);
                        _itemInfo.gmu_extra = new Option();
                        _itemInfo.debtTypeId = _sale.Reason;
                        _itemInfo.IsActive = _sale.IsApproved;

                        retVal.items.Add(_itemInfo);

                        TotalDebitReceived = AddAmounts(TotalDebitReceived, ParseAmount(soldsumexp));

                        if (_itemInfo.IsActive)
                        {
                            TotalDebitRefunded = AddAmounts(TotalDebitRefunded, ParseAmount(soldsumexp));
                        }
                    }
                }
            }

            foreach (PersonalPropertyItem _ppItem in aPPItems)
            {
                // JavaScriptSerializer.DeserializeObject returns a JSON object as
                // Dictionary<string, object>, so nested objects and booleans need casts below.
                Dictionary<string, object> ItemInfo = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(_ppItem.ItemInfo);

                bool HasSale = false;
                // Items of the debtors' debt group mark a sale by a string value compared with
                // StringTable.ra(). Any exception while reading it, such as from a null value,
                // leaves HasSale false. Other groups use a boolean flag instead.
                if (_ppItem.GroupId == GroupIds.DebtorsDebtGroupId)
                {
                    if (ItemInfo.ContainsKey(StringTable.bgu())) // на всякий случай проверяем
                    // есть ли в данных. для новых
                    // созданных данного поля не
                    // будет
                    {
                        try
                        {
                            if (ItemInfo[StringTable.bgu()].ToString() == StringTable.ra())
                            {
                                HasSale = true;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (ItemInfo.ContainsKey(StringTable.bgV()))
                {
                    // The (bool) casts throw InvalidCastException when the JSON value is not a
                    // boolean.
                    HasSale = (bool)ItemInfo[StringTable.bgV()];
                }

                bool IsSaleOut = false;
                if (ItemInfo.ContainsKey(StringTable.bgv()))
                {
                    IsSaleOut = (bool)ItemInfo[StringTable.bgv()];
                }

                // A sale flagged under the bgv() key is not listed.
                if (HasSale && !IsSaleOut)
                {
                    string SoldDate = GetSaleDate(ItemInfo).ToString();

                    // Same date rule as for debtor sales, applied to the text form of the sale
                    // date.
                    if (string.IsNullOrEmpty(SoldDate) || !string.IsNullOrEmpty(SoldDate) && aDate.HasValue && DateTime.Parse(SoldDate) <= aDate.Value)
                    {
                        LineItem _itemInfo = new LineItem();
                        _itemInfo.date = GetSaleDate(ItemInfo).ToString();
                        _itemInfo.docName = GetSaleDocName(ItemInfo);
                        // The document number and amount keys are read directly, so they must
                        // exist in ItemInfo.
                        _itemInfo.docNum = ItemInfo[StringTable.bgW()].ToString();
                        _itemInfo.dohod = ParseAmount(ItemInfo[StringTable.bgw()].ToString());
                        _itemInfo.gmu_extra = new Option();
                        _itemInfo.debtTypeId = _ppItem.MethodImplementation;
                        _itemInfo.IsActive = _ppItem.IsSalePaid;

                        retVal.items.Add(_itemInfo);

                        TotalDebitReceived = AddAmounts(TotalDebitReceived, ParseAmount(ItemInfo[StringTable.bgw()].ToString()));

                        if (_itemInfo.IsActive)
                        {
                            TotalDebitRefunded = AddAmounts(TotalDebitRefunded, ParseAmount(ItemInfo[StringTable.bgw()].ToString()));
                        }
                    }
                }

                // Usage is a separate flag, so one item can yield both a sale line and a usage
                // line.
                bool HasUsing = false;
                if (ItemInfo.ContainsKey(StringTable.bgX()))
                {
                    HasUsing = (bool)ItemInfo[StringTable.bgX()];
                }

                if (HasUsing)
                {
                    // The document details are a nested JSON object under StringTable.aNQ(); its
                    // Ks() entry names the protecting document.
                    Dictionary<string, object> DocInfo =
                        (Dictionary<string, object>)ItemInfo[StringTable.aNQ()];

                    Option protecting = new Option();
                    protecting.hasProtecting = HasUsing;
                    protecting.protectingPersonName =
                        ItemInfo[StringTable.bgx()].ToString();
                    protecting.protectingDocName =
                        DocInfo[StringTable.Ks()].ToString();
                    // As with account protection, protectingDate holds a formatted amount unless
                    // the raw text equals StringTable.ao().
                    protecting.protectingDate =
                        (ItemInfo[StringTable.bgY()].ToString() != StringTable.ao()) ?
                            FormatAmount(ParseAmount(ItemInfo[StringTable.bgY()].ToString()), isGmu)
                            : string.Empty;

                    LineItem _itemInfofull = new LineItem();

                    _itemInfofull.date = GetSaleDate(ItemInfo).ToString();
                    _itemInfofull.docName = GetSaleDocName(ItemInfo);
                    _itemInfofull.docNum = ItemInfo[StringTable.bgW()].ToString();
                    _itemInfofull.dohod = null;
                    _itemInfofull.gmu_extra = protecting;

                    retVal.items.Add(_itemInfofull);

                    // The usage amount is added to the received total even when protectingDate was
                    // left empty. ParseAmount turns unparsable text into 0.
                    TotalDebitReceived = AddAmounts(TotalDebitReceived, ParseAmount(ItemInfo[StringTable.bgY()].ToString()));
                }
            }

            // Both totals honour the thousands scaling, and a total with nothing added becomes
            // null.
            retVal.totalDebtAdded = FormatAmount(TotalDebitReceived, isGmu);
            retVal.totalDebtReturned = FormatAmount(TotalDebitRefunded, isGmu);
            // LINQ OrderBy is stable, so the second OrderBy sorts by date and keeps document-name
            // order among equal dates. Unparsable or empty dates count as DateTime.MinValue and
            // sort first.
            retVal.items = retVal.items
                .OrderBy(x => x.docName)
                .OrderBy(x => ParseDateOrMin(x.date))
                .ToList();

            return retVal;
        }

        /// <summary>
        /// Null-tolerant sum: a null addend returns the running total unchanged, and a null total
        /// counts as zero. AddAmounts(null, 5) is 5, AddAmounts(7, null) is 7, and AddAmounts(null,
        /// null) stays null.
        /// </summary>
        private static decimal? AddAmounts(decimal? aa, decimal? ab)
        {
            if(!ab.HasValue)
            {
                return aa;
            }

            if(!aa.HasValue)
            {
                decimal ac = 0.0m;
                aa = ac;
            }

            return aa.GetValueOrDefault() + ab.GetValueOrDefault();
        }

        /// <summary>
        /// Mirrors BuildStatementCore step for step. Account items come from Contracts, sales from
        /// Commitments, properties from PersonalProperties, and protector documents through
        /// FindStatementLine.
        /// </summary>
        private static EntryList BuildContextStatement(PersonalPropertyContext aContext,
                        DateTime? aDate = null)
        {
            decimal? TotalDebitReceived = null;
            decimal? TotalDebitRefunded = null;

            bool IsGmu = aContext.IsEligibleForTenancy;

            EntryList retVal = new EntryList
            {
                items = new List<LineItem>(),
                totalDebtAdded = string.Empty,
                totalDebtReturned = string.Empty
            };

            // раздел 2 - полученные средства
            foreach (DebtAccount.ItemListRow _debtItem in aContext.Contracts.ItemList)
            {
                // Here too, a missing aDate drops every payment row.
                if (!_debtItem.IsPaymentDateNull() && aDate.HasValue)
                {
                    DateTime PaymentDate = _debtItem.PaymentDate;

                    if (PaymentDate.Date <= aDate.Value && _debtItem.IsReceived)
                    {
                        LineItem _itemInfo = new LineItem();

                        _itemInfo.date = PaymentDate.Date.ToShortDateString();
                        _itemInfo.docNum = _debtItem.DocumentNumber;
                        _itemInfo.docName = _debtItem.DocumentName;
                        _itemInfo.dohod = (decimal)_debtItem.Amount;
                        _itemInfo.gmu_extra = new Option();
                        _itemInfo.debtTypeId = _debtItem.PaymentTypeId;
                        _itemInfo.IsActive = _debtItem.IsPaid;

                        retVal.items.Add(_itemInfo);

                        TotalDebitReceived = AddAmounts(TotalDebitReceived, (decimal)_debtItem.Amount);

                        if (_itemInfo.IsActive)
                        {
                            TotalDebitRefunded = AddAmounts(TotalDebitRefunded, (decimal)_debtItem.Amount);
                        }
                    }
                }

                // Protection lines depend neither on aDate nor on the payment branch.
                if (_debtItem.IsProtected)
                {
                    string protectingDocName = string.Empty;
                    if (!_debtItem.IsProtectorIdNull())
                    {
                        // Looks up the protector's document name in the context rather than
                        // through AmountQueries.LoadFirst.
                        protectingDocName = aContext.FindStatementLine(_debtItem.ProtectorId).DocumentName;
                    }

                    Option protecting = new Option();
                    protecting.hasProtecting = _debtItem.IsProtected;
                    protecting.protectingPersonName = _debtItem.IsProtectorNameNull() ? string.Empty : _debtItem.ProtectorName;
                    protecting.protectingDocName = protectingDocName;
                    protecting.protectingDate = _debtItem.IsProtectedAmountNull() || _debtItem.ProtectedAmount == 0d
                        ? string.Empty
                        : FormatAmount(_debtItem.ProtectedAmount, IsGmu);

                    LineItem _itemInfofull = new LineItem();
                    _itemInfofull.date = string.Empty;
                    _itemInfofull.docNum = string.Empty;
                    _itemInfofull.docName = _debtItem.IsDocumentNameNull() ? string.Empty : _debtItem.DocumentName;
                    _itemInfofull.dohod = null;
                    _itemInfofull.gmu_extra = protecting;

                    retVal.items.Add(_itemInfofull);

                    TotalDebitReceived = AddAmounts(TotalDebitReceived, _debtItem.IsProtectedAmountNull() ? (decimal?)null : (decimal)_debtItem.ProtectedAmount);
                }
            }

            foreach (DebtorsDataSet.DebtorsRow _sale in aContext.Commitments.Debtors)
            {
                if (!_sale.IsCategoryNull())
                {
                    //заполнение тегов
                    DebtSaleData _debtSourceInfo = new JavaScriptSerializer().Deserialize<DebtSaleData>(_sale.Category);

                    var soldsumexp = Regex.Replace(_debtSourceInfo.SoldSum, StringTable.Bnp(), StringTable.ao());

                    // Debtor sales with an empty date are kept even when aDate is null.
                    if (string.IsNullOrEmpty(_debtSourceInfo.SoldDate) || !string.IsNullOrEmpty(_debtSourceInfo.SoldDate) && aDate.HasValue && DateTime.Parse(_debtSourceInfo.SoldDate) <= aDate.Value)
                    {
                        LineItem _itemInfo = new LineItem();

                        _itemInfo.docName = _sale.Code;
                        _itemInfo.date = _debtSourceInfo.SoldDate;
                        _itemInfo.docNum = _debtSourceInfo.SoldDocNum;
                        _itemInfo.dohod = ParseAmount(soldsumexp);
                        _itemInfo.gmu_extra = new Option();
                        _itemInfo.debtTypeId = _sale.Reason;
                        _itemInfo.IsActive = _sale.IsApproved;

                        retVal.items.Add(_itemInfo);

                        TotalDebitReceived = AddAmounts(TotalDebitReceived, ParseAmount(soldsumexp));

                        if (_itemInfo.IsActive)
                        {
                            TotalDebitRefunded = AddAmounts(TotalDebitRefunded, ParseAmount(soldsumexp));
                        }
                    }
                }
            }

            foreach (PersonalPropertyItem _ppItem in aContext.PersonalProperties)
            {
                Dictionary<string, object> ItemInfo = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(_ppItem.ItemInfo);

                bool HasSale = false;
                // The try block guards the string comparison; exceptions are discarded and the
                // item counts as unsold.
                if (_ppItem.GroupId == GroupIds.DebtorsDebtGroupId)
                {
                    if (ItemInfo.ContainsKey(StringTable.bgu())) // на всякий случай проверяем
                    // есть ли в данных. для новых
                    // созданных данного поля не
                    // будет
                    {
                        try
                        {
                            if (ItemInfo[StringTable.bgu()].ToString() == StringTable.ra())
                            {
                                HasSale = true;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                else if (ItemInfo.ContainsKey(StringTable.bgV()))
                {
                    HasSale = (bool)ItemInfo[StringTable.bgV()];
                }

                bool IsSaleOut = false;
                if (ItemInfo.ContainsKey(StringTable.bgv()))
                {
                    IsSaleOut = (bool)ItemInfo[StringTable.bgv()];
                }

                if (HasSale && !IsSaleOut)
                {
                    string SoldDate = GetSaleDate(ItemInfo).ToString();

                    if (string.IsNullOrEmpty(SoldDate) || !string.IsNullOrEmpty(SoldDate) && aDate.HasValue && DateTime.Parse(SoldDate) <= aDate.Value)
                    {
                        LineItem _itemInfo = new LineItem();
                        _itemInfo.date = GetSaleDate(ItemInfo).ToString();
                        _itemInfo.docName = GetSaleDocName(ItemInfo);
                        _itemInfo.docNum = ItemInfo[StringTable.bgW()].ToString();
                        _itemInfo.dohod = ParseAmount(ItemInfo[StringTable.bgw()].ToString());
                        _itemInfo.gmu_extra = new Option();
                        _itemInfo.debtTypeId = _ppItem.MethodImplementation;
                        _itemInfo.IsActive = _ppItem.IsSalePaid;

                        retVal.items.Add(_itemInfo);

                        TotalDebitReceived = AddAmounts(TotalDebitReceived, ParseAmount(ItemInfo[StringTable.bgw()].ToString()));

                        if (_itemInfo.IsActive)
                        {
                            TotalDebitRefunded = AddAmounts(TotalDebitRefunded, ParseAmount(ItemInfo[StringTable.bgw()].ToString()));
                        }
                    }
                }

                bool HasUsing = false;
                if (ItemInfo.ContainsKey(StringTable.bgX()))
                {
                    HasUsing = (bool)ItemInfo[StringTable.bgX()];
                }

                // A usage line carries the item's sale date and document name, unlike account
                // protection lines, whose date is empty.
                if (HasUsing)
                {
                    Dictionary<string, object> DocInfo =
                        (Dictionary<string, object>)ItemInfo[StringTable.aNQ()];

                    Option protecting = new Option();
                    protecting.hasProtecting = HasUsing;
                    protecting.protectingPersonName =
                        ItemInfo[StringTable.bgx()].ToString();
                    protecting.protectingDocName =
                        DocInfo[StringTable.Ks()].ToString();
                    protecting.protectingDate =
                        (ItemInfo[StringTable.bgY()].ToString() != StringTable.ao()) ?
                            FormatAmount(ParseAmount(ItemInfo[StringTable.bgY()].ToString()), IsGmu)
                            : string.Empty;

                    LineItem _itemInfofull = new LineItem();

                    _itemInfofull.date = GetSaleDate(ItemInfo).ToString();
                    _itemInfofull.docName = GetSaleDocName(ItemInfo);
                    _itemInfofull.docNum = ItemInfo[StringTable.bgW()].ToString();
                    _itemInfofull.dohod = null;
                    _itemInfofull.gmu_extra = protecting;

                    retVal.items.Add(_itemInfofull);

                    TotalDebitReceived = AddAmounts(TotalDebitReceived, ParseAmount(ItemInfo[StringTable.bgY()].ToString()));
                }
            }

            retVal.totalDebtAdded = FormatAmount(TotalDebitReceived, IsGmu);
            retVal.totalDebtReturned = FormatAmount(TotalDebitRefunded, IsGmu);
            // Final ordering puts date first, then document name among equal dates.
            retVal.items = retVal.items
                .OrderBy(x => x.docName)
                .OrderBy(x => ParseDateOrMin(x.date))
                .ToList();

            return retVal;
        }

        /// <summary>
        /// Returns null only for null or empty text. After one StringTable substitution, the text
        /// is parsed with the invariant culture and NumberStyles.Any. If parsing fails, TryParse
        /// leaves 0, so bad text gives 0 rather than null.
        /// </summary>
        private static decimal? ParseAmount(string ainfo)
        {
            if(string.IsNullOrEmpty(ainfo))
            {
                return null;
            }

            ainfo = ainfo.Replace(StringTable.Pf(), StringTable.BJ());

            decimal realMoney = 0;
            decimal.TryParse(ainfo, NumberStyles.Any, CultureInfo.InvariantCulture, out realMoney);

            return realMoney;
        }

        /// <summary>
        /// Overload for the double amounts of account rows. It divides by 1000 when IsGmu and uses
        /// separate StringTable format strings for the two cases; for example, 12500 becomes 12.5
        /// before formatting.
        /// </summary>
        private static string FormatAmount(double aamountobject, bool IsGmu)
        {
            string retVal = string.Empty;

            if(IsGmu)
            {
                retVal = (aamountobject / 1000).ToString(StringTable.bgy());
            }else
            {
                retVal = aamountobject.ToString(StringTable.bgZ());
            }

            return retVal;
        }

        /// <summary>
        /// Decimal overload: a null amount gives null, so empty totals become null in the
        /// statement. Otherwise it divides by k = 1000 when IsGmu.
        /// </summary>
        private static string FormatAmount(decimal? aamountobject, bool IsGmu)
        {
            int k = 1000;
            if(!aamountobject.HasValue)
            {
                return null;
            }

            string retVal = string.Empty;

            if(IsGmu)
            {
                var divideResult = aamountobject / k;
                retVal = divideResult.Value.ToString(StringTable.bgy());
            }else
            {
                retVal = aamountobject.Value.ToString(StringTable.bgZ());
            }

            return retVal;
        }

        /// <summary>
        /// Any text DateTime.TryParse rejects, null or empty included, maps to DateTime.MinValue,
        /// so such rows sort before dated ones.
        /// </summary>
        private static DateTime ParseDateOrMin(string aa)
        {
            DateTime ab;
            if(!DateTime.TryParse(aa, out ab))
            {
                return DateTime.MinValue;
            }
            return ab;
        }

        /// <summary>
        /// Reads the sale date under the first key. If the indexer throws, for example
        /// KeyNotFoundException for a missing key, it retries with the second key, which throws in
        /// turn when also absent.
        /// </summary>
        private static object GetSaleDate(Dictionary<string, object> aa)
        {
            try
            {
                return aa[StringTable.bgz()];
            }
            catch
            {
                return aa[StringTable.bHA()];
            }
        }

        /// <summary>
        /// Prefers the bHa() entry when present with non-empty text, falls back to the Ks() entry,
        /// and returns an empty string when neither key exists.
        /// </summary>
        private static string GetSaleDocName(Dictionary<string, object> aa)
        {
            string ab = string.Empty;
            if(aa.ContainsKey(StringTable.bHa()) && !string.IsNullOrEmpty(aa[StringTable.bHa()].ToString()))
            {
                ab = aa[StringTable.bHa()].ToString();
            }else if(aa.ContainsKey(StringTable.Ks()))
            {
                ab = aa[StringTable.Ks()].ToString();
            }
            return ab;
        }
    }
}
