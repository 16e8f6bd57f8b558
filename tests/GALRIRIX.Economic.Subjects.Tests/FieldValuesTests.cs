using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Merger;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    public class FieldValuesTests
    {
        [Fact]
        public void AFieldTheImportedRecordLacksKeepsTheStoredValue()
        {
            var stored = new NaturalPerson("Иван", "Петрович", "Иванов") { INN = "500100732259" };
            var imported = new NaturalPerson("Иван", "Петрович", "Иванов");
            var merged = new NaturalPerson();
            var conflict = new Conflict(stored, imported, merged, new IFieldSpecifier[]
            {
                new SimpleStringFieldSpecifier("Реквизиты", "ИНН", "INN"),
            });

            conflict.MergeBasedOnOld();
            Assert.Equal("500100732259", merged.INN);
        }
    }
}
