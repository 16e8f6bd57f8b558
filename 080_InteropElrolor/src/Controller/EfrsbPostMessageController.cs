/*
 * Routes a request to prepare an EFRSB message to the preparation method on IEfrsbPostMessage that
 * matches the message type, and for court-decree messages, the decree type. The controller holds
 * no state: the caller supplies the implementation, and that implementation does all the work.
 * Message and decree types with no matching case are ignored silently, with no call and no
 * exception. The number lookup simply forwards to the same interface.
 */
using Interop.Elrolor.Model;
using OBVEVO.Domain;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Domain.Interfaces;

namespace Interop.Elrolor.Controller
{
    /// <summary>
    /// Контроллер для методов, работающих с сообщением ЕФРСБ.
    /// </summary>
    public class EfrsbPostMessageController
    {
        /// <summary>
        /// Подготовить создание и отправку сообщения ЕФРСБ
        /// </summary>
        /// <param name="messageType">Тип сообщения ЕФРСБ</param>
        /// <param name="arbitralDecreeType">Тип судебного акта</param>
        /// <param name="efrsbPostMessage">Класс <see cref="EfrsbPostMessage"/> для создания и отправки сообщения ЕФРСБ</param>
        public static void OpenEfrsbMessagePrepare(MessageType messageType, ArbitralDecreeType arbitralDecreeType, IEfrsbPostMessage efrsbPostMessage)
        {
            switch (messageType)
            {
                case MessageType.ArbitralDecree:

                    // Court-decree messages are split further by decree type. Several decree types
                    // share one preparation call, and some types make no call at all.
                    switch (arbitralDecreeType)
                    {
                        case ArbitralDecreeType.ArbitralDecree1:
                        case ArbitralDecreeType.ArbitralDecree7:
                        case ArbitralDecreeType.ArbitralDecree11:
                        case ArbitralDecreeType.ArbitralDecree18:
                        case ArbitralDecreeType.ArbitralDecree19:
                            // Decree types 1, 7, 11, 18 and 19 all share the general court-decree
                            // preparation.
                            efrsbPostMessage.DoServiceFedresursArbitralDecree();
                            break;

                        case ArbitralDecreeType.ArbitralDecree8:
                            //"Определение о прекращении производства по делу";
                            efrsbPostMessage.DoServiceElrolorOnTerminationOfProceedings();
                            break;

                        // These two decree types fall through to break with no call, so requesting
                        // them prepares nothing.
                        case ArbitralDecreeType.ArbitralDecree9:
                        case ArbitralDecreeType.ArbitralDecree10:
                            //"Определение о введении финансового оздоровления";
                            //"Определение о введении внешнего управления";
                            // в схему не входят
                            break;



                        case ArbitralDecreeType.ArbitralDecree21:
                        case ArbitralDecreeType.ArbitralDecree25:
                            //"Определение о завершении конкурсного производства";
                            //"Определение о завершении реализации имущества гражданина"
                            efrsbPostMessage.DoServiceElrolorCompletionOfProcedures();
                            break;
                        // Any other decree type makes no call.
                        default:
                            break;
                    }

                    break;

                // Meeting-notice types: creditors' meeting, committee, workers' meeting and
                // construction-participants' meeting each have their own method.
                case MessageType.Meeting2:
                    efrsbPostMessage.DoAssemblyMessage();
                    break;
                case MessageType.Committee2:
                    efrsbPostMessage.DoCommAssemblyMessage();
                    break;
                case MessageType.MeetingWorker2:
                    efrsbPostMessage.DoWorkerAssemblyMessage();
                    break;
                case MessageType.MeetingParticipantsBuilding2:
                    efrsbPostMessage.DoBuilderAssemblyMessage();
                    break;

                // Result messages for the same four kinds of meeting, paired one-to-one with the
                // notice types above.
                case MessageType.MeetingResult:
                    efrsbPostMessage.DoAssemlbyResultMessage();
                    break;
                case MessageType.CommitteeResult:
                    efrsbPostMessage.DoCommAssemblyResultMessage();
                    break;
                case MessageType.MeetingWorkerResult:
                    efrsbPostMessage.DoWorkerAssemblyResultMessage();
                    break;
                case MessageType.MeetingPartBuildResult:
                    efrsbPostMessage.DoBuilderAssemblyResultMessage();
                    break;

                // Creditor-demand messages: receipt of a demand and inclusion of a claim in the
                // register.
                case MessageType.ReceivingCreditorDemand2:
                    efrsbPostMessage.DoPostDemandMessage();
                    break;
                case MessageType.CreditorsDemandRegistered:
                    efrsbPostMessage.DoPostInclusionClaimMessage();
                    break;
                // Every other message type makes no call, so a caller cannot tell from this method
                // whether anything was prepared.
                default:
                    break;
            }
        }
        /// <summary>
        /// Passes the number straight to the interface and returns its result unchanged.
        /// efrsbPostMessage must not be null.
        /// </summary>
        public static EfrsbMessageRowClientInfo GetInfoByEfrsbMessageNumber(string efrsbMessageNumber, IEfrsbPostMessage efrsbPostMessage)
        {
            return efrsbPostMessage.GetInfoByEfrsbMessageNumber(efrsbMessageNumber);
        }
    }
}
