using GALRIRIX.Economic.Subjects.NumberingProcessor;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    public class SimpleNumberTests
    {
        [Fact]
        public void FirstRunningNumberOfANewCounterIsOne()
        {
            var number = new SimpleNumber("%NN%");
            string text = "№ %NN%";

            number.Process(ref text);

            Assert.Equal("№ 1", text);
        }
    }
}
