using System;
using GALRIRIX.Economic.Subjects.NumberingProcessor;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    public class YearBasedNumberTests
    {
        [Fact]
        public void TwoYearlyNumbersInARowAreOneAndTwo()
        {
            var numbers = new YearBasedNumber("%NY%");
            numbers.GenerationTime = new DateTime(2025, 3, 1);
            string first = "%NY%", second = "%NY%";

            numbers.Process(ref first);
            numbers.Process(ref second);

            Assert.Equal(new[] { "1", "2" }, new[] { first, second });
        }
    }
}
