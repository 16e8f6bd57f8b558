/*
 * Extension methods that turn data rows into log text. Each method chooses its branch by testing
 * the runtime type of item against a fixed list of row types. GetActionText adds a source label to
 * the action's database value. DescribeChange compares a row with its previous state and falls
 * back to GetLogText when no previous state is given. AppendWithSeparator joins such texts in one
 * StringBuilder.
 */
using System.Linq;
using System.Text;
using System.Windows.Forms;
using App.Resources;
using CreditorRegistry;
using OBVEVO.Domain.Logs;

namespace App.Audit
{
    static class LogTextExtensions
    {
        #region Публичные методы
        /// <summary>
        /// Unknown row types and an empty label both fall back to the bare database value of
        /// action; otherwise the value and the label are combined through the bI() format.
        /// </summary>
        internal static string GetActionText<T>(this T item, ActionType action) where T : class
        {
            string source;

            //Определяем источник действия для проставления к действию.
            if (item is DocumentDataSet.DocumentRow)
                source = StringTable.cgm();
            else if (item is DataSync.R.ContractLink)
                source = StringTable.cgN();
            else if (item is DebtAccount.ItemListRow)
                source = StringTable.cgn();
            else if (item is DebtorsDataSet.DebtorsRow)
                source = StringTable.cgO();
            else if (item is AccountSet.AccountEntry)
                source = StringTable.cgo();
            else if (item is DataSync.DebtorBankCardDataSet.DebtorBankCardRow)
                source = StringTable.cgP();
            else if (item is ManagerProcedureDataSet.ManagerProcedureRow)
                source = StringTable.cgp();
            else
                return action.GetDatabaseValue();

            if (string.IsNullOrEmpty(source))
                return action.GetDatabaseValue();
            else
                return string.Format(StringTable.bI(), action.GetDatabaseValue(), source);
        }

        /// <summary>
        /// Возвращает описание изменений записи; если предыдущее значение не передано, возвращает описание самой записи
        /// </summary>
        internal static string DescribeChange<T>(this T item, T previous = null) where T : class
        {
            if (previous == null)
                return item.GetLogText();

            // Each branch casts through object because C# does not allow a type parameter to be
            // cast straight to a class type. previous is cast with as, so a previous row of a
            // different type reaches the describer as null.
            if (item is DebtAccount.ItemListRow)
                return ChangeDescriber.DescribeItemChanges((DebtAccount.ItemListRow)((object)item), (object)previous as DebtAccount.ItemListRow);
            else if (item is DebtorsDataSet.DebtorsRow)
                return ChangeDescriber.DescribeDebtChanges((DebtorsDataSet.DebtorsRow)((object)item), (object)previous as DebtorsDataSet.DebtorsRow);
            else if (item is AccountSet.AccountEntry)
                return ChangeDescriber.DescribeCaseChanges((AccountSet.AccountEntry)((object)item), (object)previous as AccountSet.AccountEntry);
            else if (item is DataSync.DebtorBankCardDataSet.DebtorBankCardRow)
                return ChangeDescriber.DescribePartyChanges((DataSync.DebtorBankCardDataSet.DebtorBankCardRow)((object)item), (object)previous as DataSync.DebtorBankCardDataSet.DebtorBankCardRow);
            else if (item is ManagerProcedureDataSet.ManagerProcedureRow)
                return ChangeDescriber.DescribeOwnershipChanges((ManagerProcedureDataSet.ManagerProcedureRow)((object)item), (object)previous as ManagerProcedureDataSet.ManagerProcedureRow);

            // Document rows and contract links have no change describer here, so for them, and for
            // any unknown type, a change comes back as an empty string, even though GetLogText can
            // describe those rows.
            return string.Empty;
        }

        /// <summary>
        /// Возвращает значение действия в зависимости от его типа.
        /// </summary>
        internal static string GetLogText<T>(this T item) where T : class
        {
            // Covers the same types as DescribeChange plus DocumentRow and ContractLink; each type
            // goes to its own ChangeDescriber method, and any other type yields an empty string.
            if (item is DocumentDataSet.DocumentRow)
                return ChangeDescriber.DescribeContactDetail((DocumentDataSet.DocumentRow)((object)item));
            else if (item is DataSync.R.ContractLink)
                return ChangeDescriber.DescribeContractLink((DataSync.R.ContractLink)((object)item));
            if (item is DebtAccount.ItemListRow)
                return ChangeDescriber.DescribeItem((DebtAccount.ItemListRow)((object)item));
            else if (item is DebtorsDataSet.DebtorsRow)
                return ChangeDescriber.DescribeDebt((DebtorsDataSet.DebtorsRow)((object)item));
            else if (item is AccountSet.AccountEntry)
                return ChangeDescriber.DescribeCase((AccountSet.AccountEntry)((object)item));
            else if (item is DataSync.DebtorBankCardDataSet.DebtorBankCardRow)
                return ChangeDescriber.DescribeParty((DataSync.DebtorBankCardDataSet.DebtorBankCardRow)((object)item));
            else if (item is ManagerProcedureDataSet.ManagerProcedureRow)
                return ChangeDescriber.DescribeOwnership((ManagerProcedureDataSet.ManagerProcedureRow)((object)item));

            return string.Empty;
        }

        /// <summary>
        /// Добавляет в конец строки значения строковый шаблон с новой строки.
        /// </summary>
        internal static void AppendWithSeparator(this StringBuilder builder, string format, params object[] args)
        {
            // The LocalText487() separator goes only between entries, so the first append adds
            // none: appending "a" then "b" gives "a", separator, "b".
            if (builder.Length > 0)
                builder.Append(StringTable.LocalText487());

            builder.AppendFormat(format, args);
        }

        #endregion Публичные методы
    }
}
