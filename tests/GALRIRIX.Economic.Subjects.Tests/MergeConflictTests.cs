using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Merger;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    /// <summary>An imported counterparty that clashes with a stored one, merged field by field.</summary>
    public class MergeConflictTests
    {
        [Fact]
        public void MergingOnTheOldRecordKeepsItsValueWhereTheNewOneDiffersAtTheSameLength()
        {
            var stored = new NaturalPerson("Иван", "Петрович", "Иванов") { INN = "500100732259" };
            var imported = new NaturalPerson("Иван", "Петрович", "Иванова") { INN = "500100732260" };
            var merged = new NaturalPerson();
            var conflict = new Conflict(stored, imported, merged, new IFieldSpecifier[]
            {
                new SimpleStringFieldSpecifier("ФИО", "Фамилия", "LastName"),
                new SimpleStringFieldSpecifier("Реквизиты", "ИНН", "INN"),
            });

            conflict.MergeBasedOnOld();
            Assert.Equal("Иванова", merged.LastName);
            Assert.Equal("500100732259", merged.INN);

            conflict.MergeBasedOnNew();
            Assert.Equal("500100732260", merged.INN);
        }
    }
}
