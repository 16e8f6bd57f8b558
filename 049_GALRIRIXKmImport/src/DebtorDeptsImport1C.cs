/*
 * Builds one debtor item per counterparty from 1C totals on accounts 60, 62 and 76 for a date.
 * DoQuery checks the date, opens the counterparties reference and runs the query broken down by
 * counterparty. GetNextKmItem moves to the next row whose code is in the reference, copies the
 * counterparty's name, code, address and INN, and sums its non-currency balances. Null means the
 * rows are exhausted or Interrupt was set.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for DebtorDepts.
    /// </summary>
    public class DebtorDeptsImport1C : BaseImporter
    {
        #region Data

        private IReference _contractorsRef;
        private const string __contAnalytic = "Контрагенты";

        #endregion

        #region Methods

        public DebtorDeptsImport1C() : base() { }
       /// <exception cref="DateOutRangeCalculatedPeriodException">Если дата больше максимальной рассчитаной даты</exception>
       /// <exception cref="InvalidOperationException">Ошибки в ходе выполнения запроса</exception>
        public override void DoQuery(DateTime ItogiOnDate, GALRIRIX.Interop.Application1C.Interfaces.IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
            if (DateTime.Compare(m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");


            // The reference name is built as Справочник.Контрагенты, matching the subconto used
            // below.
            _contractorsRef = Server1C.CreateReference(string.Format("{0}.{1}", "Справочник", __contAnalytic));

            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto(__contAnalytic);
            // A failed query throws here rather than leaving an empty walk.
            if (!_itogi.DoQuery(m_ItogiOnDate, m_ItogiOnDate, "60;62;76")) { 
                
                throw new InvalidOperationException("Неудалось выполнить запрос.");
            
            }
            _itogi.SelectSubconto(1, "Группа");
            
        }// DoQuery

        public override IKmItem GetNextKmItem()
        {
            if (!GetNextSubconto(_contractorsRef))
                return null;

            KmItemDebtorDebt debtor = new KmItemDebtorDebt();

            debtor.Name = _contractorsRef.Description;
            debtor.InventoryNumber = _contractorsRef.Code;
            debtor.Adress = _contractorsRef.GetAttrib("ЮридическийАдрес").ToString().Trim();
            debtor.Comment = "Импортировано из 1С";

            string inn = _contractorsRef.GetAttrib("ИНН").ToString().Trim();
            // Keeps the part before the first backslash, slash or space: "1234567890/123456789"
            // gives "1234567890"; an empty attribute gives an empty INN.
            debtor.INN = (inn.Split(new[] { '\\', '/', ' ' }))[0].Trim();
            
            _itogi.SelectAccounts();
            //суммируем все счета вместе (можно конечно и детализировать)
            while (_itogi.GetAccount()) {

                if (_itogi.Account.IsCurrency)
                    continue; //в нацвалюте считаем только
                // Example: balances 500 on account 60 and 200 on account 76 give PriceBalance 700.
                debtor.PriceBalance += _itogi.FDB();
            
            }

            debtor.Comment = "Импортировано из 1С";

            // Checked after the item is built, so an interrupt discards the current counterparty
            // as well.
            if (Interrupt) 
                return null; //прервали обработку
            return debtor;

        }// GetNextKmItem

        /// <summary>
        /// Возвращает следущую запись из запроса
        /// </summary>
        /// <param name="SubcontoReference">Справочник соответствующий субконто</param>
        /// <returns>true если объект из запроса найден в указанном справочнике</returns>
        protected override bool GetNextSubconto(IReference SubcontoReference) {

          while (_itogi.GetSubconto(1)) {
            
              // Unlike the base walk, groups are accepted; any code found in the reference
              // matches.
              if (SubcontoReference.FindByCode(_itogi.Subconto().Code, 0))
                  return true;

          }

          return false;

        }// GetNextSubconto

        #endregion
    }
}
