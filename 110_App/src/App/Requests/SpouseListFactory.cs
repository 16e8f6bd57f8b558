/*
 * Factory for the debtor-spouse packet kind: it builds no request object and returns a
 * SpouseListRequest over the session's connection as its export handler.
 */
namespace App.Requests
{
    public class SpouseListFactory : RequestFactoryBase
    {
        public SpouseListFactory() : base(PacketKind.DebtorSpouse, ConfigHelper.cbN(), ConfigHelper.cbn(), ConfigHelper.cbO())
        {
        }

        public override PacketResponse CreateNullResponse(RequestSession requestShipmentInfo, RequestState requestState)
        {
            return null;
        }

        public override ExportHandler CreateSpouseList(RequestSession requestShipmentInfo)
        {
            return new SpouseListRequest(requestShipmentInfo.Connection);
        }
    }
}
