using System;
using GALRIRIX.KmImport;
using Xunit;

namespace GALRIRIX.KmImport.Tests
{
    /// <summary>
    /// Bank money import from 1C 7.7: one bank account whose money sits on two accounts, the
    /// settlement account 51 and the special account 55.1.
    /// </summary>
    public class BankMoneyImport1CTests : Infobase1CTests
    {
        public BankMoneyImport1CTests() : base(@"<infobase calculatedTo='2024-03-31'>
  <enum name='ВидыСчетов'><value id='Расчетный' present='Расчетный'/></enum>
  <catalog name='Банки'>
    <attr name='Адрес' type='s'/><attr name='Телефоны' type='s'/><attr name='КоррСчет' type='s'/>
    <item code='044525225' description='ПАО Сбербанк'><v name='Адрес'>Москва</v></item>
  </catalog>
  <catalog name='БанковскиеСчета'>
    <attr name='Номер' type='s'/><attr name='БанкОрганизации' type='Справочник.Банки'/>
    <attr name='ТипСчета' type='Перечисление.ВидыСчетов'/>
    <item code='001' description='Основной'><v name='Номер'>40702810000000000001</v>
      <v name='БанкОрганизации'>044525225</v><v name='ТипСчета'>Расчетный</v></item>
  </catalog>
  <entry date='2024-01-10' debit='51' debitSubconto='БанковскиеСчета:001' credit='62' sum='1000'/>
  <entry date='2024-01-12' debit='55.1' debitSubconto='БанковскиеСчета:001' credit='62' sum='500'/>
</infobase>")
        {
        }

        [Fact]
        public void ABankAccountOnTwoAccountsAddsUpItsBalance()
        {
            var engine = new BankMoneyImport1C();
            engine.DoQuery(new DateTime(2024, 3, 1), _provider.Server1C);
            var money = Assert.IsType<KmItemMoney>(Assert.Single(ImportAll(engine)));
            Assert.Equal("Остатки на р/с №40702810000000000001 в банке ПАО Сбербанк ", money.Name);
            Assert.Equal(1500d, money.PriceBalance);
        }
    }
}
