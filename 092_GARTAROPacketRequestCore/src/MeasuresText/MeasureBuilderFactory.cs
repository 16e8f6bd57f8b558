/*
 * Maps a request type to the measure-text builder whose wording fits it, returning a new instance
 * on each call. Several types share one builder: property-style requests such as Account,
 * Transport or EGRN all get the property wording.
 */
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.MeasuresText;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public static class MeasureBuilderFactory
    {
        /// <summary>
        /// Returns null for types with no person wording, such as BankRequest or Other (Kommersant), so
        /// callers must check the result.
        /// </summary>
        public static IPacketRequestMeasureBuilder BuildPacketRequestMeasureBuilder(RequestTypeEnum requestType)
        {
            switch (requestType)
            {
                // Both types produce the notification text about registration of ownership
                // transfer rather than a "Направлен запрос" sentence.
                case RequestTypeEnum.RealEstate:
                case RequestTypeEnum.NotificationInFederalRegistrationService:
                    return new RosreestrPersonMeasureBuilder();
                case RequestTypeEnum.Administration: 
                    return new AdminPersonMeasureBuilder();
                case RequestTypeEnum.UVM:
                    return new UVMPersonMeasureBuilder();
                case RequestTypeEnum.Regardie:
                    return new RosgvardiaPersonMeasureBuilder();
                case RequestTypeEnum.Account:
                case RequestTypeEnum.Transport:
                case RequestTypeEnum.GIMS:
                case RequestTypeEnum.Gostekhnadzor:
                case RequestTypeEnum.EGRN:
                case RequestTypeEnum.BTI:
                case RequestTypeEnum.Aviation:
                case RequestTypeEnum.EGRN_FULL:
                    return new AboutPersonalItemMeasureBuilder();
                case RequestTypeEnum.Rospatent:
                    return new RospatentPersonMeasureBuilder();
            }

            // Types listed in the settings defaults, such as Bailiffs, Debtor or Employer, also
            // reach this point.
            return null;
        }
    }
}
