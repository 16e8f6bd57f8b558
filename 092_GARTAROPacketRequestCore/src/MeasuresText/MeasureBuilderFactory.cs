using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.MeasuresText;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    /// <summary>
    /// Picks the wording builder for a request type.
    /// </summary>
    public static class MeasureBuilderFactory
    {
        /// <summary>
        /// Returns null for types with no person wording, such as Bank or KommersantRequest, so
        /// callers must check the result.
        /// </summary>
        public static IPacketRequestMeasureBuilder BuildPacketRequestMeasureBuilder(RequestTypeEnum requestType)
        {
            switch (requestType)
            {
                case RequestTypeEnum.Rosreestr:
                case RequestTypeEnum.RosreestrPropsActivity:
                    return new RosreestrPersonMeasureBuilder();
                case RequestTypeEnum.RequestAdministration: 
                    return new AdminPersonMeasureBuilder();
                case RequestTypeEnum.RequestUVM:
                    return new UVMPersonMeasureBuilder();
                case RequestTypeEnum.RequestRosgvardiya:
                    return new RosgvardiaPersonMeasureBuilder();
                case RequestTypeEnum.Inspection:
                case RequestTypeEnum.GIBDD:
                case RequestTypeEnum.GimsRequest:
                case RequestTypeEnum.Gosteh:
                case RequestTypeEnum.EGRNRequestr:
                case RequestTypeEnum.RequestBTI:
                case RequestTypeEnum.RequestRosavia:
                case RequestTypeEnum.PFTPersonPacketRequest:
                    return new AboutPersonalItemMeasureBuilder();
                case RequestTypeEnum.RequestROSPATENT:
                    return new RospatentPersonMeasureBuilder();
            }

            return null;
        }
    }
}
