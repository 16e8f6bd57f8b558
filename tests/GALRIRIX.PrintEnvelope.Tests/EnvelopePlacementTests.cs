using Xunit;

namespace GALRIRIX.PrintEnvelope.Tests
{
    /// <summary>
    /// The placement panel of the envelope settings, filled from the saved settings.
    /// </summary>
    public class EnvelopePlacementTests
    {
        [Fact]
        public void ReverseOrderLoadsWithoutTurningDuplexOn()
        {
            Settings settings = Settings.GetInstance();
            bool reversed = settings.APrintReversed, evenOdd = settings.AEvenOdd;
            settings.APrintReversed = true;
            settings.AEvenOdd = false;
            try
            {
                using (var placement = new UCEnvelopePlacement())
                {
                    placement.DataLoad();
                    Assert.True(placement.PrintReversed);
                    Assert.False(placement.EvenOdd);
                }
            }
            finally
            {
                settings.APrintReversed = reversed;
                settings.AEvenOdd = evenOdd;
            }
        }
    }
}
