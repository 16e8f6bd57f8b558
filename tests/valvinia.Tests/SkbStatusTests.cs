using System.IO;
using System.Xml.Serialization;
using Xunit;

namespace valvinia.Tests
{
    public class SkbStatusTests
    {
        [Fact]
        public void StatusReplyWithoutAccountIsPassedOn()
        {
            var reply = (valvinia.brilevan.skb.О_выписке1)new XmlSerializer(typeof(valvinia.brilevan.skb.О_выписке1))
                .Deserialize(new StringReader("<OrderStatementsResultResponse><status>forming</status></OrderStatementsResultResponse>"));
            var status = new valvinia.brilevan.О_выписке();

            reply.CopyTo(status);

            Assert.Equal("forming", status.состояние);
            Assert.Null(status.Банковский_счёт);
        }
    }
}
