/*
 * Turns one bank statement row into a display model: a color, sometimes a second chart color, and
 * a Russian message saying what will happen to the operation. GetStatusMessage branches on the
 * action the user chose for the row. A row with no chosen action goes to isDontWorry, which
 * branches on the row's join status instead and reuses the same builders as the explicit actions.
 * The builders only read the row's category, sub-category, contact name, linked outcome id, stored
 * linked sum and statement sum, and never change the row. Several action and status combinations
 * end in null, so callers must cope with a missing model.
 */
using GARTARO.Data.CS.ImportBankStatement.Model;
using App.Contacts;
using App.DebtorContacts;
using BuildingData;
using System;
using System.Text;

namespace App.Procedures
{
    /// <summary>
    /// Презентер для комментариев операций
    /// </summary>
    class OperationStatusFormatter
    {
        /// <summary>
        /// Получить модель отображения для операции
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операций</returns>
        public static OperationDescribeModel GetStatusMessage(BankStatementRow statementRow)
        {
            // The user's chosen action picks the builder first. The join status is then consulted
            // inside GetIgnoreOperationModel and GetAddNewOperation, or in isDontWorry when
            // nothing was chosen.
            switch (statementRow.SelectedAction)
            {
                case OperationActions.Confirmed:
                    return GetConfirmOperationModel(statementRow);
                case OperationActions.CreateCurClaimPayment:
                    return GetPaidCurrentClaim(statementRow);
                case OperationActions.IgnoreOperation:
                    return GetIgnoreOperationModel(statementRow);
                case OperationActions.AddNewOperation:
                    return GetAddNewOperation(statementRow);
                // NotSelected shares the default branch, so any other action value is also
                // described by its join status rather than left without a message.
                case OperationActions.NotSelected:
                default:
                    return isDontWorry(statementRow);
            }
        }

        /// <summary>
        /// Получить модель отображения для операции
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операций</returns>
        private static OperationDescribeModel isDontWorry(BankStatementRow statementRow)
        {
            // This prefix, extended by the optional contact and category, is used only for the
            // green text of duplicate rows. Every other status below returns a text built
            // elsewhere.
            string comment = "Не беспокоиться: запись уже учтена ранее";

            StringBuilder stb = new StringBuilder();
            stb.Append(comment);

            if(!string.IsNullOrEmpty(statementRow.ContactName))
            {
                // Example: contact "A" and category "B" give "Не беспокоиться: запись уже учтена
                // ранее с контрагентом A, как \"B\"". Empty parts are skipped, leaving just the
                // prefix.
                stb.AppendFormat(" с контрагентом {0}", statementRow.ContactName);
            }

            if (!string.IsNullOrEmpty(statementRow.Category))
            {
                stb.AppendFormat(", как \"{0}\"", statementRow.Category);
            }

            // For a row with no chosen action, the join status decides the message. A single
            // matched claim or outcome is shown as if the user had confirmed it. Several matches
            // or an unknown contact are shown in red as ignored until clarified. A missing type or
            // source gets the yellow prompts.
            switch (statementRow.Status)
            {
                case JoinIssueKind.DuplicateOutcome:
                case JoinIssueKind.DuplicateIncome:
                        return new OperationDescribeModel(PrimaryColor.Green, stb.ToString());
                case JoinIssueKind.OneCurClaimJoin:
                        return GetPaidCurrentClaim(statementRow);
                case JoinIssueKind.ManyCurClaimsJoin:
                        return new OperationDescribeModel(PrimaryColor.Red, "Игнорировать расход: требуется уточнить, какое из запланированных текущих требований нужно погасить");
                case JoinIssueKind.OneOutcomeJoin:
                        return GetConfirmOperationModel(statementRow);
                case JoinIssueKind.ManyOutcomesJoin:
                        return new OperationDescribeModel(PrimaryColor.Red, "Игнорировать расход: требуется уточнить, какой из запланированных расходов подтверждается");
                case JoinIssueKind.OutcomeWithoutType:
                        return GetOutcomeDetailsMissing(statementRow);
                case JoinIssueKind.IncomeWithoutCategory:
                        return GetIncomeSourceMissing(statementRow);
                case JoinIssueKind.OutcomeContactNotFound:
                        return new OperationDescribeModel(PrimaryColor.Red, "Игнорировать расход: требуется уточнить контрагента, вид и цель расходов");
                case JoinIssueKind.IncomeContactNotFound:
                        return new OperationDescribeModel(PrimaryColor.Red, "Игнорировать поступление: требуется уточнить контрагента и источник поступления");
                // Any status not listed yields null rather than a fallback message.
                default:
                        return null;
            }
        }

