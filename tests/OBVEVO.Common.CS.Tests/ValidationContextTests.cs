using System.Windows.Forms;
using Xunit;

namespace OBVEVO.Common.CS.Tests
{
    public class ValidationContextTests
    {
        /// <summary>A dashed SNILS with a stray letter typed after it is marked wrong, not a crash of the form.</summary>
        [Fact]
        public void SnilsWithTrailingLetterIsMarkedWrong()
        {
            var context = new ValidationContext();
            context.Initialize();
            var box = new TextBox { Text = "112-233-445 95а" };
            context.ValidateSNILS(box);
            Assert.False(context.Validated);
        }
    }
}
