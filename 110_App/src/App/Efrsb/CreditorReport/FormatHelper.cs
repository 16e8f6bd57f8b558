/*
 * Converts between message categories (MessageType), court-act kinds (CourtActKind) and their text
 * forms, and turns procedure and manager data into JSON or display strings for a creditor report.
 * Text codes become enum values through chains of ordinal, case-sensitive comparisons against
 * StringTable entries, where the first match wins. ResolveLabel and ParseKind yield a category,
 * and for category Type02 alone GetTermByCategory/ParseTerm add a court-act kind. FormatCaseForm
 * maps a category plus court-act kind back to a label. All methods are static and keep no state
 * between calls; IsNewUiEnabled only reads global settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using GARTARO.Settings;
using GARTARO.Settings.Interfaces;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Reporting;
using OBVEVO.Domain.Declension;

namespace App.Efrsb.CreditorReport
{
	public class FormatHelper
	{
		/// <summary>
		/// Casts the global settings to IAMAPSettings, so a settings object without that interface
		/// throws InvalidCastException; EfrsbUiVersion 3 or higher returns true, 2 or lower false.
		/// </summary>
		[SpecialName]
		public static bool IsNewUiEnabled()
		{
			return ((IAMAPSettings)CommonSettings.AMASettings).EfrsbUiVersion > 2;
		}

		/// <summary>
		/// Unspecified gives an empty string rather than JSON, so an empty result means "no
		/// category".
		/// </summary>
		public static string FormatCategory(MessageType messageType)
		{
			if (messageType != MessageType.Unspecified)
			{
				return MessageExtensions.ToJson(new MessageInfo2(messageType));
			}
			return string.Empty;
		}

		/// <summary>
		/// Reads back the property named by StringTable.bBC() from category JSON.
		/// </summary>
		public static MessageType ParseCategory(string json)
		{
			// Every failure path ends in Unspecified: a malformed or non-object document makes
			// JObject.Parse throw, and a missing property makes the indexer return null so
			// ToString throws, both caught below.
			try
			{
				if (string.IsNullOrEmpty(json))
				{
					return MessageType.Unspecified;
				}
				MessageType result;
				// The TryParse result is ignored; on failure result stays default(MessageType).
				// Enum.TryParse also accepts numeric text, so a digit string parses even if no
				// member has that value.
				Enum.TryParse<MessageType>(JObject.Parse(json)[StringTable.bBC()].ToString(), out result);
				return result;
			}
			catch (Exception)
			{
				return MessageType.Unspecified;
			}
		}

		/// <summary>
		/// Maps a display label to category JSON via FormatCategory, or to an empty string when
		/// nothing matches (null included). Several entries are the same ones FormatCaseForm
		/// returns, for example LocalText616 for Type19 and BEi for Type10.
		/// </summary>
		public static string ResolveLabel(string label)
		{
			// Nine different labels all resolve to Type02; the court-act kind that distinguishes
			// them is not kept.
			if (label == StringTable.BeM()
				|| label == StringTable.BdN()
				|| label == StringTable.Bdp()
				|| label == StringTable.Bfb()
				|| label == StringTable.BEr()
				|| label == StringTable.BEL()
				|| label == StringTable.BER()
				|| label == StringTable.bBc()
				|| label == StringTable.bBD())
			{
				return FormatCategory(MessageType.Type02);
			}
			if (label == StringTable.BEc())
			{
				return FormatCategory(MessageType.Type18);
			}
			if (label == StringTable.LocalText616())
			{
				return FormatCategory(MessageType.Type19);
			}
			if (label == StringTable.bBd())
			{
				return FormatCategory(MessageType.Type05);
			}
			if (label == StringTable.LocalText618())
			{
				return FormatCategory(MessageType.Type20);
			}
			if (label == StringTable.LocalText619())
			{
				return FormatCategory(MessageType.Type07);
			}
			if (label == StringTable.BdJ())
			{
				return FormatCategory(MessageType.Type26);
			}
			if (label == StringTable.bBE())
			{
				return FormatCategory(MessageType.Type21);
			}
			if (label == StringTable.bBe())
			{
				return FormatCategory(MessageType.Type09);
			}
			if (label == StringTable.BEi())
			{
				return FormatCategory(MessageType.Type10);
			}
			if (label == StringTable.yg())
			{
				return FormatCategory(MessageType.Type13);
			}
			if (label == StringTable.bBF())
			{
				return FormatCategory(MessageType.Type51);
			}
			if (label == StringTable.LocalText622())
			{
				return FormatCategory(MessageType.Type22);
			}
			if (label == StringTable.LocalText623())
			{
				return FormatCategory(MessageType.Type15);
			}
			if (label == StringTable.Yg())
			{
				return FormatCategory(MessageType.Type16);
			}
			if (label == StringTable.Yl())
			{
				return FormatCategory(MessageType.Type17);
			}
			return string.Empty;
		}

		/// <summary>
		/// Maps a kind code to a category; unmatched or null input gives Unspecified. Some entries
		/// (ra, aGO, Bpn, aGM, aGo, BmO) are also compared in ParseTerm, where the same text yields
		/// a CourtActKind instead.
		/// </summary>
		public static MessageType ParseKind(string kind)
		{
			if (kind == StringTable.bBf())
			{
				return MessageType.Type02;
			}
			if (kind == StringTable.bBG())
			{
				return MessageType.Type26;
			}
			if (kind == StringTable.aVM())
			{
				return MessageType.Type23;
			}
			if (kind == StringTable.bBg())
			{
				return MessageType.Type24;
			}
			if (kind == StringTable.BJ())
			{
				return MessageType.Type25;
			}
			if (kind == StringTable.Pf())
			{
				return MessageType.Type51;
			}
			if (kind == StringTable.Oc())
			{
				return MessageType.Type27;
			}
			if (kind == StringTable.Ly())
			{
				return MessageType.Type28;
			}
			if (kind == StringTable.Uy())
			{
				return MessageType.Type29;
			}
			if (kind == StringTable.Lo())
			{
				return MessageType.Type19;
			}
			if (kind == StringTable.LQ())
			{
				return MessageType.Type05;
			}
			if (kind == StringTable.bBH())
			{
				return MessageType.Type20;
			}
			if (kind == StringTable.bBh())
			{
				return MessageType.Type07;
			}
			if (kind == StringTable.bBI())
			{
				return MessageType.Type30;
			}
			if (kind == StringTable.Bpn())
			{
				return MessageType.Type22;
			}
			if (kind == StringTable.aGM())
			{
				return MessageType.Type15;
			}
			if (kind == StringTable.aGO())
			{
				return MessageType.Type31;
			}
			if (kind == StringTable.bBi())
			{
				return MessageType.Type32;
			}
			if (kind == StringTable.aUk())
			{
				return MessageType.Type16;
			}
			if (kind == StringTable.Lq())
			{
				return MessageType.Type10;
			}
			if (kind == StringTable.LocalText511())
			{
				return MessageType.Type33;
			}
			if (kind == StringTable.aGo())
			{
				return MessageType.Type34;
			}
			if (kind == StringTable.bBJ())
			{
				return MessageType.Type18;
			}
			if (kind == StringTable.bBj())
			{
				return MessageType.Type35;
			}
			if (kind == StringTable.bBK())
			{
				return MessageType.Type36;
			}
			if (kind == StringTable.bBk())
			{
				return MessageType.Type37;
			}
			if (kind == StringTable.bBL())
			{
				return MessageType.Type38;
			}
			if (kind == StringTable.aUN())
			{
				return MessageType.Type39;
			}
			if (kind == StringTable.ra())
			{
				return MessageType.Type40;
			}
			if (kind == StringTable.Bpa())
			{
				return MessageType.Type41;
			}
			if (kind == StringTable.zG())
			{
				return MessageType.Type42;
			}
			if (kind == StringTable.bBl())
			{
				return MessageType.Type21;
			}
			if (kind == StringTable.bBM())
			{
				return MessageType.Type09;
			}
			if (kind == StringTable.bBm())
			{
				return MessageType.Type44;
			}
			// Two distinct codes both map to Type45.
			if (kind == StringTable.LocalText536() || kind == StringTable.CachedString971())
			{
				return MessageType.Type45;
			}
			if (kind == StringTable.bBN())
			{
				return MessageType.Type48;
			}
			if (kind == StringTable.bBn())
			{
				return MessageType.Type49;
			}
			if (kind == StringTable.CachedString963())
			{
				return MessageType.Type13;
			}
			if (kind == StringTable.CachedString961())
			{
				return MessageType.Type50;
			}
			if (kind == StringTable.CX())
			{
				return MessageType.Type52;
			}
			if (kind == StringTable.Cw())
			{
				return MessageType.Type53;
			}
			if (kind == StringTable.LR())
			{
				return MessageType.Type54;
			}
			if (kind == StringTable.bBO())
			{
				return MessageType.Type55;
			}
			if (kind == StringTable.bBo())
			{
				return MessageType.Type56;
			}
			if (kind == StringTable.bBP())
			{
				return MessageType.Type57;
			}
			if (kind == StringTable.bBp())
			{
				return MessageType.Type58;
			}
			if (kind == StringTable.bBQ())
			{
				return MessageType.Type59;
			}
			if (kind == StringTable.atx())
			{
				return MessageType.Type60;
			}
			if (kind == StringTable.bBq())
			{
				return MessageType.Type61;
			}
			if (kind == StringTable.bBR())
			{
				return MessageType.Type62;
			}
			if (kind == StringTable.bBr())
			{
				return MessageType.Type63;
			}
			if (kind == StringTable.BmO())
			{
				return MessageType.Type64;
			}
			if (kind == StringTable.aty())
			{
				return MessageType.Type65;
			}
			if (kind == StringTable.bBS())
			{
				return MessageType.Type66;
			}
			if (kind == StringTable.bBs())
			{
				return MessageType.Type67;
			}
			if (kind == StringTable.LocalText538())
			{
				return MessageType.Type17;
			}
			if (kind == StringTable.bBT())
			{
				return MessageType.Type68;
			}
			if (kind == StringTable.bBt())
			{
				return MessageType.Type69;
			}
			return MessageType.Unspecified;
		}

		/// <summary>
		/// A court-act kind only exists for Type02; any other category gives Unspecified whatever
		/// the term holds.
		/// </summary>
		public static CourtActKind GetTermByCategory(MessageType messageType, string term, bool isIndividual)
		{
			if (messageType != MessageType.Type02)
			{
				return CourtActKind.Unspecified;
			}
			return ParseTerm(term, isIndividual);
		}

		/// <summary>
		/// Null or empty input gives Unspecified, while a non-empty term that matches nothing gives
		/// Unknown, so callers can tell a missing term from an unrecognized one.
		/// </summary>
		public static CourtActKind ParseTerm(string term, bool isIndividual)
		{
			if (string.IsNullOrEmpty(term))
			{
				return CourtActKind.Unspecified;
			}
			// Terms from here to the isIndividual branch are accepted for both debtor types.
			if (term == StringTable.awP())
			{
				return CourtActKind.ExtendProcedureTerm;
			}
			if (term == StringTable.aGq())
			{
				return CourtActKind.AmendCourtAct;
			}
			if (term == StringTable.aGT())
			{
				return CourtActKind.CancelCourtAct;
			}
			if (term == StringTable.awn())
			{
				return CourtActKind.CompleteLiquidation;
			}
			if (term == StringTable.ra())
			{
				return CourtActKind.ResumeProceedings;
			}
			if (term == StringTable.rA())
			{
				return CourtActKind.ApproveManager;
			}
			if (term == StringTable.aGO())
			{
				return CourtActKind.TerminateProceedings;
			}
			if (term == StringTable.Bpn())
			{
				return CourtActKind.RemoveManager;
			}
			if (term == StringTable.awf())
			{
				return CourtActKind.ManagerActionsUnlawful;
			}
			if (term == StringTable.awH())
			{
				return CourtActKind.ManagerDamages;
			}
			if (term == StringTable.aGr())
			{
				return CourtActKind.ThirdPartyRepayment;
			}
			if (term == StringTable.aGt())
			{
				return CourtActKind.OtherActs;
			}
			// Each debtor type has its own term set, and a term from the other set is not
			// recognized. Example: term equal to aGU with isIndividual false skips this block,
			// matches nothing in the else block and returns Unknown.
			if (isIndividual)
			{
				if (term == StringTable.aGU())
				{
					return CourtActKind.IndividualRestructuring;
				}
				if (term == StringTable.aGm())
				{
					return CourtActKind.ApproveRestructuringPlan;
				}
				if (term == StringTable.aGn())
				{
					return CourtActKind.CompleteRestructuring;
				}
				if (term == StringTable.awA())
				{
					return CourtActKind.IndividualAssetSale;
				}
				if (term == StringTable.aGQ())
				{
					return CourtActKind.DischargeDenied;
				}
				if (term == StringTable.aGs())
				{
					return CourtActKind.CompleteAssetSale;
				}
			}
			else
			{
				if (term == StringTable.aGR())
				{
					return CourtActKind.IntroduceObservation;
				}
				if (term == StringTable.aGo())
				{
					return CourtActKind.IntroduceExternalManagement;
				}
				if (term == StringTable.BmO())
				{
					return CourtActKind.IntroduceFinancialRecovery;
				}
				if (term == StringTable.aGM())
				{
					return CourtActKind.DeclareLiquidation;
				}
				if (term == StringTable.aWK())
				{
					return CourtActKind.RefuseBankruptcy;
				}
				if (term == StringTable.aWD())
				{
					return CourtActKind.DeveloperBankruptcy;
				}
				if (term == StringTable.awM())
				{
					return CourtActKind.TransferCase;
				}
			}
			return CourtActKind.Unknown;
		}

		/// <summary>
		/// Looks up the Record matching the row and serializes it with FormatRecord.
		/// </summary>
		public static string FormatParty(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			return FormatRecord(EntryLookup.FindByMatch(row));
		}

		public static string FormatRecord(Record record)
		{
			return PayloadExtensions.ToJson(new RecordPayload(record));
		}

		public static string FormatItem(BankContactCollection.ContactRow item)
		{
			return ContractorExtensions.ToJson(new Contractor(item));
		}

		/// <summary>
		/// This and the next two methods differ only in which builder groups the records. Each
		/// serializes the result with Newtonsoft's default settings.
		/// </summary>
		public static string SerializeList(IEnumerable<ProcedureRecord> records)
		{
			return JsonConvert.SerializeObject((object)CreditorReportBuilder.BuildClaimGroups(records));
		}

		public static string SerializeRecords(IEnumerable<ProcedureRecord> records)
		{
			return JsonConvert.SerializeObject((object)NoticeFactory.BuildReportGroups(records));
		}

		public static string SerializeGroups(Dictionary<string, List<ProcedureRecord>> groups)
		{
			return JsonConvert.SerializeObject((object)NoticeFactory.BuildReportGroupsByKey(groups));
		}

		/// <summary>
		/// Falls back to Slot01 when no record matches or it has no category; FormatRole has no
		/// case for Slot01, so that path yields an empty string. Example: a row with no matching
		/// record → null → Slot01 → "".
		/// </summary>
		public static string FormatPartyOrDefault(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			return FormatRole(EntryLookup.FindByMatch(row)?.GetCategory() ?? Record.CategoryKind.Slot01);
		}

		/// <summary>
		/// Returns the description text that DescriptionExtensions provides for the time-zone
		/// value.
		/// </summary>
		public static string FormatStatus(TimeZoneKind timeZone)
		{
			return DescriptionExtensions.GetDescription(timeZone);
		}

		/// <summary>
		/// Slots 02 through 12 map one-to-one onto time zones ordered from Kaliningrad east to
		/// Kamchatka; Slot01 and any other value give an empty string.
		/// </summary>
		public static string FormatRole(Record.CategoryKind category)
		{
			switch (category)
			{
			case Record.CategoryKind.Slot02:
				return FormatStatus(TimeZoneKind.Kaliningrad);
			case Record.CategoryKind.Slot03:
				return FormatStatus(TimeZoneKind.Moscow);
			case Record.CategoryKind.Slot04:
				return FormatStatus(TimeZoneKind.Samara);
			case Record.CategoryKind.Slot05:
				return FormatStatus(TimeZoneKind.Yekaterinburg);
			case Record.CategoryKind.Slot06:
				return FormatStatus(TimeZoneKind.Omsk);
			case Record.CategoryKind.Slot07:
				return FormatStatus(TimeZoneKind.Krasnoyarsk);
			case Record.CategoryKind.Slot08:
				return FormatStatus(TimeZoneKind.Irkutsk);
			case Record.CategoryKind.Slot09:
				return FormatStatus(TimeZoneKind.Yakutsk);
			case Record.CategoryKind.Slot10:
				return FormatStatus(TimeZoneKind.Vladivostok);
			case Record.CategoryKind.Slot11:
				return FormatStatus(TimeZoneKind.Magadan);
			case Record.CategoryKind.Slot12:
				return FormatStatus(TimeZoneKind.Kamchatka);
			default:
				return string.Empty;
			}
		}

		/// <summary>
		/// Produces the label for a category. Type02 labels depend on the court-act kind, and any
		/// category or kind without a specific label falls back to MessageTypeExtensions.GetTitle.
		/// </summary>
		public static string FormatCaseForm(MessageType messageType, CourtActKind courtActKind)
		{
			switch (messageType)
			{
			case MessageType.Type02:
				// Kinds share labels here: the five opening kinds map to BeM and the three
				// completion kinds to BEr. Unspecified, Unknown and the other unlisted kinds get
				// the generic title.
				switch (courtActKind)
				{
				case CourtActKind.IntroduceExternalManagement:
				case CourtActKind.DeclareLiquidation:
				case CourtActKind.IntroduceObservation:
				case CourtActKind.IndividualRestructuring:
				case CourtActKind.IndividualAssetSale:
					return StringTable.BeM();
				case CourtActKind.CompleteRestructuring:
				case CourtActKind.CompleteAssetSale:
				case CourtActKind.CompleteLiquidation:
					return StringTable.BEr();
				case CourtActKind.TerminateProceedings:
					return StringTable.BER();
				case CourtActKind.ThirdPartyRepayment:
					return StringTable.BfC();
				case CourtActKind.DischargeDenied:
					return StringTable.BEL();
				case CourtActKind.ManagerActionsUnlawful:
					return StringTable.bBU();
				case CourtActKind.ManagerDamages:
					return StringTable.bBu();
				case CourtActKind.ExtendProcedureTerm:
					return StringTable.BdN();
				default:
					return MessageTypeExtensions.GetTitle(messageType);
				}
			case MessageType.Type19:
				return StringTable.LocalText616();
			case MessageType.Type05:
				return StringTable.bBd();
			case MessageType.Type20:
				return StringTable.LocalText618();
			case MessageType.Type07:
				return StringTable.LocalText619();
			case MessageType.Type21:
				return StringTable.bBV();
			case MessageType.Type09:
				return StringTable.bBv();
			case MessageType.Type22:
				return StringTable.LocalText622();
			case MessageType.Type15:
				return StringTable.bBW();
			case MessageType.Type16:
				return StringTable.Yg();
			case MessageType.Type10:
				return StringTable.BEi();
			case MessageType.Type13:
				return StringTable.yg();
			case MessageType.Type18:
				return StringTable.BEc();
			case MessageType.Type17:
				return StringTable.Yl();
			default:
				return MessageTypeExtensions.GetTitle(messageType);
			}
		}

		/// <summary>
		/// Both Column49 and Column50 must be non-null, or the result is empty. Their times go into
		/// format BZp as arguments 0 and 1, using the current culture's short time pattern.
		/// </summary>
		public static string FormatPeriod(ManagerDataSet.ManagerRow row)
		{
			if (!row.IsColumn49Null() && !row.IsColumn50Null())
			{
				return string.Format(StringTable.BZp(), (object)row.Column49.ToShortTimeString(), (object)row.Column50.ToShortTimeString());
			}
			return string.Empty;
		}

		/// <summary>
		/// Column29 selects the column set: 0 joins Column07, 06, 08, 09 in that order; 1 joins
		/// Column22, 21, 23, 24; 2 returns Column25 unchanged; null or any other value gives an
		/// empty string.
		/// </summary>
		public static string FormatQuantity(ManagerDataSet.ManagerRow row)
		{
			if (row.IsColumn29Null())
			{
				return string.Empty;
			}
			switch (row.Column29)
			{
			case 0:
				return TextUtils.JoinParts(row.Column07, row.Column06, row.Column08, row.Column09, TextUtils.JoinMode.Standard);
			case 1:
				return TextUtils.JoinParts(row.Column22, row.Column21, row.Column23, row.Column24, TextUtils.JoinMode.Standard);
			case 2:
				return row.Column25;
			default:
				return string.Empty;
			}
		}

		/// <summary>
		/// Each missing piece returns an empty string: a null Column05, an empty Guid key, no
		/// contacts, or a null or empty Region.
		/// </summary>
		public static string FormatPrepositionalName(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			if (row.IsColumn05Null() || row.IdentifierValue2 == default(Guid))
			{
				return string.Empty;
			}
			BankContactCollection contacts = AddressRepository.LoadByKey(row.IdentifierValue2, null, null);
			if (!contacts.Items.Any())
			{
				return string.Empty;
			}
			// Only the first loaded contact is used; any further contacts are ignored.
			BankContactCollection.ContactRow contact = contacts.Items[0];
			if (contact.IsRegionNull() || string.IsNullOrEmpty(contact.Region))
			{
				return string.Empty;
			}
			// Declines the region text into the prepositional case without a preposition.
			return TextUtils.DeclinePhrase(contact.Region, Padezh.PrepositionalNoPreposition);
		}

		/// <summary>
		/// PrimaryName is preferred; SecondaryName is used when the primary is null or empty. With
		/// neither, StringTable.and() is returned alone.
		/// </summary>
		public static string FormatDisplayName(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			string text = ((!row.IsPrimaryNameNull()) ? row.PrimaryName : string.Empty);
			if (string.IsNullOrEmpty(text))
			{
				text = ((!row.IsSecondaryNameNull()) ? row.SecondaryName : string.Empty);
			}
			if (string.IsNullOrEmpty(text))
			{
				return StringTable.and();
			}
			// Argument 0 is aas() only when the name does not already contain the and() text and
			// is empty otherwise; argument 1 is the name. IndexOf(string) here compares using the
			// current culture.
			return string.Format(StringTable.cC(), (object)((text.IndexOf(StringTable.and()) == -1) ? StringTable.aas() : string.Empty), (object)text);
		}
	}
}
