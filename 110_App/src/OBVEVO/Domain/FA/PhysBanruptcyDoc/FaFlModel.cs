using System.Collections.Generic;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    ///     Модель для процедуры реализации.
    /// </summary>
    public class FaFlModel //29002
    {
        //new 6.4.0.0
        public bool highlightReplacement { get; set; } = false;
        /// <summary>
        ///     Поля управляющего банкротом.
        /// </summary>
        public ManagerModel Manager { get; set; }

        /// <summary>
        ///     Контакт. Должнику.
        /// </summary>
        public ContactModel Contacts { get; set; }

        /// <summary>
        ///     Процедура.
        /// </summary>
        public ManProcModel ManProc { get; set; }

        /// <summary>
        ///     Должник.
        /// </summary>
        public DebtorModel Debtor { get; set; }

        /// <summary>
        ///     Лицевые счета Должнику.
        /// </summary>
        public List<AccountsModel> Accounts { get; set; }


        /// <summary>
        ///     Состакв Имушества 
        /// </summary>
        public object PersonalItems { get; set; }

        /// <summary>
        ///     Группа имущества 
        /// </summary>
        public object PersonalItemsGroup { get; set; }

        /// <summary>
        ///     Величина прожиточного минимума на дату подачи заявления о признании должника банкротом
        /// </summary>
        public object Assembly { get; set; }

        /// <summary>
        ///    Список кредиторов
        /// </summary>
        public List<CreditorClaimFafLmodel> Creditors { get; set; }

        /// <summary>
        /// 5.8.0.6 Список строк имущества
        /// </summary>
        public List<ItemsListModel> ItemsListModel { get; set; }

        /// <summary>
        /// 5.8.0.5 Набор выделенных групп имущества
        /// </summary>
        public List<RequestItemModel> RequestItemList { get; set; }

        /// <summary>
        /// 6.2.0.2 Результаты расчета доходов и расходов 
        /// </summary>
        public object results { get; set; }
    }
}
