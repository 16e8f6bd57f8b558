/*
 * Builds a two-part schedule from linked outgoing mail rows (claims) and incoming mail rows
 * (decisions). Entries lists claims with the decisions that answer them, and Orders lists
 * decisions with the claims tied to them. The rows and a start date come either from repositories
 * keyed by the procedure row or from a PersonalPropertyContext, and the registration date is the
 * upper bound. Both builders walk copies of the lists but null link columns on the shared rows. As
 * a result, the call order changes the result, and the caller's rows stay altered afterwards.
 */
namespace Reports2
{
	using App.Core;
	using App.DocumentScanning;
	using App.Forms2;
	using App.Mail.Tracking;
	using AppointmentSync;
	using BankCards;
	using CreditorRegistry;
	using DataAccess;
	using System;
	using System.Collections.Generic;
	using System.Linq;

	internal class DebtScheduleBuilder
	{
		public static ReportRoot BuildSchedule(ManagerProcedureDataSet.ManagerProcedureRow request, DateTime dateSregistration)
		{
			List<IncomingMailDataSet.IncomingMailRow> decisions = DocumentRepository.GetActiveDocuments(request.IdentifierValue4).IncomingMailTable.ToList();
			List<MailOutDataSet.MailOutRow> claims = RecordRepository3.LoadActive(request.IdentifierValue4).MailOutTable.ToList();
			// The window starts at DateValue1 when Column36 is null, otherwise at DateValue13.
			DateTime releaseDate = request.IsColumn36Null() ? request.DateValue1 : request.DateValue13;
			ReportRoot dto = new ReportRoot();

			dto.Entries = BuildCompletedEntries(releaseDate, decisions, claims, dateSregistration);
			dto.Orders = BuildOpenOrders(releaseDate, decisions, claims, dateSregistration);

			return dto;
		}

		public static ReportRoot BuildScheduleFromCase(PersonalPropertyContext request, DateTime dateSregistration)
		{
			List<IncomingMailDataSet.IncomingMailRow> decisions = request.GetActiveOwnerships().ToList();
			List<MailOutDataSet.MailOutRow> claims = request.GetPaidPayments().ToList();
			DateTime releaseDate = request.ValuationDate;

			ReportRoot dto = new ReportRoot();

			dto.Entries = BuildCompletedEntries(releaseDate, decisions, claims, dateSregistration);
			dto.Orders = BuildOpenOrders(releaseDate, decisions, claims, dateSregistration);

			return dto;
		}

		private static List<ReportEntry> BuildCompletedEntries(DateTime releaseDate, List<IncomingMailDataSet.IncomingMailRow> decisions, List<MailOutDataSet.MailOutRow> claims, DateTime dateSregistration)
		{
			List<ReportEntry> dtos = new List<ReportEntry>();

			// With no claims, no entries are built and the decisions are not examined.
			if (claims.Count == 0)
			{
				return dtos;
			}

			// Only the list is copied, so removing processed claims leaves the caller's list
			// intact. The rows themselves stay shared.
			List<MailOutDataSet.MailOutRow> claimInfos = new List<MailOutDataSet.MailOutRow>();
			foreach (var claim in claims)
			{
				claimInfos.Add(claim);
			}
			do
			{
				// Top-level claims have no ContactId link and were created within releaseDate to
				// dateSregistration inclusive, or are undated. The first match in list order
				// becomes the next entry. The loop stops once none qualifies, even if other claims
				// remain.
				var arbitritantodsList = claimInfos.Where(a => ((!a.IsCreatedOnNull() && a.CreatedOn >= releaseDate && a.CreatedOn <= dateSregistration) || a.IsCreatedOnNull()) && a.IsContactIdNull()).ToList();
				if (arbitritantodsList.Count == 0)
				{
					break;
				}
				ReportEntry completedOne = new ReportEntry();
				completedOne.Id = arbitritantodsList[0].Id;
				completedOne.Kind = arbitritantodsList[0].IsCreatedOnNull() ? string.Empty : arbitritantodsList[0].CreatedOn.ToShortDateString();
				completedOne.Title = arbitritantodsList[0].IsSentOnNull() ? string.Empty : arbitritantodsList[0].SentOn.ToShortDateString();
				completedOne.Label = arbitritantodsList[0].Body;
				completedOne.Reference = arbitritantodsList[0].Category.ToString();
				completedOne.Note = arbitritantodsList[0].ErrorText;
				completedOne.Items = new List<OrderItem>();
				// A decision answers this claim when its ParentId equals the claim Id and it was
				// decided no later than dateSregistration, or is undated. No lower bound on the
				// decision date applies here.
				var decisionsList = decisions.Where(a => !a.IsParentIdNull() && a.ParentId == arbitritantodsList[0].Id && (a.IsDecidedOnNull() || !a.IsDecidedOnNull() && a.DecidedOn <= dateSregistration)).ToList();
				if ((decisionsList != null) && (decisionsList.Count > 0))
				{
					List<Guid> guids = new List<Guid>();
					foreach (var decision in decisionsList)
					{
						List<OrderItem> subSettlement = completedOne.Items;

						OrderItem settlementOne = new OrderItem();
						settlementOne.Id = decision.Id;
						settlementOne.Sku = decision.CreditorName;
						settlementOne.Quantity = decision.IsDecidedOnNull() ? string.Empty : decision.DecidedOn.ToShortDateString();
						settlementOne.Price = decision.Note;
						subSettlement.Add(settlementOne);
						guids.Add(decision.Id);
					}

					// Claims linked to one of these decisions lose their ContactId, which makes
					// them top-level for a later pass. For example, claim C1 has decision D1
					// (ParentId C1), and claim C2 has ContactId D1. After C1 is added, C2 becomes
					// its own entry if its creation date is in the window.
					var claimslist = claimInfos.Where(a => !a.IsContactIdNull() && guids.Contains(a.ContactId));

					foreach (MailOutDataSet.MailOutRow claimInfo in claimslist)
					{
						claimInfo.SetContactIdNull();
					}
				}
				dtos.Add(completedOne);
				// Each pass removes one claim, so the loop runs at most once per claim.
				claimInfos.Remove(arbitritantodsList[0]);
			} while (claimInfos.Count > 0);
			// The entries are handed to LambdaCaches.SortBy keyed on Kind, the creation date as
			// short-date text, with DateParser.ParseDateOrNull converting it.
			dtos = LambdaCaches.SortBy<ReportEntry, string, DateTime?>(dtos, x => x.Kind, false, true, DateParser.ParseDateOrNull).ToList();
			return dtos;
		}

