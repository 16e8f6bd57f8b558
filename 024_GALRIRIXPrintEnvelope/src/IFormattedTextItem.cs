namespace GALRIRIX.PrintEnvelope
{
    public partial class PrintEnvelopeManager
    {
        /// <summary>An item of a formatted text run: a Text piece or a BreakLine.</summary>
        internal interface IFormattedTextItem
        {
        }
    }
}
