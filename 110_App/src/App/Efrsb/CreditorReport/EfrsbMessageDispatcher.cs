/*
 * Maps a message kind, and for court decisions also the kind of court act, onto at most one call
 * on an IEfrsbPostMessage. A second helper looks up message info through the same interface. The
 * class keeps no state, so both methods depend only on their arguments.
 */
namespace App.Efrsb.CreditorReport
{
    using OBVEVO.Domain.Efrsb;
    using OBVEVO.Domain.Interfaces;


    /// <summary>
    /// Класс с утилитными методами для действий, если используется интерфейс IEfrsbPostMessage
    /// </summary>
    public class EfrsbMessageDispatcher
	{
		/// <summary>
		/// Kinds listed with only a break, and any value absent from both switches, return without
		/// touching post. A null post therefore fails only for kinds that make a call.
		/// </summary>
		public static void DispatchMessage(MessageKind kind, CourtActKind actKind, IEfrsbPostMessage post)
		{
			switch (kind)
			{
			case MessageKind.CourtDecision:
				// actKind is read only for court decisions. For example, CourtDecision with
				// CompleteAssetSale calls the completion-of-procedures method, while CourtDecision
				// with RefuseBankruptcy or CourtActKind.Unspecified makes no call.
				switch (actKind)
				{
				case CourtActKind.IntroduceExternalManagement:
				case CourtActKind.DeclareLiquidation:
				case CourtActKind.IntroduceObservation:
				case CourtActKind.IndividualRestructuring:
				case CourtActKind.IndividualAssetSale:
					post.DoServiceFedresursArbitralDecree();
					break;
				case CourtActKind.CompleteRestructuring:
				case CourtActKind.CompleteAssetSale:
					post.DoServiceElrolorCompletionOfProcedures();
					break;
				case CourtActKind.TerminateProceedings:
					post.DoServiceElrolorOnTerminationOfProceedings();
					break;
				case CourtActKind.IntroduceFinancialRecovery:
				case CourtActKind.RefuseBankruptcy:
					break;
				}
				break;
			case MessageKind.Meeting:
				post.DoAssemblyMessage();
				break;
			case MessageKind.CommitteeMeeting:
				post.DoCommAssemblyMessage();
				break;
			case MessageKind.WorkersMeeting:
				post.DoWorkerAssemblyMessage();
				break;
			case MessageKind.ParticipantsMeeting:
				post.DoBuilderAssemblyMessage();
				break;
			case MessageKind.MeetingResult:
				post.DoAssemlbyResultMessage();
				break;
			case MessageKind.CommitteeMeetingResult:
				post.DoCommAssemblyResultMessage();
				break;
			case MessageKind.WorkersMeetingResult:
				post.DoWorkerAssemblyResultMessage();
				break;
			case MessageKind.ParticipantsMeetingResult:
				post.DoBuilderAssemblyResultMessage();
				break;
			case MessageKind.CreditorDemand:
				post.DoPostDemandMessage();
				break;
			case MessageKind.ClaimInclusion:
				post.DoPostInclusionClaimMessage();
				break;
			case MessageKind.Inventory:
			case MessageKind.Appraisal:
			case MessageKind.Auction:
			case MessageKind.AuctionResult:
			case MessageKind.CreditorNotice:
			case MessageKind.SaleContract:
			case MessageKind.ProcedureReport:
			case MessageKind.Other:
				break;
			}
		}

		/// <summary>
		/// Passes the number through unchanged, so any lookup, null result or error comes from the
		/// post implementation.
		/// </summary>
		public static EfrsbMessageRowClientInfo FindMessageInfo(string messageNumber, IEfrsbPostMessage post)
		{
			return post.GetInfoByEfrsbMessageNumber(messageNumber);
		}
	}
}
