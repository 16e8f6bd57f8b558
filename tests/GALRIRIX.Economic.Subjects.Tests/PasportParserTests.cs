using GALRIRIX.Economic.Subjects.Import;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    public class PasportParserTests
    {
        [Fact]
        public void SeriesAndNumberWrittenTogetherSplitIntoBoth()
        {
            var person = new Mock.NaturalPerson();
            PassportFullParser.Instance.ParseToItem("4510123456 выдан ОВД Тверского района", person);

            Assert.Equal("4510", person.Passport.Series);
            Assert.Equal("123456", person.Passport.Number);
        }

        [Fact]
        public void SeriesWrittenAsTwoGroupsIsTakenAsTheSeries()
        {
            var person = new Mock.NaturalPerson();
            PassportFullParser.Instance.ParseToItem("45 10 123456 выдан ОВД Тверского района", person);

            Assert.Equal("45 10", person.Passport.Series);
        }
    }
}
