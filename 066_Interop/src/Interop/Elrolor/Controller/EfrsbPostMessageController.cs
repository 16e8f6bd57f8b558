/*
 * Prepares a message for publication by its message type, calling at most one matching operation
 * on the supplied IEfrsbPostMessage. Arbitral decree messages are further filtered by decree
 * subtype. A second method forwards a message-number lookup to the same interface, so all real
 * work lives in whichever implementation the caller passes in.
 */
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Interfaces;

namespace Interop.Elrolor.Controller
{
    public class EfrsbPostMessageController
    {
        /// <summary>
        /// Each handled type maps to a single call; for example Meeting2 triggers DoAssemblyMessage
        /// and MeetingResult triggers DoAssemlbyResultMessage. efrsbPostMessage is only
        /// dereferenced in branches that call it.
        /// </summary>
        public static void OpenEfrsbMessagePrepare(Model.MessageType messageType, Model.ArbitralDecreeType arbitralDecreeType, IEfrsbPostMessage efrsbPostMessage)
        {
            switch (messageType)
            {
                case Model.MessageType.ArbitralDecree:
                    // Only the five listed decree subtypes start the decree flow; any other
                    // subtype falls through the inner switch and nothing is called.
                    switch (arbitralDecreeType)
                    {
                        case Model.ArbitralDecreeType.ArbitralDecree1:
                        case Model.ArbitralDecreeType.ArbitralDecree7:
                        case Model.ArbitralDecreeType.ArbitralDecree11:
                        case Model.ArbitralDecreeType.ArbitralDecree18:
                        case Model.ArbitralDecreeType.ArbitralDecree19:
                            efrsbPostMessage.DoServiceFedresursArbitralDecree();
                            break;
                    }
                    break;
                case Model.MessageType.Meeting2:
                    efrsbPostMessage.DoAssemblyMessage();
                    break;
                case Model.MessageType.Committee2:
                    efrsbPostMessage.DoCommAssemblyMessage();
                    break;
                case Model.MessageType.MeetingWorker2:
                    efrsbPostMessage.DoWorkerAssemblyMessage();
                    break;
                case Model.MessageType.MeetingParticipantsBuilding2:
                    efrsbPostMessage.DoBuilderAssemblyMessage();
                    break;
                case Model.MessageType.MeetingResult:
                    efrsbPostMessage.DoAssemlbyResultMessage();
                    break;
                case Model.MessageType.CommitteeResult:
                    efrsbPostMessage.DoCommAssemblyResultMessage();
                    break;
                case Model.MessageType.MeetingWorkerResult:
                    efrsbPostMessage.DoWorkerAssemblyResultMessage();
                    break;
                case Model.MessageType.MeetingPartBuildResult:
                    efrsbPostMessage.DoBuilderAssemblyResultMessage();
                    break;
                case Model.MessageType.ReceivingCreditorDemand2:
                    efrsbPostMessage.DoPostDemandMessage();
                    break;
                case Model.MessageType.CreditorsDemandRegistered:
                    efrsbPostMessage.DoPostInclusionClaimMessage();
                    break;
                // These types are listed but call nothing, the same outcome as any type not named
                // in the switch.
                case Model.MessageType.Committee:
                case Model.MessageType.MeetingWorker:
                case Model.MessageType.PropertyInventoryResult:
                case Model.MessageType.DeliberateBankruptcy:
                case Model.MessageType.Auction2:
                case Model.MessageType.Other:
                case Model.MessageType.Annul:
                case Model.MessageType.ApplicationReviewCourtDecision:
                    break;
            }
        }
        /// <summary>
        /// The result, including what happens for an unknown number, depends entirely on the
        /// implementation passed in.
        /// </summary>
        public static EfrsbMessageRowClientInfo GetInfoByEfrsbMessageNumber(string efrsbMessageNumber, IEfrsbPostMessage efrsbPostMessage)
        {
            return efrsbPostMessage.GetInfoByEfrsbMessageNumber(efrsbMessageNumber);
        }
    }
}
