/*
 * Turns one account transaction into a row of an Excel export by merging a procedure summary with
 * transaction, account, contact, creditor claim and procedure rows. The constructor fills every
 * property once, replacing null database columns with empty strings or zero, and hands the derived
 * columns (registry queue, outcome flag, pledge flag, recipient account, payment basis) to private
 * helpers. GetExcelRow then returns thirteen of the properties as an object array in a fixed
 * order.
 */
using OBVEVO.Common;
using OBVEVO.Data;
using static OBVEVO.Data.AccountDS;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.CreditorRegistryDS;
using static OBVEVO.Data.DeptorAccountDS;
using static OBVEVO.Data.ManagerProcedureDS;
using System;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// Строка таблицы в excel файле
    /// </summary>
    public class TransactionExcelRow : GARTARO.Data.CS.Documents.ExportExcel.IExportExcelRow
    {
        /// <summary>
        /// Краткое имя АУ
        /// </summary>
        public string ShortManagerName { get; set; }

        /// <summary>
        /// Краткое имя должника и тип процедуры
        /// </summary>
        public string ShortProcedureName { get; set; }

        /// <summary>
        /// Вердикт
        /// </summary>
        public string Verdict { get; set; }

        /// <summary>
        /// ИНН должника
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// Дата проведения транзакции
        /// </summary>
        public DateTime TransactionDate { get; set; }

        /// <summary>
        /// Дата операции транзакции
        /// </summary>
        public DateTime PaymentDate { get; set; }

        /// <summary>
        /// Очередь реестра
        /// </summary>
        public string RegistryQueue { get; set; }

        /// <summary>
        /// Результат процедуры
        /// </summary>
        public string OutcomeOnProcedure { get; set; }

        /// <summary>
        /// Залоговое имущество
        /// </summary>
        public string IsMortgagedProperty { get; set; }

        /// <summary>
        /// Тип счета
        /// </summary>
        public string AccountTypeName { get; set; }

        /// <summary>
        /// Сумма транзакции
        /// </summary>
        public decimal Amount { get; set; }

        /// <summary>
        /// Счет получателя
        /// </summary>
        public string Account { get; set; }

        /// <summary>
        /// Плательщик
        /// </summary>
        public string Payer { get; set; }

        /// <summary>
        /// Описание
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Основание платежа
        /// </summary>
        public string PaymentJustification { get; set; }

        /// <summary>
        /// procedureInfo, transactionRow and manProcRow are read without null checks, so they must
        /// be supplied. accountRow, debtorAccountRow, contactRow and creditorClaimRow may be null,
        /// which leaves their columns empty.
        /// </summary>
        public TransactionExcelRow(ProcedureInfoModel procedureInfo,
            AccountTransactionRow transactionRow,
            AccountRow accountRow,
            DeptorAccountRow debtorAccountRow,
            ContactRow contactRow,
            CreditorClaimRow creditorClaimRow,
            ManagerProcedureRow manProcRow)
        {
            ShortManagerName = procedureInfo.ShortManagerName;
            // With ShortDebtorName "A" and ShortProcedureType "B" this gives "A, B".
            ShortProcedureName = $"{procedureInfo.ShortDebtorName}, {procedureInfo.ShortProcedureType}";
            TransactionDate = transactionRow.transaction_date;
            PaymentDate = transactionRow.payment_date;
            RegistryQueue = GetRegistryQueue(transactionRow, creditorClaimRow);
            OutcomeOnProcedure = GetOutcomeOnProcedure(transactionRow, creditorClaimRow);
            IsMortgagedProperty = GetIsMortgagedProperty(creditorClaimRow);
            // A missing account row and a null account_name both give an empty type name.
            AccountTypeName = accountRow?.account_name ?? string.Empty;
            // A null amount becomes 0, so a missing sum looks the same as a zero sum in the sheet.
            Amount = transactionRow.IsamountNull() ? 0 : transactionRow.amount;
            Account = GetAccount(debtorAccountRow, contactRow);
            Payer = transactionRow.IspayerNull() ? string.Empty : transactionRow.payer;
            Description = transactionRow.IscategoryNull() ? string.Empty : transactionRow.category;
            PaymentJustification = GetPaymentJustification(transactionRow);
            INN = procedureInfo.DebtorINN;
            Verdict = manProcRow.Isverdict_idNull() ? string.Empty : manProcRow.verdict_id;
        }

        /// <summary>
        /// Needs both rows; if either is missing the account column stays empty.
        /// </summary>
        private string GetAccount(DeptorAccountRow deptorAccountRow, ContactRow contactRow)
        {
            if (contactRow == null || deptorAccountRow == null)
            {
                return string.Empty;
            }

            // Uses the contact's short name when it is set and non-empty, otherwise the last name,
            // then a space and the account number. For example, an empty short name, last name "L"
            // and account "123" give "L 123".
            return $"{((!contactRow.IsshortnameNull() && !string.IsNullOrEmpty(contactRow.shortname)) ? contactRow.shortname : contactRow.lastname)} {deptorAccountRow.account}";
        }
        private string GetRegistryQueue(AccountTransactionRow transactionRow, CreditorClaimRow creditorClaimRow)
        {
            if (creditorClaimRow != null)
            {
                // The stored queue value is shifted down by 10 before display, so a _queue of 13
                // is shown as "3".
                return (creditorClaimRow._queue - 10).ToString();
            }
            return string.Empty;
        }

        private string GetOutcomeOnProcedure(AccountTransactionRow transactionRow, CreditorClaimRow creditorClaimRow)
        {
            // Only income transactions get a Yes/No answer; every other transaction type leaves
            // the column empty.
            if (transactionRow.transaction_type == (int)GARTARO.Domain.AccountTransactionType.Income)
            {
                // A null flag on an income transaction counts as "Нет", the same as false.
                if (transactionRow.Isis_outcome_on_procedureNull())
                {
                    return "Нет";
                }
                if (transactionRow.is_outcome_on_procedure)
                {
                    return "Да";
                }
                return "Нет";
            }
            return string.Empty;
        }

        private string GetIsMortgagedProperty(CreditorClaimRow creditorClaimRow)
        {
            // All three conditions must hold. Because && short-circuits, the count lookup by
            // claim_id runs only for a claim that exists and is marked as pledged, and that claim
            // must have at least one linked item.
            if (creditorClaimRow != null && creditorClaimRow.is_mortgaged_property && ItemListCreditorClaim.BO.ItemListCreditorClaimBO.GetCountByClaimId(creditorClaimRow.claim_id) > 0)
            {
                return "Да";
            }
            return string.Empty;
        }

        private string GetPaymentJustification(AccountTransactionRow transactionRow)
        {
            // When no payment basis is stored, one is built from the document number, document
            // type, subcategory, notes and transaction date. Each null field is passed on as an
            // empty string.
            if (transactionRow.Ispayment_basingNull())
            {
                var docnum = transactionRow.IsdocnumNull() ? string.Empty : transactionRow.docnum;
                var doctype = transactionRow.IsdoctypeNull() ? string.Empty : transactionRow.doctype;
                var subcategory = transactionRow.IssubcategoryNull() ? string.Empty : transactionRow.subcategory;
                var notes = transactionRow.IsnotesNull() ? string.Empty : transactionRow.notes;
                // ToShortDateString formats the date according to the current culture.
                var transDate = transactionRow.Istransaction_dateNull() ? string.Empty : transactionRow.transaction_date.ToShortDateString();

                // An empty subcategory is replaced by the category, so the built basis still
                // carries a description.
                if (string.IsNullOrEmpty(subcategory))
                {
                    subcategory = transactionRow.IscategoryNull() ? string.Empty : transactionRow.category;
                }

                return AccountTransactionBO.GetAutoBasingInfo(docnum, doctype, subcategory, notes, transDate, false);
            }

            // A stored payment basis takes priority over the built one and is returned unchanged.
            return transactionRow.payment_basing;
        }

        public object[] GetExcelRow()
        {
            // The order of the elements sets the column order, so reordering them moves values
            // into other columns. The dates and the amount stay typed as DateTime and decimal
            // instead of being converted to text.
            return new object[]
            {
                ShortManagerName, //краткое имя АУ
                ShortProcedureName, //краткое имя должника и тип процедуры
                TransactionDate, // дата проведения транзакции
                PaymentDate, // дата операции транзакции             
                RegistryQueue, // очередь реестра
                OutcomeOnProcedure, // результат процедуры
                IsMortgagedProperty, // залоговое имущество
                AccountTypeName, // тип счета
                Amount, // сумма транзакции
                Account, // счет получателя
                Payer, // плательщик
                Description, // описание
                PaymentJustification, // основание платежа                
            };
        }
    }
}