		private static List<App.Forms2.OrderRecord> BuildOpenOrders(DateTime releaseDate, List<IncomingMailDataSet.IncomingMailRow> decisions, List<MailOutDataSet.MailOutRow> claims, DateTime dateSregistration)
		{
			List<App.Forms2.OrderRecord> dtos = new List<App.Forms2.OrderRecord>();

			// Both lists are copied, but the rows are shared, so ParentId values nulled below
			// persist in the caller's decision rows.
			List<IncomingMailDataSet.IncomingMailRow> decisionInfos = new List<IncomingMailDataSet.IncomingMailRow>();
			List<MailOutDataSet.MailOutRow> claimInfos = new List<MailOutDataSet.MailOutRow>();
			foreach (var decision in decisions)
			{
				decisionInfos.Add(decision);
			}
			foreach (var claim in claims)
			{
				claimInfos.Add(claim);
			}
			do
			{
				// Top-level decisions have no ParentId and were decided within the window
				// inclusive, or are undated. Claims whose ContactId was nulled in
				// BuildCompletedEntries no longer attach to any decision here.
				var decisionsList = decisionInfos.Where(a => ((!a.IsDecidedOnNull() && a.DecidedOn >= releaseDate && a.DecidedOn <= dateSregistration) || a.IsDecidedOnNull()) && a.IsParentIdNull()).ToList();
				if (decisionsList.Count == 0)
				{
					break;
				}
				App.Forms2.OrderRecord dtoSB = new App.Forms2.OrderRecord();
				dtoSB.Id = decisionsList[0].Id;
				dtoSB.Kind = decisionsList[0].IsRegisteredOnNull() ? string.Empty : decisionsList[0].RegisteredOn.ToShortDateString();
				dtoSB.Title = decisionsList[0].IsDecidedOnNull() ? string.Empty : decisionsList[0].DecidedOn.ToShortDateString();
				dtoSB.Label = decisionsList[0].CreditorName;
				dtoSB.Reference = decisionsList[0].Number.ToString();
				dtoSB.Note = decisionsList[0].Note;
				dtoSB.Items = new List<OrderItem>();
				// Unlike the decision filter in BuildCompletedEntries, linked claims must fall
				// inside the window at both ends unless undated.
				var arbitritantodsList = claimInfos.Where(a => !a.IsContactIdNull() && a.ContactId == decisionsList[0].Id && (a.IsCreatedOnNull() || (a.CreatedOn >= releaseDate && a.CreatedOn <= dateSregistration))).ToList();
				if ((arbitritantodsList != null) && (arbitritantodsList.Count > 0))
				{
					List<Guid> guids = new List<Guid>();
					foreach (var arbitritantods in arbitritantodsList)
					{
						List<OrderItem> subSettlement = dtoSB.Items;

						OrderItem settlementOne = new OrderItem();
						settlementOne.Id = arbitritantods.Id;
						settlementOne.Sku = arbitritantods.Body;
						settlementOne.Quantity = arbitritantods.IsCreatedOnNull() ? string.Empty : arbitritantods.CreatedOn.ToShortDateString();
						settlementOne.Price = arbitritantods.ErrorText;
						subSettlement.Add(settlementOne);
						guids.Add(arbitritantods.Id);
					}
					// Decisions pointing at one of these claims lose their ParentId and become
					// top-level decisions for a later pass, mirroring the claim promotion in
					// BuildCompletedEntries.
					var decisions2 = decisionInfos.Where(a => !a.IsParentIdNull() && guids.Contains(a.ParentId));
					foreach (var decision in decisions2)
					{
						decision.SetParentIdNull();
					}
				}
				dtos.Add(dtoSB);
				decisionInfos.Remove(decisionsList[0]);
			} while (decisionInfos.Count > 0);
			// The orders are sorted through LambdaCaches.SortBy on Title, the decision date text,
			// again converted by DateParser.ParseDateOrNull.
			dtos = LambdaCaches.SortBy<App.Forms2.OrderRecord, string, DateTime?>(dtos, x => x.Title, false, true, DateParser.ParseDateOrNull).ToList();

			return dtos;
		}
	}

}
