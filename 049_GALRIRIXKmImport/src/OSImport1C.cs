using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Group numbers 1–5, which match IdGroupOS as read from the 1C group enum.
    /// </summary>
    public enum EnumGroupOS
    {
        Building=1,
        Construction=2,
        ControlMeans=3,
        MachineryAndEquipment=4,
        Cars=5
    }
    /// <summary>
    /// Summary description for ImportOSFrom1C.
    /// </summary>
    public class OSImport1C : BaseImporter
    {
        #region Data

        private IReference _OSRef;
        private DateTime zeroDate;
        private IEnum _groupOSRef;
        /// <summary>
        /// Subconto level passed to GetAccount when the asset's accounts are read.
        /// </summary>
        private const int __subcontoGroupPrior = 1;
        private const string __osAnalytic = "ОсновныеСредства";
       
        /*
        Характеристика основных средств по группам в соответствии
        с постановлением Правительства РФ от 01.01.2002 N 1
        Общие положения

        (в ред. Постановления Правительства РФ от 25.12.2003 N 808)

        Амортизационной группой является группа амортизируемого имущества с
        определенными сроками полезного использования этого имущества,
        свыше 12 месяцев и первоначальной стоимостью более 10 000 рублей каждая.
        */

        #endregion

        #region Methods

        public OSImport1C() : base(){}

        /// <exception cref="DateOutRangeCalculatedPeriodException">Если дата больше максимальной рассчитаной даты</exception>
        /// <exception cref="InvalidOperationException">Ошибки в ходе выполнения запроса</exception>
        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
          
            // The 1C empty date, used to detect attributes that were never filled.
            zeroDate = Server1C.MinDate();

            if (DateTime.Compare(m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

            //Подгружаем аналитику основные средства
            _itogi = Server1C.CreateBookkeepingTotals();

            // The "ОсновныеСредства" subconto must be set before DoQuery.
            _itogi.UseSubconto(__osAnalytic);

            // "01,02" uses a comma where the debtor importer uses semicolons; both accounts must
            // be in the result for the cost and wear steps.
            if (!_itogi.DoQuery(m_ItogiOnDate, m_ItogiOnDate, "01,02"))
            {
                throw new InvalidOperationException ("Неудалось выполнить запрос.");
            }

            _itogi.SelectSubconto(1, "Группа");
            //т.е. выбираем только элматы, которые...(см. ниже) 
            _OSRef = Server1C.CreateReference(string.Format("{0}.{1}", "Справочник", "ОсновныеСредства"));

            // Elements only, read at the report date, so periodic attributes give values as of
            // that day.
            _OSRef.SelectItems(false);
            _OSRef.UseDate(m_ItogiOnDate, true);

            _groupOSRef = new GALRIRIX.Interop.Application1C.Objects.Enum(Server1C);

        }// DoQuery

        protected override bool GetNextSubconto(IReference SubcontoReference) {

            // Base search first (skipping groups and codes not found), then the disposal filter.
            while (base.GetNextSubconto(SubcontoReference))
            {
                // Keeps assets not yet disposed by the report date: disposal on or after it, or an
                // empty date.
                DateTime dateGet = (DateTime)_OSRef.GetAttrib("ДатаВыбытия");
                if(DateTime.Compare(dateGet, m_ItogiOnDate) >= 0 ||
                            DateTime.Compare(dateGet, zeroDate) == 0)
                    return true;

            }

            return false;


        }// GetNextSubconto

        public override IKmItem GetNextKmItem()
        {
            if (!GetNextSubconto(_OSRef))
            {
                return null;
            }



            KmItemOS osimp = new KmItemOS();

            osimp.InventoryNumber = _OSRef.Code;
            osimp.Name = _OSRef.Description;
            osimp.DateCreate = (DateTime)_OSRef.GetAttrib("ДатаПриобретения");

            // When the acquisition date is empty, the date the asset was put into service is used
            // instead.
            if (osimp.DateCreate == zeroDate)
                osimp.DateCreate = (DateTime)_OSRef.GetAttrib("ДатаВводаВЭксплуатацию");

            _groupOSRef.Update(_OSRef.GetAttrib("Группа"));

            osimp.IdentifierGroupOS = _groupOSRef.Identifier().ToString();
            osimp.IdGroupOS = (int)_groupOSRef.Number();
            // The catalogue's first cost is used only if account 01 has no row for this asset.
            osimp.PriceBalance = (double)_OSRef.GetAttrib("ПервоначальнаяСтоимость");
            osimp.Comment = "Импортировано из 1С";

            //Помоему у ОС -  сумма амортизации по кредиту сч.02 (утверждать не буду - сам пока не понял)
            if (_itogi.GetAccount(__subcontoGroupPrior, "01"))
            {
                // Replaced by the closing debit balance of account 01 when it exists.
                osimp.PriceBalance = _itogi.FDB(); 
                osimp.EndCost = osimp.PriceBalance;


                if (_itogi.GetAccount(__subcontoGroupPrior, "02"))
                {
                    // Closing credit of 02 is the wear so far; cost 500000 with credit 120000
                    // gives EndCost 380000.
                    double itogCR = _itogi.FCB();
                    osimp.EndCost = osimp.PriceBalance - itogCR;
                }

            }

            return osimp;

        }// GetNExtKmItem

        #endregion
    }
}