        /// <summary>
        /// Получить модель отображения для операции подтверждения расхода
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel GetConfirmOperationModel(BankStatementRow statementRow)
        {
            var modelText = new StringBuilder();

            modelText.Append("Подтвердить расход");

            // The amount note is added only when the row is linked to an outcome id, the stored
            // linked sum is not null, and that sum is strictly larger than the statement sum.
            // Equal or smaller stored sums add nothing.
            if (statementRow.ConnectedOutcomeId != Guid.Empty)
            {
                if(statementRow.ConnectedSumInDB != null)
                {
                    if (statementRow.ConnectedSumInDB.Value > statementRow.Sum)
                    {
                        // Example: stored 1500 and statement 1000 append " с суммой 1,500.00 руб.
                        // на сумму 1,000.00 руб.". The N2 format uses the current culture's
                        // separators.
                        modelText.AppendFormat(" с суммой {0:N2} руб. на сумму {1:N2} руб.",
                            statementRow.ConnectedSumInDB.Value, statementRow.Sum);
                    }
                }
            }

            // Category and sub-category are appended independently, so either may appear without
            // the other. Example: only a sub-category gives "Подтвердить расход, цель: X".
            if (!string.IsNullOrEmpty(statementRow.Category))
            {
                modelText.AppendFormat(", вид расхода: {0}", statementRow.Category);
            }

            if (!string.IsNullOrEmpty(statementRow.SubCategory))
            {
                modelText.AppendFormat(", цель: {0}", statementRow.SubCategory);
            }

            return new OperationDescribeModel(PrimaryColor.Blue, modelText.ToString().Trim());
        }

        /// <summary>
        /// Получить модель отображения для операции оплаты текущего требования
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel GetPaidCurrentClaim(BankStatementRow statementRow)
        {
            var modelText = new StringBuilder();

            modelText.Append("Погасить текущее требование");

            // The sum note here uses the reverse of the check in GetConfirmOperationModel: it is
            // added only when ConnectedOutcomeId is empty. With the same stored 1500 and statement
            // 1000, the same sentence is appended.
            if (statementRow.ConnectedOutcomeId == Guid.Empty)
            {
                if (statementRow.ConnectedSumInDB != null)
                {
                    if (statementRow.ConnectedSumInDB.Value > statementRow.Sum)
                    {
                        modelText.AppendFormat(" с суммой {0:N2} руб. на сумму {1:N2} руб.",
                            statementRow.ConnectedSumInDB.Value, statementRow.Sum);
                    }
                }
            }

            if (!string.IsNullOrEmpty(statementRow.Category))
            {
                modelText.AppendFormat(", вид расхода: {0}", statementRow.Category);
            }

            if (!string.IsNullOrEmpty(statementRow.SubCategory))
            {
                modelText.AppendFormat(", цель: {0}", statementRow.SubCategory);
            }

            return new OperationDescribeModel(PrimaryColor.Blue, modelText.ToString().Trim());
        }

