/*
 * Turns the current row of a data reader into an AccountRequisitesInfo by matching column names,
 * so any query that exposes these aliases can use it whatever its column order. Bank fields go
 * into BankInfo, and receiver fields go onto the info object itself. Columns with other names are
 * ignored, and NULL text becomes an empty string.
 */
using System;
using System.Data;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Data
{
    internal static class DebtorAccountDBOHelper
    {
        internal static AccountRequisitesInfo GetAccountRequisitesInfo(this IDataReader reader)
        {
            // BankInfo is created up front, so the cases below that cast it to OrganizationInfo
            // always have an object to fill.
            var info = new AccountRequisitesInfo {BankInfo = new BankOrganizationInfo()};

            // Reads only the row the reader currently points at, so the caller must already have
            // called Read.
            for (var i = 0; i < reader.FieldCount; i++)
            {
                string fName = reader.GetName(i);
                try
                {
                    switch (fName)
                    {
                        case "account":
                            info.AccountNumber = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "correspond_account":
                            info.CorrespondAccount = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "stitle":
                            ((OrganizationInfo)info.BankInfo).ShortTitle = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "title":
                            ((OrganizationInfo)info.BankInfo).Title = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "bik":
                            // BIK is set through BankInfo directly, with no cast.
                            info.BankInfo.BIK = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "bank_inn":
                            ((OrganizationInfo)info.BankInfo).INN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;

                        //ReceiverInfo
                        case "receiver_name":
                            info.ReceiverName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        case "receiver_inn":
                            // receiver_inn fills the top-level INN, which is separate from the
                            // bank's INN stored under bank_inn.
                            info.INN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
                            break;
                        default:
                            break;
                    }
                }
                catch (Exception exc)
                {
                    // Wraps any read error with the name of the column that caused it, for example
                    // GetString on a column that holds no text.
                    throw new Exception($"Ошибка при обработке поля \"{fName}\": {exc.Message}", exc);
                }
            }

            // Never returns null; a row with none of these columns gives an info object whose
            // fields keep their defaults.
            return info;
        }
    }
}
