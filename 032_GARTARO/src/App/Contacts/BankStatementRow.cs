/*
 * Holds one bank statement operation as a mutable record. It keeps the data read from the
 * statement (sum, dates, counterparty name and INN, purpose) next to the choices made about that
 * data (status, selected action, category, linked contact, claim and transaction ids). Every
 * property is a plain get/set over its own backing field, with no validation or change
 * notification, so any value is stored as given, including null strings and Guid.Empty ids. The
 * confirmation form edits a model's row and then writes it back into the list entry through
 * CopyFrom.
 */
using System;
using System.Collections.Generic;
using GARTARO.Data.CS.ImportBankStatement.Model;
using App.DebtorContacts;

namespace App.Contacts
{
    /// <summary>
    /// Колонка
    /// </summary>
    class BankStatementRow
    {
        /// <summary>
        /// Флаг доходная ли операция
        /// </summary>
        private bool _isIncome = false;
        /// <summary>
        /// Defaults to false. The confirmation form reads it to choose between the income and
        /// outcome views, and to decide whether ConnectedOutcomeId is cleared.
        /// </summary>
        public bool IsIncome
        {
            set
            {
                _isIncome = value;
            }
            get
            {
                return _isIncome;
            }
        }

        /// <summary>
        /// Раздел в документе
        /// </summary>
        private string _DocumentSection;
        public string DocumentSection
        {
            set
            {
                _DocumentSection = value;
            }
            get
            {
                return _DocumentSection;
            }
        }

        /// <summary>
        /// Номер документа
        /// </summary>
        private string _Number;
        public string Number
        {
            set
            {
                _Number = value;
            }
            get
            {
                return _Number;
            }
        }

        /// <summary>
        /// Сумма
        /// </summary>
        private decimal _Sum;
        /// <summary>
        /// The form adds Sum to, or subtracts it from, the shared totals kept per transaction and
        /// per claim when the row's link changes. For example, linking a row of 100 adds 100 to
        /// that id's total.
        /// </summary>
        public decimal Sum
        {
            set
            {
                _Sum = value;
            }
            get
            {
                return _Sum;
            }
        }

        /// <summary>
        /// Дата документа
        /// </summary>
        private DateTime _PaymentDate;
        public DateTime PaymentDate
        {
            set
            {
                _PaymentDate = value;
            }
            get
            {
                return _PaymentDate;
            }
        }

        /// <summary>
        /// Дата выписки
        /// </summary>
        private DateTime _DocDate;
        public DateTime DocDate
        {
            set
            {
                _DocDate = value;
            }
            get
            {
                return _DocDate;
            }
        }

        /// <summary>
        /// Наименование контрагента
        /// </summary>
        private string _DocumentContactName;
        /// <summary>
        /// The form matches rows on this name together with DocumentContactINN using exact string
        /// equality, so two null names also match.
        /// </summary>
        public string DocumentContactName
        {
            set
            {
                _DocumentContactName = value;
            }
            get
            {
                return _DocumentContactName;
            }
        }

        /// <summary>
        /// ИНН контрагента
        /// </summary>
        private string _DocumentContactINN;
        public string DocumentContactINN
        {
            set
            {
                _DocumentContactINN = value;
            }
            get
            {
                return _DocumentContactINN;
            }
        }

        /// <summary>
        /// Назначение платежа
        /// </summary>
        private string _PaymentPurpose;
        public string PaymentPurpose
        {
            set
            {
                _PaymentPurpose = value;
            }
            get
            {
                return _PaymentPurpose;
            }
        }

        /// <summary>
        /// Статус записи
        /// </summary>
        private JoinIssueKind _Status;
        /// <summary>
        /// Once the form links a contact, OutcomeContactNotFound becomes OutcomeWithoutType and
        /// IncomeContactNotFound becomes IncomeWithoutCategory.
        /// </summary>
        public JoinIssueKind Status
        {
            set
            {
                _Status = value;
            }
            get
            {
                return _Status;
            }
        }

        /// <summary>
        /// Выбранное действие в контроллере
        /// </summary>
        private OperationActions _SelectedAction = OperationActions.None;
        /// <summary>
        /// Starts as None. The form counts two states into its sum dictionaries: Confirmed with a
        /// set ConnectedOutcomeId, and CreateCurClaimPayment with a set CurClaimId. None is
        /// replaced by AddNewOperation when a contact is linked.
        /// </summary>
        public OperationActions SelectedAction
        {
            set
            {
                _SelectedAction = value;
            }
            get
            {
                return _SelectedAction;
            }
        }
        /// <summary>
        /// Категория
        /// </summary>
        private string _Category;
        public string Category
        {
            set
            {
                _Category = value;
            }
            get
            {
                return _Category;
            }
        }

        ///<summary>
        ///Подкатегория
        /// </summary>
        private string _SubCategory;
        public string SubCategory
        {
            set
            {
                _SubCategory = value;
            }
            get
            {
                return _SubCategory;
            }
        }

        /// <summary>
        /// Id оплачиваемой текущей кредиторской задолженности
        /// </summary>
        private Guid _CurClaimId;
        /// <summary>
        /// Guid.Empty means no claim. The row only counts as paying a claim when this id is set and
        /// SelectedAction is CreateCurClaimPayment.
        /// </summary>
        public Guid CurClaimId
        {
            set
            {
                _CurClaimId = value;
            }
            get
            {
                return _CurClaimId;
            }
        }

