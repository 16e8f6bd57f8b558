using System;
using GALRIRIX.KmImport;
using Xunit;

namespace GALRIRIX.KmImport.Tests
{
    /// <summary>
    /// Estate import from 1C 7.7 the way the host runs it: App1CProvider opens the infobase that 1C
    /// has registered, the importers query the bookkeeping totals and read the catalogs.
    /// </summary>
    public class KmImportFrom1CTests : Infobase1CTests
    {
        public KmImportFrom1CTests() : base(@"<infobase calculatedTo='2024-03-31'>
  <enum name='ГруппыОС'>
    <value id='Здания' present='Здания'/><value id='Сооружения' present='Сооружения'/>
    <value id='Приборы' present='Приборы'/><value id='Машины' present='Машины и оборудование'/>
    <value id='Транспорт' present='Транспортные средства'/>
  </enum>
  <catalog name='ОсновныеСредства'>
    <attr name='Группа' type='Перечисление.ГруппыОС'/><attr name='ДатаПриобретения' type='d'/>
    <attr name='ДатаВводаВЭксплуатацию' type='d'/><attr name='ДатаВыбытия' type='d'/>
    <attr name='ПервоначальнаяСтоимость' type='n'/>
    <item code='001' description='Склад'><v name='Группа'>Здания</v>
      <v name='ДатаВводаВЭксплуатацию'>2020-05-01</v><v name='ПервоначальнаяСтоимость'>450000</v></item>
    <item code='002' description='Грузовик'><v name='Группа'>Транспорт</v>
      <v name='ДатаПриобретения'>2021-02-01</v><v name='ДатаВыбытия'>2023-12-01</v></item>
  </catalog>
  <catalog name='Контрагенты'>
    <attr name='ИНН' type='s'/><attr name='ЮридическийАдрес' type='s'/>
    <item code='005' description='ООО Ромашка'><v name='ИНН'>7701234567/770101001</v>
      <v name='ЮридическийАдрес'> Москва, ул. Лесная, 1 </v></item>
  </catalog>
  <account code='62' description='Расчеты с покупателями'/>
  <account code='60.21' description='Расчеты с поставщиками в валюте' currency='1'/>
  <entry date='2020-05-01' debit='01' debitSubconto='ОсновныеСредства:001' credit='08' sum='500000'/>
  <entry date='2021-02-01' debit='01' debitSubconto='ОсновныеСредства:002' credit='08' sum='900000'/>
  <entry date='2023-12-01' debit='91' credit='01' creditSubconto='ОсновныеСредства:002' sum='900000'/>
  <entry date='2023-12-31' debit='20' credit='02' creditSubconto='ОсновныеСредства:001' sum='120000'/>
  <entry date='2024-01-15' debit='62' debitSubconto='Контрагенты:005' credit='90' sum='30000'/>
  <entry date='2024-02-01' debit='51' credit='62' creditSubconto='Контрагенты:005' sum='10000'/>
  <entry date='2024-02-10' debit='76' debitSubconto='Контрагенты:005' credit='91' sum='5000'/>
  <entry date='2024-02-11' debit='60.21' debitSubconto='Контрагенты:005' credit='52' sum='8000' currency='USD' currencySum='100'/>
</infobase>")
        {
        }

        [Fact]
        public void FixedAssetsComeWithGroupCostAndResidualValueAndDisposedOnesAreLeftOut()
        {
            IEnumItem[] groups = EnumImport1C.ImportEnum("ГруппыОС", _provider.Server1C);
            Assert.Equal(new[] { "Здания", "Сооружения", "Приборы", "Машины и оборудование", "Транспортные средства" }, Array.ConvertAll(groups, g => g.Present));

            var engine = new OSImport1C();
            engine.DoQuery(_provider.Server1C);
            var os = Assert.IsType<KmItemOS>(Assert.Single(ImportAll(engine)));
            Assert.Equal("001", os.InventoryNumber);
            Assert.Equal("Склад", os.Name);
            Assert.Equal(new DateTime(2020, 5, 1), os.DateCreate);
            Assert.Equal("Здания", os.IdentifierGroupOS);
            Assert.Equal((int)EnumGroupOS.Building, os.IdGroupOS);
            Assert.Equal(500000d, os.PriceBalance);
            Assert.Equal(380000d, os.EndCost);
        }

        [Fact]
        public void DebtorDebtAddsUpRoubleAccountsAndKeepsTheInnBeforeTheKpp()
        {
            var engine = new DebtorDeptsImport1C();
            engine.DoQuery(new DateTime(2024, 3, 1), _provider.Server1C);
            var debt = Assert.IsType<KmItemDebtorDebt>(Assert.Single(ImportAll(engine)));
            Assert.Equal("ООО Ромашка", debt.Name);
            Assert.Equal("7701234567", debt.INN);
            Assert.Equal("Москва, ул. Лесная, 1", debt.Adress);
            Assert.Equal(25000d, debt.PriceBalance);
        }

        [Fact]
        public void DateAfterTheCalculatedTotalsIsRefused()
        {
            Assert.Throws<DateOutRangeCalculatedPeriodException>(() => new OSImport1C().DoQuery(new DateTime(2024, 4, 1), _provider.Server1C));
        }
    }
}
