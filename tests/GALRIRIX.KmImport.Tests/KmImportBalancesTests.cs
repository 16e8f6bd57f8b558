using System;
using System.Collections.Generic;
using System.IO;
using GALRIRIX.Interop;
using GALRIRIX.KmImport;
using Microsoft.Win32;
using Xunit;

// Both test classes register their infobase as the first one 1C finds, so they must not run at once.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GALRIRIX.KmImport.Tests
{
    /// <summary>
    /// An infobase of 1C 7.7 in a new folder (see the stand-in's InfoBase for its file), registered
    /// as the one 1C opens, and the host's provider opened on it.
    /// </summary>
    public abstract class Infobase1CTests : IDisposable
    {
        private const string Titles = @"Software\1C\1Cv7\7.7\Titles";
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "km1c-" + Guid.NewGuid().ToString("N"));
        protected readonly App1CProvider _provider = new App1CProvider();

        protected Infobase1CTests(string infobase)
        {
            Directory.CreateDirectory(_folder);
            File.WriteAllText(Path.Combine(_folder, "1Cv7.xml"), infobase);
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Titles))
                key.SetValue(_folder, "Тестовая база");
            _provider.OpenApp1C();
        }

        public void Dispose()
        {
            _provider.Dispose();
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Titles))
                key.DeleteValue(_folder, false);
            Directory.Delete(_folder, true);
        }

        protected static List<IKmItem> ImportAll(BaseImporter engine)
        {
            var items = new List<IKmItem>();
            for (IKmItem item = engine.GetNextKmItem(); item != null; item = engine.GetNextKmItem())
                items.Add(item);
            return items;
        }
    }

    /// <summary>
    /// Balances of the estate import from 1C 7.7: an asset catalog with a group, an asset without
    /// depreciation, and a material kept on two sub-accounts of account 10.
    /// </summary>
    public class KmImportBalancesTests : Infobase1CTests
    {
        public KmImportBalancesTests() : base(@"<infobase calculatedTo='2024-03-31'>
  <enum name='ГруппыОС'><value id='Машины' present='Машины и оборудование'/></enum>
  <catalog name='ОсновныеСредства'>
    <attr name='Группа' type='Перечисление.ГруппыОС'/><attr name='ДатаПриобретения' type='d'/>
    <attr name='ДатаВводаВЭксплуатацию' type='d'/><attr name='ДатаВыбытия' type='d'/>
    <attr name='ПервоначальнаяСтоимость' type='n'/>
    <item code='100' description='Оборудование' group='1'/>
    <item code='003' description='Станок' parent='100'><v name='Группа'>Машины</v>
      <v name='ДатаПриобретения'>2022-01-10</v></item>
  </catalog>
  <catalog name='ЕдиницыИзмерения'>
    <attr name='ПолнНаименование' type='s'/>
    <item code='796' description='шт'><v name='ПолнНаименование'>Штука</v></item>
  </catalog>
  <catalog name='Материалы'>
    <attr name='ЕдиницаИзмерения' type='Справочник.ЕдиницыИзмерения'/>
    <item code='M01' description='Подшипник'><v name='ЕдиницаИзмерения'>796</v></item>
  </catalog>
  <account code='10.1' description='Сырье и материалы' amount='1'/>
  <account code='10.5' description='Запасные части' amount='1'/>
  <entry date='2022-01-10' debit='01' debitSubconto='ОсновныеСредства:100' credit='08' sum='1000'/>
  <entry date='2022-01-10' debit='01' debitSubconto='ОсновныеСредства:003' credit='08' sum='200000'/>
  <entry date='2024-01-10' debit='10.1' debitSubconto='Материалы:M01' credit='60' sum='300' amount='30'/>
  <entry date='2024-01-12' debit='10.5' debitSubconto='Материалы:M01' credit='60' sum='200' amount='20'/>
</infobase>")
        {
        }

        [Fact]
        public void AGroupIsLeftOutAndAnAssetWithoutDepreciationKeepsItsFullCost()
        {
            var engine = new OSImport1C();
            engine.DoQuery(_provider.Server1C);
            var os = Assert.IsType<KmItemOS>(Assert.Single(ImportAll(engine)));
            Assert.Equal("003", os.InventoryNumber);
            Assert.Equal(200000d, os.PriceBalance);
            Assert.Equal(200000d, os.EndCost);
        }

        [Fact]
        public void AMaterialOnTwoSubAccountsAddsUpItsSumAndQuantity()
        {
            var engine = new MaterialImport1C();
            engine.DoQuery(new DateTime(2024, 3, 1), _provider.Server1C);
            var material = Assert.IsType<KmItemMaterial>(Assert.Single(ImportAll(engine)));
            Assert.Equal(500d, material.PriceBalance);
            Assert.Equal(50d, material.Count);
        }
    }
}
