using Xunit;

namespace OBVEVO.Common.CS.Tests
{
    public class FormattingTests
    {
        /// <summary>1.15 times 100 is 114.99999999999999 as a double; truncation must still show 1.15.</summary>
        [Fact]
        public void TruncatedSumKeepsItsLastCent()
        {
            Assert.Equal(string.Format(CurrencyFormat.CUR_FORMAT, 1.15),
                CurrencyFormat.GetString(1.15, CurrencyFormat.CurrencyParams.WithoutRounding));
        }

        /// <summary>A report line with an empty value prints it as nothing.</summary>
        [Fact]
        public void DateProviderPrintsNullAsEmpty()
        {
            Assert.Equal("Должник: , дата: ",
                string.Format(DateFormatProvider.Instance, "Должник: {0}, дата: {1}", null, System.DateTime.MinValue));
        }
    }
}
