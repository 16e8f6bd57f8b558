/*
 * Loads bank-contact and creditor data through a TransferStore adapter that is built on the shared
 * DbConnectionManager.Connection, and turns creditor rows into display text. Each loader follows
 * the same order: pick one of the adapter's prepared commands as SelectCommand, append any extra
 * command text, add the value parameters, then call Fill. Errors inside the try blocks are
 * rethrown as DataAccessException with a StringTable message and the original exception as inner.
 * GetRowColumns and GetRowFields each produce six strings, which BuildRecord hands to TextColumns;
 * the address helpers BuildAddressPart and BuildAddress supply parts of that text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using log4net;

using App.Resources;
using App.Data4;
using App.Data2;
using CreditorRegistry;
using DataSync;
using AmaCore;
using System.Runtime.InteropServices;

namespace DataAccess
{
    [ComVisible(true)]
    public class DataSetLoader
    {
        private static ILog log = LogManager.GetLogger(typeof(DataSetLoader));

        /// <summary>
        /// Returns every row from SecondaryCommand, optionally filtered; a new, empty collection is
        /// filled on each call.
        /// </summary>
        public static BankContactCollection LoadAll(string criteria = "")
        {
            try
            {
                // A fresh adapter is created for every call, and the shared connection is passed
                // by reference.
                TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

                BankContactCollection resDS = new BankContactCollection();

                ta.DataAdapter.SelectCommand = ta.SecondaryCommand;

                // Null or empty criteria leaves the command text unchanged; otherwise the criteria
                // text is appended verbatim after WhereClausePrefix, not passed as a parameter.
                if (!string.IsNullOrEmpty(criteria))
                    ta.DataAdapter.SelectCommand.CommandText += StringTable.WhereClausePrefix() + criteria;

                ta.DataAdapter.Fill(resDS);

                return resDS;
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.LoadAllError(), exc);
            }
        }

        /// <summary>
        /// Same query as LoadByKey but appends TransferStore.InsertCommand instead of
        /// TransferStore.SelectCommand, then passes the filled collection through
        /// AddressRepository.FormatAllAddresses before returning it.
        /// </summary>
        public static BankContactCollection LoadById(Guid uuid, string criteria = "")
        {
            return AddressRepository.FormatAllAddresses(Load(uuid, TransferStore.InsertCommand, criteria));
        }

        /// <summary>
        /// Returns the unformatted result of Load for the given key, using
        /// TransferStore.SelectCommand as the appended text.
        /// </summary>
        public static BankContactCollection LoadByKey(Guid uuid, string criteria = "")
        {
            return Load(uuid, TransferStore.SelectCommand, criteria);
        }

        /// <summary>
        /// Shared body of LoadById and LoadByKey: SelectTransferRoot text, then selectTableName,
        /// then optional criteria, then the key parameter.
        /// </summary>
        private static BankContactCollection Load(Guid uuid, string selectTableName, string criteria = "")
        {
            try
            {
                TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

                BankContactCollection resDS = new BankContactCollection();

                ta.DataAdapter.SelectCommand = ta.SelectTransferRoot;

                // The caller's text is appended directly after the root command text, so it must
                // fit there syntactically.
                ta.DataAdapter.SelectCommand.CommandText += selectTableName;

                // Criteria is wrapped between CriteriaPrefix and CriteriaSuffix; an empty value
                // skips both pieces.
                if (!string.IsNullOrEmpty(criteria))
                    ta.DataAdapter.SelectCommand.CommandText += StringTable.CriteriaPrefix() + criteria + StringTable.CriteriaSuffix();

                // Added after the command text is final, as the single parameter named by
                // KeyParameterName, with the Guid converted by RecordHelper.ToDbValue.
                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.KeyParameterName(), RecordHelper.ToDbValue(uuid));

                ta.DataAdapter.Fill(resDS);

                return resDS;
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.LoadByKeyError(), exc);
            }
        }

        /// <summary>
        /// Fills a new collection by id, choosing the command from the flag and the date; the two
        /// parameters are always added.
        /// </summary>
        public static BankContactCollection LoadByIdExcludingDate(Guid uuid, bool preventWhenJudgeIsAppointed = true, DateTime ExcludeDate = default(DateTime))
        {
            // Built before the try, so an exception from the TransferStore constructor propagates
            // unwrapped rather than as DataAccessException.
            TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

            try
            {
                BankContactCollection result = new BankContactCollection();

                // True selects SelectTransferByHist, false selects UpdateTransferAmount.
                if (preventWhenJudgeIsAppointed)
                {
                    ta.DataAdapter.SelectCommand = ta.SelectTransferByHist;
                }
                else
                {
                    ta.DataAdapter.SelectCommand = ta.UpdateTransferAmount;
                }

                // A non-default date overrides the flag choice: with ExcludeDate left at
                // default(DateTime), which equals DateTime.MinValue, Compare returns 0 and the
                // flag's command stays; any other date switches to SelectTransferByRoot.
                if (DateTime.Compare(ExcludeDate, DateTime.MinValue) != 0)
                {
                    ta.DataAdapter.SelectCommand = ta.SelectTransferByRoot;
                }

                // Both parameters are added whichever command was chosen, including the MinValue
                // date when no date was given.
                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(uuid));
                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.DateParameterName(), RecordHelper.ToDbValue(ExcludeDate));

                ta.DataAdapter.Fill(result);

                return result;
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.LoadByIdError(), exc);
            }
        }

        /// <summary>
        /// Runs the InsertTransfer command with the id and the given date as parameters and returns
        /// the filled collection.
        /// </summary>
        public static BankContactCollection LoadSinceDate(Guid uuid, DateTime strElementDateTime)
        {
            TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

            try
            {
                BankContactCollection result = new BankContactCollection();

                ta.DataAdapter.SelectCommand = ta.InsertTransfer;

                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(uuid));
                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.DateParameterName(), RecordHelper.ToDbValue(strElementDateTime));

                ta.DataAdapter.Fill(result);

                return result;
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.LoadByIdError(), exc);
            }
        }

        /// <summary>
        /// Runs DeleteTransfer with the id, and getAll decides which suffix completes the command
        /// text.
        /// </summary>
        public static BankContactCollection LoadByIdOptional(Guid uuid, bool getAll = true)
        {
            TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

            try
            {
                BankContactCollection result = new BankContactCollection();

                ta.DataAdapter.SelectCommand = ta.DeleteTransfer;

                // True appends AllRecordsSuffix; false appends CriteriaSuffix, the same closing
                // piece Load uses after criteria.
                if (getAll)
                {
                    ta.DataAdapter.SelectCommand.CommandText += StringTable.AllRecordsSuffix();
                }
                else
                {
                    ta.DataAdapter.SelectCommand.CommandText += StringTable.CriteriaSuffix();
                }

                // The id parameter is named by CachedString746, unlike the LocalText649 name used
                // by the other id-based loaders.
                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(uuid));

                ta.DataAdapter.Fill(result);

                return result;
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.LoadOptionalError(), exc);
            }
        }

        /// <summary>
        /// Fills the caller's data set instead of returning a new collection; rows go into the
        /// table named by TargetTableName.
        /// </summary>
        public static void FillRecords(Guid uuid, CreditorRegistryDataSet dataSet)
        {
            TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

            try
            {
                ta.DataAdapter.SelectCommand = ta.UpdateTransferDate;

                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(uuid));

                // Clearing first leaves one mapping, so the result table named SourceTableName is
                // routed to TargetTableName in dataSet.
                ta.DataAdapter.TableMappings.Clear();

                ta.DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.TargetTableName());

                ta.DataAdapter.Fill(dataSet);
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.LoadByIdError(), exc);
            }
        }

        /// <summary>
        /// Fills the caller's data set with rows chosen by payment type, creditor type and a
        /// holding date, and can widen the date condition.
        /// </summary>
        public static void FillByStatus(Guid uuid, byte type, int paymentType, DateTime holdingTime, CreditorRegistryDataSet dataSet, bool anyDate = false)
        {
            TransferStore ta = new TransferStore(ref DbConnectionManager.Connection);

            try
            {
                // 0 uses SelectTransferStatus, 3 uses UpdateTransferAccounts, and 1, 2 and 4 share
                // SelectTransferAccounts; for example paymentType 2 runs SelectTransferAccounts
                // and later adds the payment type parameter with value 2.
                switch (paymentType)
                {
                    case 0:
                        ta.DataAdapter.SelectCommand = ta.SelectTransferStatus;
                        break;
                    case 3:
                        ta.DataAdapter.SelectCommand = ta.UpdateTransferAccounts;
                        break;
                    case 1:
                    case 2:
                    case 4:
                        ta.DataAdapter.SelectCommand = ta.SelectTransferAccounts;
                        break;
                    // Any other paymentType assigns no command here, and the steps below then work
                    // on whatever SelectCommand the adapter already holds.
                    default:
                        break;
                }
                // anyDate rewrites the chosen command text, replacing every occurrence of
                // DateCondition with AnyDateCondition; the holding-date parameter is still added
                // below.
                if (anyDate)
                {
                    ta.DataAdapter.SelectCommand.CommandText = ta.DataAdapter.SelectCommand.CommandText.Replace(StringTable.DateCondition(), StringTable.AnyDateCondition());
                }

                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(uuid));

                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.TypeParameterName(), RecordHelper.ToDbValue(type));

                // Only the three types that share SelectTransferAccounts get the payment type
                // parameter, set to the same number, so types 0 and 3 run without it.
                if (paymentType == 1)
                {
                    DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.PaymentTypeParameterName(), RecordHelper.ToDbValue(1));
                }
                if (paymentType == 2)
                {
                    DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.PaymentTypeParameterName(), RecordHelper.ToDbValue(2));
                }
                if (paymentType == 4)
                {
                    DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.PaymentTypeParameterName(), RecordHelper.ToDbValue(4));
                }

                // Only the date part is passed, so a holdingTime of 14:30 becomes midnight of that
                // same day.
                DbAdapterHelper.AddValueParameter(ta.DataAdapter.SelectCommand, StringTable.HoldingTimeParameterName(), RecordHelper.ToDbValue(holdingTime.Date));

                // Same single mapping as FillRecords, so both methods fill the same target table.
                ta.DataAdapter.TableMappings.Clear();

                ta.DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.TargetTableName());

                ta.DataAdapter.Fill(dataSet);
            }
            catch (Exception exc)
            {
                throw new DataAccessException(StringTable.FillByStatusError(), exc);
            }
        }

        /// <summary>
        /// Builds one address string from five columns: the Primary set when firstAddress is true,
        /// otherwise the Secondary set.
        /// </summary>
        private static string BuildAddressPart(CreditorRegistryDataSet.CreditorRow casedata_row, bool firstAddress)
        {
            if (firstAddress)
            {
                // Null columns read as empty strings; the non-short-circuit & reads all five, and
                // if every one is empty the result is an empty string.
                if (string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn1(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn2(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn3(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn4(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn5(), RecordHelper.AuditKind.NullAsEmpty)))
                {
                    return string.Empty;
                }
                // The second part falls back to AppConfig.Current().ModuleFolderName when empty;
                // for example, with only columns 1 and 3 set, the join receives column 1,
                // ModuleFolderName, column 3 and two empty strings.
                return TextUtils.JoinAddressParts(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn1(), RecordHelper.AuditKind.NullAsEmpty), string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn2(), RecordHelper.AuditKind.NullAsEmpty)) ? AppConfig.Current().ModuleFolderName : RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn2(), RecordHelper.AuditKind.NullAsEmpty), RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn3(), RecordHelper.AuditKind.NullAsEmpty), RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn4(), RecordHelper.AuditKind.NullAsEmpty), RecordHelper.GetRowString(casedata_row, StringTable.PrimaryColumn5(), RecordHelper.AuditKind.NullAsEmpty), false);
            }
            else
            {
                if (string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn1(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn2(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn3(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn4(), RecordHelper.AuditKind.NullAsEmpty)) & string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn5(), RecordHelper.AuditKind.NullAsEmpty)))
                {
                    return string.Empty;
                }
                return TextUtils.JoinAddressParts(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn1(), RecordHelper.AuditKind.NullAsEmpty), string.IsNullOrEmpty(RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn2(), RecordHelper.AuditKind.NullAsEmpty)) ? AppConfig.Current().ModuleFolderName : RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn2(), RecordHelper.AuditKind.NullAsEmpty), RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn3(), RecordHelper.AuditKind.NullAsEmpty), RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn4(), RecordHelper.AuditKind.NullAsEmpty), RecordHelper.GetRowString(casedata_row, StringTable.SecondaryColumn5(), RecordHelper.AuditKind.NullAsEmpty), false);
            }
        }

        /// <summary>
        /// Returns six strings for a creditor row, either from GetRowFields or from the six
        /// RowColumn values.
        /// </summary>
        public static IList<string> GetRowColumns(CreditorRegistryDataSet.CreditorRow casedata_row)
        {
            // When CreditorsCount equals SessionId, the row is formatted by GetRowFields without a
            // contact row.
            if (casedata_row.CreditorsCount == casedata_row.SessionId)
            {
                return GetRowFields(casedata_row, (BankContactCollection.ContactRow)null);
            }
            else
            {
                List<string> fio = new List<string>();

                fio.Add(RecordHelper.GetRowString(casedata_row, StringTable.RowColumn1(), RecordHelper.AuditKind.NullAsEmpty));

                // With Column12 present, exactly one of the second and third items is blanked: the
                // second when AccountId is not the Person2 group Guid, the third when it is; with
                // Column12 null, both are read.
                if (!casedata_row.IsColumn12Null() && casedata_row.AccountId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    fio.Add(string.Empty);
                }
                else
                {
                    fio.Add(RecordHelper.GetRowString(casedata_row, StringTable.RowColumn2(), RecordHelper.AuditKind.NullAsEmpty));
                }

                if (!casedata_row.IsColumn12Null() && casedata_row.AccountId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    fio.Add(string.Empty);
                }
                else
                {
                    fio.Add(RecordHelper.GetRowString(casedata_row, StringTable.RowColumn3(), RecordHelper.AuditKind.NullAsEmpty));
                }

                fio.Add(RecordHelper.GetRowString(casedata_row, StringTable.RowColumn4(), RecordHelper.AuditKind.NullAsEmpty));

                fio.Add(RecordHelper.GetRowString(casedata_row, StringTable.RowColumn5(), RecordHelper.AuditKind.NullAsEmpty));

                fio.Add(RecordHelper.GetRowString(casedata_row, StringTable.RowColumn6(), RecordHelper.AuditKind.NullAsEmpty));

                return fio;
            }
        }

        /// <summary>
        /// Wraps the six strings from GetRowColumns in TextColumns, which reads them by position 0
        /// to 5.
        /// </summary>
        public static TextColumns BuildRecord(CreditorRegistryDataSet.CreditorRow casedata_row)
        {
            return new TextColumns(GetRowColumns(casedata_row));
        }

        /// <summary>
        /// Получает данные о кредиторе
        /// </summary>
        /// <param name="casedata_row">строка данных кредитора</param>
        public static IList<string> GetRowFields(CreditorRegistryDataSet.CreditorRow casedata_row, BankContactCollection.ContactRow crdt = null, IDbTransaction db_transaction = null)
        {
            // Six items are added in a fixed order: status, channel or notes, second address,
            // registration address, variant, built address; TextColumns relies on that order.
            List<string> fields = new List<string>();

            if (casedata_row.IsValue18Null())
            {
                fields.Add(string.Empty);
            }
            else
            {
                fields.Add(casedata_row.Status);
            }

            // Because && binds tighter than ||, the middle branch blanks the field either when
            // Column12 is present with a non-Person2 AccountId, or when Value24, Value25 and
            // Value26 are all null.
            if ((casedata_row.KindCode == 100) && (!casedata_row.IsColumn12Null() && casedata_row.AccountId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)))
            {
                fields.Add(casedata_row.Channel);
            }
            else if (!casedata_row.IsColumn12Null() && casedata_row.AccountId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2) || casedata_row.IsValue24Null() && casedata_row.IsValue25Null() && casedata_row.IsValue26Null())
            {
                fields.Add(string.Empty);
            }
            else
            {
                // Each present value gets its own prefix and a trailing LocalText487 separator,
                // for example Notes and Code giving NotesPrefix+Notes+sep+CodePrefix+Code+sep
                // before trimming.
                string residences = string.Empty;
                if (!casedata_row.IsValue24Null())
                {
                    residences += StringTable.NotesPrefix() + casedata_row.Notes + StringTable.LocalText487();
                }
                if (!casedata_row.IsValue25Null())
                {
                    residences += StringTable.CategoryPrefix() + casedata_row.Category + StringTable.LocalText487();
                }
                if (!casedata_row.IsValue26Null())
                {
                    residences += StringTable.CodePrefix() + casedata_row.Code + StringTable.LocalText487();
                }
                // Removes the trailing separator left by the last appended piece, along with any
                // other trailing commas and spaces.
                residences = residences.TrimEnd(new char[] { ',', ' ' });

                fields.Add(residences);
            }

            // The second address is blanked only for rows whose KindCode is not 100 and whose
            // AccountId is the Person2 group while Column12 is present.
            if (casedata_row.KindCode != 100 && !casedata_row.IsColumn12Null() && casedata_row.AccountId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
            {
                fields.Add(string.Empty);
            }
            else
            {
                fields.Add(BuildAddressPart(casedata_row, false));
            }

            // The registration address starts from the Primary address part and gets extra pieces
            // depending on KindCode.
            System.Text.StringBuilder registrationAddress = new StringBuilder();

            registrationAddress.Append(BuildAddressPart(casedata_row, true));

            if (casedata_row.KindCode != 100)
            {
                // The Source/Origin block opens with SourcePrefix if either value is present and
                // non-empty; a separator goes between them only when both are non-empty.
                if ((!casedata_row.IsValue35Null() && !String.IsNullOrEmpty(casedata_row.Source)) || (!casedata_row.IsValue36Null() && !String.IsNullOrEmpty(casedata_row.Origin)))
                {
                    registrationAddress.Append(StringTable.SourcePrefix());
                    if (!casedata_row.IsValue35Null()) registrationAddress.Append(casedata_row.Source);
                    if (!casedata_row.IsValue36Null() && !String.IsNullOrEmpty(casedata_row.Origin))
                    {
                        if (!casedata_row.IsValue35Null() && !String.IsNullOrEmpty(casedata_row.Source))
                            registrationAddress.Append(StringTable.LocalText487());
                        registrationAddress.Append(casedata_row.Origin);
                    }
                }

                // A present, non-empty Destination is inserted through the DestinationFormat
                // pattern.
                if (!casedata_row.IsValue37Null() && !String.IsNullOrEmpty(casedata_row.Destination))
                {
                    registrationAddress.AppendFormat(StringTable.DestinationFormat(),
                        casedata_row.Destination);
                }
            }

            // For KindCode 100, Provider is appended instead, preceded by LocalText487 only when
            // text already exists and Provider is non-empty.
            if (casedata_row.KindCode == 100)
            {
                if (registrationAddress.Length > 0 & !String.IsNullOrEmpty(casedata_row.Provider))
                {
                    registrationAddress.Append(StringTable.LocalText487());
                }

                registrationAddress.Append(casedata_row.Provider);
            }

            // Trailing spaces and commas are removed so an empty or separator-ended result does
            // not leave stray punctuation.
            fields.Add(registrationAddress.ToString().TrimEnd(new char[] { ' ', ',' }));

            if (casedata_row.IsValue40Null())
            {
                fields.Add(string.Empty);
            }
            else
            {
                fields.Add(casedata_row.Variant);
            }

            // The last item comes from BuildAddress, which returns an empty string for a null row.
            fields.Add(BuildAddress(casedata_row));

            return fields;
        }

        /// <summary>
        /// Получает сформированный адрес.
        /// </summary>
        /// <param name="casedata_row">Строка для получения данных об адресе</param>
        public static string BuildAddress(CreditorRegistryDataSet.CreditorRow casedata_row)
        {
            // A null row yields an empty string instead of throwing.
            if (casedata_row != null)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                // When FlagValue is false, only TextValue7 is used, and only if it is not null.
                if (!casedata_row.FlagValue)
                {
                    if (!casedata_row.IsTextValue7Null())
                    {
                        sb.Append(casedata_row.TextValue7);
                    }
                }
                else
                {
                    // TextValue6 is wrapped in its prefix and suffix only when it still has
                    // characters after trimming.
                    if (!casedata_row.IsTextValue6Null() && casedata_row.TextValue6.Trim().Length > 0)
                    {
                        sb.Append(StringTable.TextValue6Prefix() + casedata_row.TextValue6 + StringTable.TextValue6Suffix());
                    }
                    if (!casedata_row.IsColumn26Null() && !string.IsNullOrEmpty(casedata_row.TextValue1))
                    {
                        sb.Append(casedata_row.TextValue1);
                    }
                    // TextValue5 gets a LocalText487 separator only when TextValue1 was appended
                    // just before it; the TextValue1 check is repeated here for that reason.
                    if (!casedata_row.IsTextValue5Null() && !string.IsNullOrEmpty(casedata_row.TextValue5))
                    {
                        if (!casedata_row.IsColumn26Null() && !string.IsNullOrEmpty(casedata_row.TextValue1))
                        {
                            sb.Append(StringTable.LocalText487() + casedata_row.TextValue5);
                        }
                        else
                        {
                            sb.Append(casedata_row.TextValue5);
                        }
                    }
                    // TextValue4, TextValue3 and TextValue2 each carry their own prefix and are
                    // added in that order.
                    if (!casedata_row.IsTextValue4Null() && !string.IsNullOrEmpty(casedata_row.TextValue4))
                    {
                        sb.Append(StringTable.TextValue4Prefix() + casedata_row.TextValue4);
                    }
                    if (!casedata_row.IsColumn28Null() && !string.IsNullOrEmpty(casedata_row.TextValue3))
                    {
                        sb.Append(StringTable.TextValue3Prefix() + casedata_row.TextValue3);
                    }
                    if (!casedata_row.IsColumn27Null() && !string.IsNullOrEmpty(casedata_row.TextValue2))
                    {
                        sb.Append(StringTable.TextValue2Prefix() + casedata_row.TextValue2);
                    }
                }

                return sb.ToString();
            }
            else
            {
                return string.Empty;
            }
        }
    }
}