        /// <summary>
        /// Id подвязанной проводки
        /// </summary>
        private Guid _ConnectedOutcomeId;
        /// <summary>
        /// For an outcome row whose action is not Confirmed, the form resets this to Guid.Empty
        /// before updating the totals, so the old link is not counted.
        /// </summary>
        public Guid ConnectedOutcomeId
        {
            set
            {
                _ConnectedOutcomeId = value;
            }
            get
            {
                return _ConnectedOutcomeId;
            }
        }

        /// <summary>
        /// Id подвязанного контрагента
        /// </summary>
        private Guid _ContactId;
        /// <summary>
        /// Guid.Empty means no contact is linked. When a row goes from empty to set, the form
        /// copies this id, ContactName and ContactINN to every other unlinked row that has the same
        /// document name and INN.
        /// </summary>
        public Guid ContactId
        {
            set
            {
                _ContactId = value;
            }
            get
            {
                return _ContactId;
            }
        }

        /// <summary>
        /// Основание платежа
        /// </summary>
        private string _PaymentBasing;
        public string PaymentBasing
        {
            set
            {
                _PaymentBasing = value;
            }
            get
            {
                return _PaymentBasing;
            }
        }

        /// <summary>
        /// Очередность платежа
        /// </summary>
        private int _Queue;
        public int Queue
        {
            set
            {
                _Queue = value;
            }
            get
            {
                return _Queue;
            }
        }

        /// <summary>
        /// Флаг обозначающий, нужно ли добавить выбранную задолженностью
        /// </summary>
        private bool _ShouldAddClaim = false;

        public bool ShouldAddClaim
        {
            set
            {
                _ShouldAddClaim = value;
            }
            get
            {
                return _ShouldAddClaim;
            }
        }

        /// <summary>
        /// Флаг обозначающий, привязана ли расходная проводка к процедуре
        /// </summary>
        private bool _IsOutcomeOnProcedure;
        public bool IsOutcomeOnProcedure
        {
            set
            {
                _IsOutcomeOnProcedure = value;
            }
            get
            {
                return _IsOutcomeOnProcedure;
            }
        }

        /// <summary>
        /// Комментарии к платежу
        /// </summary>
        private string _Notes;
        public string Notes
        {
            set
            {
                _Notes = value;
            }
            get
            {
                return _Notes;
            }
        }

        /// <summary>
        /// Наименование контрагента из таблицы «Список кредиторов»
        /// </summary>
        private string _ContactName;
        /// <summary>
        /// ContactName and ContactINN describe the linked list entry, so they can differ from
        /// DocumentContactName and DocumentContactINN.
        /// </summary>
        public string ContactName
        {
            set
            {
                _ContactName = value;
            }
            get
            {
                return _ContactName;
            }
        }

        /// <summary>
        /// ИНН контрагента из таблицы «Список кредиторов»
        /// </summary>
        private string _ContactINN;
        public string ContactINN
        {
            set
            {
                _ContactINN = value;
            }
            get
            {
                return _ContactINN;
            }
        }

        /// <summary>
        /// Сумма операции в БД
        /// </summary>
        private decimal? _ConnectedSumInDB = null;
        /// <summary>
        /// Null means there is no linked record. The form sets it to the Sum of the loaded
        /// transaction or claim it links to, and back to null when neither link holds.
        /// </summary>
        public decimal? ConnectedSumInDB
        {
            set
            {
                _ConnectedSumInDB = value;
            }
            get
            {
                return _ConnectedSumInDB;
            }
        }

        /// <summary>
        /// КПП
        /// </summary>
        private string _KPP;
        public string KPP
        {
            set
            {
                _KPP = value;
            }
            get
            {
                return _KPP;
            }
        }

        //Копирует данные между экземплярами eColumnа
        public static void CopyFrom(BankStatementRow source, BankStatementRow target)
        {
            // Assigns all 25 properties one by one, so the target ends equal to the source field
            // by field. Both arguments must be non-null, or the first access throws
            // NullReferenceException.
            target.IsIncome = source.IsIncome;
            target.DocumentSection = source.DocumentSection;
            target.Number = source.Number;
            target.Sum = source.Sum;
            target.PaymentDate = source.PaymentDate;
            target.DocumentContactName = source.DocumentContactName;
            target.DocumentContactINN = source.DocumentContactINN;
            target.PaymentPurpose = source.PaymentPurpose;
            target.Status = source.Status;
            target.SelectedAction = source.SelectedAction;
            target.Category = source.Category;
            target.SubCategory = source.SubCategory;
            target.CurClaimId = source.CurClaimId;
            target.ConnectedOutcomeId = source.ConnectedOutcomeId;
            target.ContactId = source.ContactId;
            target.PaymentBasing = source.PaymentBasing;
            target.Queue = source.Queue;
            target.ShouldAddClaim = source.ShouldAddClaim;
            target.IsOutcomeOnProcedure = source.IsOutcomeOnProcedure;
            target.Notes = source.Notes;
            target.ContactName = source.ContactName;
            target.ContactINN = source.ContactINN;
            target.DocDate = source.DocDate;
            target.ConnectedSumInDB = source.ConnectedSumInDB;
            target.KPP = source.KPP;
        }
    }
}
