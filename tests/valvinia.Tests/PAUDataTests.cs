using valvinia.evrono.Classes.Services;
using valvinia.mod.evrono;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The evrono page's procedure and debtor answers (Select2, over PAUData) for a debtor with no passport data.
    /// </summary>
    public class PAUDataTests
    {
        class Host : Method
        {
            public override EVRONODebtor Должник() => new EVRONODebtor { наименование = "ООО Ромашка", INN = "7700000000" };
            public override EVRONOManager Управляющий() => new EVRONOManager { фамилия = "Петров", имя = "Пётр", отчество = "Петрович", sro = new Sro { Name = "СРО АУ" } };
            public override string ПолучитьТипПроцедуры() => "КП";
            public override string ПолучитьАдресДляКорреспонденции() => "г. Москва, ул. Тверская, 1";
        }

        [Fact]
        public void A_debtor_without_passport_data_gets_its_procedure_and_details_answered()
        {
            var procedure = Select2.JSONProcedure(new Host());
            Assert.True(procedure.Success);
            Assert.Contains("ООО Ромашка", procedure.Content);

            Assert.True(Select2.JSONDebtorProperty(new Host()).Success);
        }
    }
}
