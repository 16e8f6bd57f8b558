/*
 * Builds text for action-log entries about data rows by testing the row's runtime type against a
 * fixed set of typed DataSet row classes. GetLogDescription joins the action type's database value
 * with a fixed label for the matched row type. GetEditLogDescription and
 * GetNewOrDeleteLogDescription pass the row to the ActionLogHelper overload for its type, and the
 * edit path falls back to the new-or-delete path when no old row is given. Rows of unlisted types
 * get the bare action value or an empty string. AppendSeparated joins formatted fragments with
 * commas.
 */
using GARTARO.Data.CS.ActionLog.Controllers;
using OBVEVO.Domain.Logs;

namespace BankStatementImport
{
    internal static class LogDescriptionHelper
    {
        /// <summary>
        /// The type tests run in this order: DocumentRow, ActionDocumentRow, ItemListRow,
        /// DeptorsDebtRow, DeptorAccountRow, DebtorBankCardRow, ManagerProcedureRow. The first
        /// match picks the label. A row of none of these types returns the action value alone, and
        /// so does a null row, because it fails every test.
        /// </summary>
        internal static string GetLogDescription<T>(this T row, OBVEVO.Domain.Logs.ActionType actionType) where T : class
        {
            string text;
            if (!(row is OBVEVO.Data.DocumentDS.DocumentRow))
            {
                if (!(row is OBVEVO.Data.ActionDocumentDS.ActionDocumentRow))
                {
                    if (!(row is OBVEVO.Data.ItemListDS.ItemListRow))
                    {
                        if (!(row is OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow))
                        {
                            if (!(row is OBVEVO.Data.DeptorAccountDS.DeptorAccountRow))
                            {
                                if (!(row is OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow))
                                {
                                    if (!(row is OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow))
                                    {
                                        return actionType.GetDatabaseValue();
                                    }
                                    text = "\u0421\u0432\u043e\u0439\u0441\u0442\u0432\u0430 \u043f\u0440\u043e\u0446\u0435\u0434\u0443\u0440\u044b";
                                }
                                else
                                {
                                    text = "\u0411\u0430\u043d\u043a\u043e\u0432\u0441\u043a\u0430\u044f \u043a\u0430\u0440\u0442\u0430";
                                }
                            }
                            else
                            {
                                text = "\u0411\u0430\u043d\u043a\u043e\u0432\u0441\u043a\u0438\u0439 \u0441\u0447\u0435\u0442";
                            }
                        }
                        else
                        {
                            text = "\u0414\u0435\u0431\u0438\u0442\u043e\u0440\u0441\u043a\u043e\u0439 \u0437\u0430\u0434\u043e\u043b\u0436\u0435\u043d\u043d\u043e\u0441\u0442\u0438";
                        }
                    }
                    else
                    {
                        text = "\u041e\u0431\u044a\u0435\u043a\u0442 \u043a\u043e\u043d\u043a\u0443\u0440\u0441\u043d\u043e\u0439 \u043c\u0430\u0441\u0441\u044b";
                    }
                }
                else
                {
                    text = "\u0421\u043e\u043f\u0440\u043e\u0432\u043e\u0434\u0438\u0442\u0435\u043b\u044c\u043d\u044b\u0439 \u0434\u043e\u043a\u0443\u043c\u0435\u043d\u0442 \u043a \u043c\u0435\u0440\u043e\u043f\u0440\u0438\u044f\u0442\u0438\u044e";
                }
            }
            else
            {
                text = "\u0428\u0430\u0431\u043b\u043e\u043d";
            }
            if (string.IsNullOrEmpty(text))
            {
                return actionType.GetDatabaseValue();
            }
            // The action value comes first, then a single space, then the label. An action value A
            // and a label L give "A L".
            return string.Format("{0} {1}", actionType.GetDatabaseValue(), text);
        }

        /// <summary>
        /// A null oldRow, which is the default, makes the edit read like a creation or deletion.
        /// Otherwise the first type test on row that matches picks the ActionLogHelper overload.
        /// The old row is cast with as, so an old row of a different type arrives there as null.
        /// DocumentRow and ActionDocumentRow have no edit branch, so once an old row is given they
        /// return an empty string, as unknown types do.
        /// </summary>
        internal static string GetEditLogDescription<T>(this T row, T oldRow = null) where T : class
        {
            if (oldRow == null)
            {
                return row.GetNewOrDeleteLogDescription();
            }
            if (row is OBVEVO.Data.ItemListDS.ItemListRow itemListRow)
            {
                return ActionLogHelper.GetEditLogDescriptionText(itemListRow, oldRow as OBVEVO.Data.ItemListDS.ItemListRow);
            }
            if (row is OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow deptorsDebtRow)
            {
                return ActionLogHelper.GetEditLogDescriptionText(deptorsDebtRow, oldRow as OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow);
            }
            if (row is OBVEVO.Data.DeptorAccountDS.DeptorAccountRow deptorAccountRow)
            {
                return ActionLogHelper.GetEditLogDescriptionText(deptorAccountRow, oldRow as OBVEVO.Data.DeptorAccountDS.DeptorAccountRow);
            }
            if (row is OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow debtorBankCardRow)
            {
                return ActionLogHelper.GetEditLogDescriptionText(debtorBankCardRow, oldRow as OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow);
            }
            if (row is OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
            {
                return ActionLogHelper.GetEditLogDescriptionText(managerProcedureRow, oldRow as OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow);
            }
            return string.Empty;
        }

        /// <summary>
        /// Uses the same type order as GetLogDescription, and each matched row goes to the
        /// new-or-delete overload for its type. Any other type, null included, returns an empty
        /// string.
        /// </summary>
        internal static string GetNewOrDeleteLogDescription<T>(this T row) where T : class
        {
            if (row is OBVEVO.Data.DocumentDS.DocumentRow documentRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(documentRow);
            }
            if (row is OBVEVO.Data.ActionDocumentDS.ActionDocumentRow actionDocumentRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(actionDocumentRow);
            }
            if (row is OBVEVO.Data.ItemListDS.ItemListRow itemListRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(itemListRow);
            }
            if (row is OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow deptorsDebtRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(deptorsDebtRow);
            }
            if (row is OBVEVO.Data.DeptorAccountDS.DeptorAccountRow deptorAccountRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(deptorAccountRow);
            }
            if (row is OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow debtorBankCardRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(debtorBankCardRow);
            }
            if (row is OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
            {
                return ActionLogHelper.GetNewOrDeleteLogDescriptionText(managerProcedureRow);
            }
            return string.Empty;
        }

        /// <summary>
        /// Every fragment except the first gets a ", " in front, so appending "a" and then "b"
        /// gives "a, b". The check is on builder length, so a builder that already holds other text
        /// also gets a separator before its first fragment.
        /// </summary>
        internal static void AppendSeparated(this System.Text.StringBuilder builder, string format, params object[] args)
        {
            if (builder.Length > 0)
            {
                builder.Append(", ");
            }
            builder.AppendFormat(format, args);
        }
    }
}