        /// <summary>
        /// Получить модель отображения для игнорируемой операции
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel GetIgnoreOperationModel(BankStatementRow statementRow)
        {
            string comment = "Не беспокоиться: запись уже учтена ранее";

            // The builder is read only by the duplicate cases; every other status returns a fixed
            // text.
            StringBuilder stb = new StringBuilder(comment);

            if (!string.IsNullOrEmpty(statementRow.Category))
            {
                stb.AppendFormat(", как \"{0}\"", statementRow.Category);
            }

            // A cancelled action is shown violet with a red chart color. Each text names what the
            // row's status would otherwise have confirmed or registered. Duplicate rows keep the
            // green wording used by isDontWorry.
            switch (statementRow.Status)
            {
                case JoinIssueKind.OneOutcomeJoin:
                case JoinIssueKind.ManyOutcomesJoin:
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Red, "Игнорировать расход: подтверждение расхода отменено");
                case JoinIssueKind.OneCurClaimJoin:
                case JoinIssueKind.ManyCurClaimsJoin:
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Red, "Игнорировать расход: подтверждение текущего требования отменено");
                case JoinIssueKind.OutcomeWithoutType:
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Red, "Игнорировать расход: регистрация расхода отменена");
                case JoinIssueKind.OutcomeContactNotFound:
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Red, "Игнорировать расход: регистрация контрагента и оплаты отменена");
                case JoinIssueKind.IncomeWithoutCategory:
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Red, "Игнорировать поступление: регистрация поступления отменена");
                case JoinIssueKind.IncomeContactNotFound:
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Red, "Игнорировать поступление: регистрация контрагента и поступления отменена");
                case JoinIssueKind.DuplicateOutcome:
                case JoinIssueKind.DuplicateIncome:
                    return new OperationDescribeModel(PrimaryColor.Green, stb.ToString());
                default:
                    return null;
            }
        }

        /// <summary>
        /// Получить модель отображения для операции разнесения
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel GetAddNewOperation(BankStatementRow statementRow)
        {
            // Adding a new operation is described per status. Outcome and claim statuses get a
            // registration line at once. Missing-type and missing-source statuses first check
            // whether the user has now filled in the needed fields.
            switch (statementRow.Status)
            {
                case JoinIssueKind.OneOutcomeJoin:
                case JoinIssueKind.ManyOutcomesJoin:
                case JoinIssueKind.OutcomeContactNotFound:
                case JoinIssueKind.OneCurClaimJoin:
                case JoinIssueKind.ManyCurClaimsJoin:
                    StringBuilder stb = new StringBuilder();
                    // Only OutcomeContactNotFound inserts the contact wording. Example: that
                    // status with category "A" and sub-category "B" gives "Зарегистрировать
                    // контрагента и расход: A, цель: B". Other statuses give "Зарегистрировать
                    // расход: A, цель: B".
                    stb.AppendFormat("Зарегистрировать{0} расход:", 
                        statementRow.Status == JoinIssueKind.OutcomeContactNotFound ? " контрагента и" : "");
                    // Category is appended without a check, so an empty one leaves the text ending
                    // after the colon and a space.
                    stb.AppendFormat(" {0}", statementRow.Category);
                    if (!string.IsNullOrEmpty(statementRow.SubCategory))
                    {
                        stb.AppendFormat(", цель: {0}", statementRow.SubCategory);
                    }
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Black, stb.ToString());
                case JoinIssueKind.OutcomeWithoutType:
                    // A row that had no type registers as a plain outcome only if both fields are
                    // filled now; otherwise it keeps the yellow prompt.
                    return isFullOutcome(statementRow);
                case JoinIssueKind.IncomeWithoutCategory:
                    return isFullIncome(statementRow);
                case JoinIssueKind.IncomeContactNotFound:
                    // Category is inserted unchecked here as well, so the text is built even when
                    // no source was chosen.
                    string text = string.Format("Зарегистрировать контрагента и поступление: {0}", statementRow.Category);
                    return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Black, text);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Проверка полноты данных для вида и цели расхода
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel isFullOutcome(BankStatementRow statementRow)
        {
            // Both category and sub-category must be present for the violet registration text.
            // Otherwise GetOutcomeDetailsMissing names what is still missing.
            if (!string.IsNullOrEmpty(statementRow.Category) && !string.IsNullOrEmpty(statementRow.SubCategory))
            {
                StringBuilder stb = new StringBuilder();
                stb.Append("Зарегистрировать расход:");
                stb.AppendFormat(" {0}", statementRow.Category);
                if (!string.IsNullOrEmpty(statementRow.SubCategory))
                {
                    stb.AppendFormat(", цель: {0}", statementRow.SubCategory);
                }
                return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Black, stb.ToString());
            }
            return GetOutcomeDetailsMissing(statementRow);
        }

        /// <summary>
        /// Получить модель отображения для расхода без указанного вида или цели
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel GetOutcomeDetailsMissing(BankStatementRow statementRow)
        {
            // Checks run from most to least missing: both empty, then category empty, and anything
            // left is reported as a missing sub-category. Example: category "A" with an empty
            // sub-category reaches the last return.
            if (string.IsNullOrEmpty(statementRow.Category) && string.IsNullOrEmpty(statementRow.SubCategory))
            {
                return new OperationDescribeModel(PrimaryColor.Yellow, "Зарегистрировать расход: вид и цель расхода не указаны");
            }

            if (string.IsNullOrEmpty(statementRow.Category))
            {
                return new OperationDescribeModel(PrimaryColor.Yellow, "Зарегистрировать расход: вид расхода не указан");
            }

            return new OperationDescribeModel(PrimaryColor.Yellow, "Зарегистрировать расход: цель расхода не указана");
        }

        /// <summary>
        /// Проверка полноты данных для источника поступления
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel isFullIncome(BankStatementRow statementRow)
        {
            // Income needs only a category, because no sub-category is checked for it. Example:
            // category "A" gives "Зарегистрировать поступление: A".
            if (!string.IsNullOrEmpty(statementRow.Category))
            {
                string text = string.Format("Зарегистрировать поступление: {0}", statementRow.Category);
                return new OperationDescribeModel(PrimaryColor.Violet, ChartColor.Black, text);
            }
            return GetIncomeSourceMissing(statementRow);
        }

        /// <summary>
        /// Получить модель отображения для поступления без указанного источника
        /// </summary>
        /// <param name="statementRow">Выбранная строка</param>
        /// <returns>Модель отображения для операции</returns>
        private static OperationDescribeModel GetIncomeSourceMissing(BankStatementRow statementRow)
        {
            // The message is constant; the row parameter only keeps the signature in line with the
            // other builders.
            return new OperationDescribeModel(PrimaryColor.Yellow, "Зарегистрировать поступление: источник поступления не указан");
        }
    }
}
