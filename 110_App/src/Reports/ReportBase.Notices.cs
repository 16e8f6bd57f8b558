/*
 * Builds the localized paragraphs of report notices and letters from the first procedure, debtor
 * and manager rows held by the report, plus a deadline line, an amount line and an embedded
 * manager image. BuildNoticeText and BuildShortNotice follow the same sequence. They write a basis
 * phrase chosen by ShortValue1, the case date and number, a kind-specific introduction from
 * SetSalutations, the debtor part, the manager identity, an optional mailing address and a
 * membership-organization tail. BuildDateLine, BuildDebtorDetails and BuildDebtorName are helpers
 * for those two builders. BuildHeader, BuildLetterPreamble and BuildSection assemble other
 * fragments from the same rows. SetSalutations must run before its ref outputs are appended,
 * because until then they hold only the caller's defaults.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using AmaCore;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using PersonalPropertyReports;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Declension;

namespace Reports
{
    public abstract partial class ReportBase
	{
        /// <summary>
        /// Returns null when there are no procedure rows. Otherwise it reads only row 0 of
        /// Procedures, Debtors and Managers, and it indexes Debtors and Managers without checking
        /// their counts, so those tables must not be empty whenever a procedure exists.
        /// </summary>
        private string BuildNoticeText(Guid documentTypeId)
		{
			if (this.Loans().Procedures.Count > 0)
			{
				StringBuilder stringBuilder = new StringBuilder();
				DebtorTable.DebtorRow debtor = this.Items().Debtors[0];
				ManagerDataSet.ManagerRow manager = this.Taxes().Managers[0];
				ManagerProcedureDataSet.ManagerProcedureRow procedure = this.Loans().Procedures[0];
				// The three flags come from ProcedureTypeId. Together they decide whether the
				// debtor is described through BuildDebtorDetails or by organization fields, and
				// they feed skipAddress below.
				bool isPersonalFirst = RecordHelper.IsGuidOfType(procedure.ProcedureTypeId, RecordHelper.OwnershipType2.PersonalFirst);
				bool isSeparate = RecordHelper.IsGuidOfType(procedure.ProcedureTypeId, RecordHelper.OwnershipType2.Separate);
				bool isPersonalSecond = RecordHelper.IsGuidOfType(procedure.ProcedureTypeId, RecordHelper.OwnershipType2.PersonalSecond);
				// The court is the Name of the first address loaded by IdentifierValue2, declined
				// into the genitive so that it reads correctly after the ruling or decision
				// prefix.
				string courtName = TextUtils.DeclinePhrase(AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Addresses[0].Name, Padezh.Genitive);
				bool isGroupOne = this.IsGroupOneProduct(documentTypeId);
				// The manager's mailing address is left out for group-two products unless the
				// product is also group one and the procedure is PersonalFirst or Separate.
				// Example: group two, group one, Separate gives true && (false || (false &&
				// false)) = false, so the address is written; group two without group one gives
				// true && true = true, so it is skipped.
				bool skipAddress = this.IsGroupTwoProduct(documentTypeId) && (!isGroupOne || (!isPersonalFirst && !isSeparate));
				// ShortValue1 chooses the basis. 1 appends the ruling prefix and the court, 0 the
				// decision prefix and the court, and 2 the act prefix and the genitive
				// FirstAuthorityName. Any other value appends no prefix, so the text opens
				// directly with the case date.
				switch (procedure.ShortValue1)
				{
				case 1:
					stringBuilder.Append(StringTable.CourtRulingPrefix()).Append(courtName);
					break;
				case 0:
					stringBuilder.Append(StringTable.CourtDecisionPrefix()).Append(courtName);
					break;
				case 2:
					stringBuilder.Append(StringTable.AuthorityActPrefix()).Append(TextUtils.DeclinePhrase(procedure.FirstAuthorityName, Padezh.Genitive));
					break;
				}
				stringBuilder.Append(StringTable.CaseDatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.CaseDateSuffix());
				// The typed DateValue13 accessor throws on DBNull, so the extra date in its prefix
				// and suffix is written only after the null check.
				if (!procedure.IsDateValue13Null())
				{
					stringBuilder.Append(StringTable.ExtraDatePrefix());
					stringBuilder.Append(procedure.DateValue13.ToShortDateString()).Append(StringTable.ExtraDateSuffix());
				}
				stringBuilder.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
				// These defaults survive when SetSalutations receives a kind it does not handle.
				// In that case the introduction stays empty and the separator stays a single
				// space.
				string procedureIntro = string.Empty;
				string procedureAblative = string.Empty;
				string procedureDative = string.Empty;
				string separator = StringTable.Space();
				RecordHelper.FindAssetType(procedure.ProcedureTypeId, null);
				this.SetSalutations(procedure, ref procedureIntro, ref procedureAblative, ref procedureDative, ref separator);
				// The separator joins the basis sentence to the debtor text. For managed, final
				// and separate kinds SetSalutations replaces it with ManagedSeparator.
				stringBuilder.Append(separator);
				// Personal and separate procedures get the person-style block from
				// BuildDebtorDetails. All other kinds describe the debtor as an organization: its
				// name, two codes read from the columns named by LocalText703 and LocalText702
				// (each with its own fallback text), and the four address parts joined in Compact
				// mode.
				if (isSeparate || isPersonalFirst || isPersonalSecond)
				{
					stringBuilder.Append(this.BuildDebtorDetails(debtor, isPersonalFirst, isPersonalSecond, isGroupOne));
				}
				else
				{
					stringBuilder.Append(debtor.Name);
					stringBuilder.Append(StringTable.FirstCodeLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText703(), StringTable.MissingCodeText()));
					stringBuilder.Append(StringTable.SecondCodeLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.BlankText()));
					stringBuilder.Append(StringTable.AddressLabel());
					stringBuilder.Append(TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Compact)).Append(StringTable.SentenceEnd());
				}
				// Only the document type whose GUID is built from this constant gets the extra
				// note after the debtor part.
				if (documentTypeId == CommonHelpers.GuidFromLong(10617L))
				{
					stringBuilder.Append(StringTable.SpecialTypeNote());
				}
				stringBuilder.Append(procedureIntro);
				// Only PersonalSecond procedures insert the trade-date description, which is built
				// from the procedure and the declined court name.
				if (isPersonalSecond)
				{
					stringBuilder.Append(ProcedureService.DescribeTradeDates(procedure, courtName));
				}
				// withExtraDate is true here, so BuildDateLine can add DateValue14 to the second
				// basis. BuildShortNotice builds its second basis inline instead.
				stringBuilder.Append(this.BuildDateLine(procedure, procedureAblative, courtName, true));
				// When the boolean Column05 is true, an empty string fills the ManagerIntroFormat
				// placeholder; otherwise LocalText538 fills it. The abbreviated manager name
				// follows.
				stringBuilder.Append(string.Format(StringTable.ManagerIntroFormat(), Interaction.IIf(manager.Column05, string.Empty, StringTable.LocalText538()))).Append(this.GetAbbreviatedName(false));
				stringBuilder.Append(StringTable.ManagerCodeLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.LocalText702(), StringTable.BlankText()));
				stringBuilder.Append(StringTable.RegNumberLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.RegNumberColumn(), StringTable.MissingCodeText()));
				if (!skipAddress)
				{
					if (isGroupOne)
					{
						stringBuilder.Append(StringTable.SpecialAddressText());
					}
					else
					{
						stringBuilder.Append(StringTable.AddressIntro()).Append(procedureDative).Append(StringTable.AddressIntroEnd());
					}
					// The address falls back in three steps. First the MailAddressColumn value is
					// used, then Column07, Column06, Column08 and Column09 joined in Compact mode,
					// and last BlankText when both are null or empty.
					string mailAddress = ProcedureService.GetRowValueText(manager, StringTable.MailAddressColumn(), string.Empty);
					if (string.IsNullOrEmpty(mailAddress))
					{
						mailAddress = TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, TextUtils.JoinMode.Compact);
					}
					if (string.IsNullOrEmpty(mailAddress))
					{
						mailAddress = StringTable.BlankText();
					}
					stringBuilder.Append(mailAddress);
				}
				stringBuilder.Append(StringTable.NoticeSeparator());
				// Column36, when present, is declined through DebtorRepository2.DeclineName;
				// otherwise the phrase in Column16 is declined. Both give the genitive for use
				// after the membership prefix.
				string organization;
				if (manager.IsColumn36Null())
				{
					organization = TextUtils.DeclinePhrase(manager.Column16, Padezh.Genitive);
				}
				else
				{
					organization = DebtorRepository2.DeclineName(manager.Column36, Padezh.Genitive);
				}
				// The character with code 150 is placed between a space and the membership prefix.
				stringBuilder.Append(StringTable.Space()).Append(Strings.Chr(150)).Append(StringTable.MembershipPrefix()).Append(organization);
				stringBuilder.Append(StringTable.FirstCodeLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.OrgFirstCodeColumn(), StringTable.MissingCodeText()));
				stringBuilder.Append(StringTable.SecondCodeLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.OrgSecondCodeColumn(), StringTable.BlankText()));
				stringBuilder.Append(StringTable.AddressLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.OrgAddressColumn(), StringTable.BlankText()));
				stringBuilder.Append(StringTable.NoticeEnd());
				return stringBuilder.ToString();
			}
			return null;
		}

        /// <summary>
        /// Follows the same sequence as BuildNoticeText, with four differences. It has no
        /// special-type note and no trade dates. The debtor address ends with
        /// ShortNoticeAddressEnd. The second basis is built inline. A time-and-date footer is
        /// appended at the end.
        /// </summary>
        private string BuildShortNotice(Guid documentTypeId)
		{
			if (this.Loans().Procedures.Count > 0)
			{
				StringBuilder stringBuilder = new StringBuilder();
				DebtorTable.DebtorRow debtor = this.Items().Debtors[0];
				ManagerDataSet.ManagerRow manager = this.Taxes().Managers[0];
				ManagerProcedureDataSet.ManagerProcedureRow procedure = this.Loans().Procedures[0];
				bool isPersonalFirst = RecordHelper.IsGuidOfType(procedure.ProcedureTypeId, RecordHelper.OwnershipType2.PersonalFirst);
				bool isSeparate = RecordHelper.IsGuidOfType(procedure.ProcedureTypeId, RecordHelper.OwnershipType2.Separate);
				bool isPersonalSecond = RecordHelper.IsGuidOfType(procedure.ProcedureTypeId, RecordHelper.OwnershipType2.PersonalSecond);
				string courtName = TextUtils.DeclinePhrase(AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Addresses[0].Name, Padezh.Genitive);
				bool isGroupOne = this.IsGroupOneProduct(documentTypeId);
				bool skipAddress = this.IsGroupTwoProduct(documentTypeId) && (!isGroupOne || (!isPersonalFirst && !isSeparate));
				// Unlike the switch in BuildNoticeText, this chain maps every nonzero value other
				// than 2 to the ruling prefix. For example, ShortValue1 = 3 writes the ruling
				// prefix and the court here, while BuildNoticeText writes no prefix.
				if (procedure.ShortValue1 == 2)
				{
					stringBuilder.Append(StringTable.AuthorityActPrefix()).Append(TextUtils.DeclinePhrase(procedure.FirstAuthorityName, Padezh.Genitive));
				}
				else if (procedure.ShortValue1 != 0)
				{
					stringBuilder.Append(StringTable.CourtRulingPrefix()).Append(courtName);
				}
				else
				{
					stringBuilder.Append(StringTable.CourtDecisionPrefix()).Append(courtName);
				}
				stringBuilder.Append(StringTable.CaseDatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.CaseDateSuffix());
				if (!procedure.IsDateValue13Null())
				{
					stringBuilder.Append(StringTable.ExtraDatePrefix());
					stringBuilder.Append(procedure.DateValue13.ToShortDateString()).Append(StringTable.ExtraDateSuffix());
				}
				stringBuilder.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
				string procedureIntro = string.Empty;
				string procedureAblative = string.Empty;
				string procedureDative = string.Empty;
				string separator = StringTable.Space();
				this.SetSalutations(procedure, ref procedureIntro, ref procedureAblative, ref procedureDative, ref separator);
				stringBuilder.Append(separator);
				if (isSeparate || isPersonalFirst || isPersonalSecond)
				{
					stringBuilder.Append(this.BuildDebtorDetails(debtor, isPersonalFirst, isPersonalSecond, isGroupOne));
				}
				else
				{
					stringBuilder.Append(debtor.Name);
					stringBuilder.Append(StringTable.FirstCodeLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText703(), StringTable.MissingCodeText()));
					stringBuilder.Append(StringTable.SecondCodeLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.BlankText()));
					stringBuilder.Append(StringTable.AddressLabel());
					stringBuilder.Append(TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Compact));
					stringBuilder.Append(StringTable.ShortNoticeAddressEnd());
				}
				stringBuilder.Append(procedureIntro);
				// A nonzero ShortValue2 appends only the ablative document text. Zero appends a
				// second ruling clause built from DateValue3, an optional DateValue14 and the case
				// number, followed by the lowercased ablative text. This mapping differs from
				// BuildDateLine, where 0 selects the decision prefix.
				if (procedure.ShortValue2 != 0)
				{
					stringBuilder.Append(procedureAblative);
				}
				else
				{
					stringBuilder.Append(StringTable.CourtRulingPrefix()).Append(courtName);
					stringBuilder.Append(StringTable.CaseDatePrefix()).Append(procedure.DateValue3.ToShortDateString() + StringTable.CaseDateSuffix());
					if (!procedure.IsDateValue14Null())
					{
						stringBuilder.Append(StringTable.ExtraDatePrefix());
						stringBuilder.Append(procedure.DateValue14.ToShortDateString()).Append(StringTable.ExtraDateSuffix());
					}
					stringBuilder.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
					stringBuilder.Append(StringTable.Space() + procedureAblative.ToLower());
				}
				stringBuilder.Append(string.Format(StringTable.ManagerIntroFormat(), Interaction.IIf(manager.Column05, string.Empty, StringTable.LocalText538()))).Append(this.GetAbbreviatedName(false));
				stringBuilder.Append(StringTable.ManagerCodeLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.LocalText702(), StringTable.BlankText()));
				stringBuilder.Append(StringTable.RegNumberLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.RegNumberColumn(), StringTable.MissingCodeText()));
				if (!skipAddress)
				{
					if (isGroupOne)
					{
						stringBuilder.Append(StringTable.SpecialAddressText());
					}
					else
					{
						stringBuilder.Append(StringTable.AddressIntro()).Append(procedureDative).Append(StringTable.AddressIntroEnd());
					}
					string mailAddress = ProcedureService.GetRowValueText(manager, StringTable.MailAddressColumn(), string.Empty);
					if (string.IsNullOrEmpty(mailAddress))
					{
						mailAddress = TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, TextUtils.JoinMode.Compact);
					}
					if (string.IsNullOrEmpty(mailAddress))
					{
						mailAddress = StringTable.BlankText();
					}
					stringBuilder.Append(mailAddress);
				}
				stringBuilder.Append(StringTable.NoticeSeparator());
				string organization;
				if (manager.IsColumn36Null())
				{
					organization = TextUtils.DeclinePhrase(manager.Column16, Padezh.Genitive);
				}
				else
				{
					organization = DebtorRepository2.DeclineName(manager.Column36, Padezh.Genitive);
				}
				stringBuilder.Append(StringTable.Space()).Append(Strings.Chr(150)).Append(StringTable.MembershipPrefix()).Append(organization);
				stringBuilder.Append(StringTable.FirstCodeLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.OrgFirstCodeColumn(), StringTable.MissingCodeText()));
				stringBuilder.Append(StringTable.SecondCodeLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.OrgSecondCodeColumn(), StringTable.BlankText()));
				stringBuilder.Append(StringTable.AddressLabel()).Append(ProcedureService.GetRowValueText(manager, StringTable.OrgAddressColumn(), StringTable.BlankText()));
				stringBuilder.Append(StringTable.NoticeEnd());
				// The footer shows UnknownTimeText unless Column04 is not null. In that case it
				// shows DateValue6's short time and short date through TimeDateFormat.
				string present = StringTable.UnknownTimeText();
				if (!procedure.IsColumn04Null())
				{
					present = string.Format(StringTable.TimeDateFormat(), procedure.DateValue6.ToShortTimeString(), procedure.DateValue6.ToShortDateString());
				}
				stringBuilder.AppendFormat(StringTable.ShortNoticeFooterFormat(), present);
				return stringBuilder.ToString();
			}
			return null;
		}

        /// <summary>
        /// Fills the ref outputs for the first-row procedure and changes nothing when the procedure
        /// is null. The ablative and dative document texts are always set for a non-null procedure.
        /// The introduction and separator change only for the kinds listed in the switch; any other
        /// kind keeps the caller's values.
        /// </summary>
        private void SetSalutations(ManagerProcedureDataSet.ManagerProcedureRow procedure, ref string procedureIntro, ref string procedureAblative, ref string procedureDative, ref string separator)
		{
			if (procedure != null)
			{
				procedureAblative = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Ablative, true, false, true);
				procedureDative = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Dative, false, true, true);
				// Primary and secondary kinds are handled in pairs that share one introduction.
				// Managed, final and separate kinds also switch the separator to ManagedSeparator.
				switch (FoundationTextBuilder.GetKindForDocument(procedure))
				{
				case RecordHelper.OwnershipType2.Secondary:
				case RecordHelper.OwnershipType2.Primary:
					procedureIntro = StringTable.ProcedureIntroSecondary();
					break;
				case RecordHelper.OwnershipType2.SecondaryVariant:
				case RecordHelper.OwnershipType2.PrimaryVariant:
					procedureIntro = StringTable.ProcedureIntroVariant();
					break;
				case RecordHelper.OwnershipType2.SecondaryManaged:
				case RecordHelper.OwnershipType2.PrimaryManaged:
					procedureIntro = StringTable.ProcedureIntroManaged();
					separator = StringTable.ManagedSeparator();
					break;
				case RecordHelper.OwnershipType2.SecondaryFinal:
				case RecordHelper.OwnershipType2.PrimaryFinal:
					procedureIntro = StringTable.ProcedureIntroFinal();
					separator = StringTable.ManagedSeparator();
					break;
				case RecordHelper.OwnershipType2.Separate:
					procedureIntro = StringTable.ProcedureIntroSeparate();
					separator = StringTable.ManagedSeparator();
					break;
				case RecordHelper.OwnershipType2.PersonalFirst:
					// -(flag ? 1 : 0) == 0 holds exactly when GenderFlag converts to false. So
					// false selects PersonalIntro and true selects PersonalIntroAlt; for example,
					// true gives -1, which is not 0, so the Alt text is chosen. The kind suffix is
					// then joined through VB object addition and converted back to a string.
					procedureIntro = Conversions.ToString(Operators.AddObject(Interaction.IIf(-(Conversions.ToBoolean(this.Items().Debtors[0].GenderFlag) ? 1 : 0) == 0, StringTable.PersonalIntro(), StringTable.PersonalIntroAlt()), StringTable.PersonalFirstSuffix()));
					break;
				case RecordHelper.OwnershipType2.PersonalSecond:
					procedureIntro = Conversions.ToString(Operators.AddObject(Interaction.IIf(-(Conversions.ToBoolean(this.Items().Debtors[0].GenderFlag) ? 1 : 0) == 0, StringTable.PersonalIntro(), StringTable.PersonalIntroAlt()), StringTable.PersonalSecondSuffix()));
					break;
				}
			}
		}

        /// <summary>
        /// The name is built from the last, first and middle name columns. An empty result writes
        /// BlankText. When neither personal flag is set (the separate kind in the callers), the
        /// full name is declined into the genitive; personal kinds keep the formatted name as it
        /// is. After the name come the detail fields, the registration number and the second code.
        /// An extra code follows only for two abju values. Then come the address, any former names
        /// and a closing sentence end.
        /// </summary>
        private string BuildDebtorDetails(DebtorTable.DebtorRow debtor, bool isPersonalFirst, bool isPersonalSecond, bool isGroupOne)
		{
			string str = TextUtils.FormatPersonName(ProcedureService.GetRowValueText(debtor, StringTable.LastNameColumn(), string.Empty), ProcedureService.GetRowValueText(debtor, StringTable.FirstNameColumn(), string.Empty), ProcedureService.GetRowValueText(debtor, StringTable.MiddleNameColumn(), string.Empty));
			StringBuilder stringBuilder = new StringBuilder();
			if (string.IsNullOrEmpty(str))
			{
				stringBuilder.Append(StringTable.BlankText());
			}
			else if (!(isPersonalFirst | isPersonalSecond))
			{
				DeclensionFIOInfo fioInfo = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
				stringBuilder.Append(DeclensionExtensions.DeclineFullName(fioInfo, Padezh.Genitive));
			}
			else
			{
				stringBuilder.Append(str);
			}
			stringBuilder.Append(StringTable.FirstDetailLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.FirstDetailColumn(), StringTable.BlankText()));
			stringBuilder.Append(StringTable.SecondDetailLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.SecondDetailColumn(), StringTable.BlankText()));
			stringBuilder.Append(StringTable.RegNumberLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.RegNumberColumn(), StringTable.MissingCodeText()));
			stringBuilder.Append(StringTable.SecondCodeLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.BlankText()));
			// abju is compared with two GUIDs built from constants, and the extra code label and
			// value are written only when it matches one of them.
			if (this.abju == CommonHelpers.GuidFromLong(10608L) | this.abju == CommonHelpers.GuidFromLong(10609L))
			{
				stringBuilder.Append(StringTable.ExtraCodeLabel()).Append(ProcedureService.GetRowValueText(debtor, StringTable.LocalText703(), StringTable.MissingCodeText()));
			}
			// When all four address parts are null or empty, the free-form AddressText is written
			// under AddressTextLabel. Otherwise the joined parts are written under
			// AddressPartsLabel. Group-one products replace either label with
			// SpecialResidenceText, but the value is still chosen by this same test.
			bool noAddressParts = string.IsNullOrEmpty(debtor.AddressPart1) && string.IsNullOrEmpty(debtor.AddressPart2) && string.IsNullOrEmpty(debtor.AddressPart3) && string.IsNullOrEmpty(debtor.AddressPart4);
			if (isGroupOne)
			{
				stringBuilder.Append(StringTable.SpecialResidenceText());
			}
			else
			{
				stringBuilder.Append(Interaction.IIf(noAddressParts, StringTable.AddressTextLabel(), StringTable.AddressPartsLabel()));
			}
			if (noAddressParts)
			{
				stringBuilder.Append(debtor.AddressText);
			}
			else
			{
				stringBuilder.Append(TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Compact));
			}
			// Former names are inserted through FormerNamesFormat only when BuildDebtorName
			// returns text, so debtors without stored former names get nothing here.
			string formerNames = this.BuildDebtorName(debtor);
			if (!string.IsNullOrEmpty(formerNames))
			{
				stringBuilder.AppendFormat(StringTable.FormerNamesFormat(), formerNames);
			}
			return stringBuilder.Append(StringTable.SentenceEnd()).ToString();
		}

        /// <summary>
        /// Returns an empty string for a null debtor or a null FormerNamesJson. Otherwise the JSON
        /// is deserialized into a list of DebtorFIO and formatted together with the current name.
        /// Malformed JSON makes JavaScriptSerializer throw, and nothing in this method catches it.
        /// </summary>
        private string BuildDebtorName(DebtorTable.DebtorRow debtor)
		{
			if (debtor == null)
			{
				return string.Empty;
			}
			DebtorFIO debtorFIO = new DebtorFIO();
			debtorFIO.Lastname = debtor.LastName;
			debtorFIO.Firstname = debtor.FirstName;
			debtorFIO.Middlename = debtor.MiddleName;
			List<DebtorFIO> list = null;
			if (debtor.IsFormerNamesJsonNull())
			{
				return string.Empty;
			}
			list = new JavaScriptSerializer().Deserialize<List<DebtorFIO>>(debtor.FormerNamesJson);
			return DebtorNameFormatter.FormatCountAndNames(debtorFIO, list, false);
		}

        /// <summary>
        /// Unlike the other builders, this returns an empty string rather than null when there are
        /// no procedures. Here the case number comes before the optional DateValue13, which is
        /// inserted through HeaderExtraDateFormat instead of the prefix and suffix pair.
        /// </summary>
        private string BuildHeader()
		{
			StringBuilder stringBuilder = new StringBuilder();
			if (this.Loans().Procedures.Count > 0)
			{
				_ = this.Items().Debtors[0];
				ManagerProcedureDataSet.ManagerProcedureRow procedure = this.Loans().Procedures[0];
				string courtName = TextUtils.DeclinePhrase(AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Addresses[0].Name, Padezh.Genitive);
				stringBuilder.Append(StringTable.HeaderStart());
				switch (procedure.ShortValue1)
				{
				case 1:
					stringBuilder.Append(StringTable.HeaderRulingPrefix()).Append(courtName);
					break;
				case 0:
					stringBuilder.Append(StringTable.HeaderDecisionPrefix()).Append(courtName);
					break;
				case 2:
					stringBuilder.Append(StringTable.HeaderAuthorityPrefix()).Append(TextUtils.DeclinePhrase(procedure.FirstAuthorityName, Padezh.Genitive));
					break;
				}
				stringBuilder.Append(StringTable.CaseDatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.CaseDateSuffix());
				stringBuilder.Append(StringTable.HeaderCaseNumberPrefix()).Append(procedure.CaseNumber);
				if (!procedure.IsDateValue13Null())
				{
					stringBuilder.AppendFormat(StringTable.HeaderExtraDateFormat(), procedure.DateValue13.ToShortDateString());
				}
				stringBuilder.Append(StringTable.HeaderDebtorPrefix());
				// Joint ownership, as recorded for ProcedureTypeId, names the debtor through
				// GetFullNameGenitive; every other type uses GetFirstItemName.
				stringBuilder.Append(Interaction.IIf(RecordHelper.IsJointOwnershipInDb(procedure.ProcedureTypeId), this.GetFullNameGenitive(), this.GetFirstItemName()));
				stringBuilder.Append(StringTable.HeaderDebtorSuffix());
				// The empty tail is used when Column21 is null or TextValue7 is empty, and the
				// filled tail only when both checks pass.
				if (procedure.IsColumn21Null() || string.IsNullOrEmpty(procedure.TextValue7))
				{
					stringBuilder.Append(StringTable.HeaderTailEmpty());
				}
				else
				{
					stringBuilder.Append(StringTable.HeaderTailFilled());
				}
			}
			return stringBuilder.ToString();
		}

        /// <summary>
        /// Returns procedureText unchanged when ShortValue2 is -1 or the first procedure counts as
        /// settled. Otherwise it builds a second basis: 1 gives the ruling prefix and the court, 2
        /// the act prefix and the ablative SecondAuthorityName, 0 the decision prefix and the
        /// court, and other values no prefix. DateValue3 and the case number follow, then the
        /// lowercased procedureText. Example: ShortValue2 = 0 with DateValue14 null gives decision
        /// prefix, court, date, case number, a space and the lowercase text.
        /// </summary>
        private string BuildDateLine(ManagerProcedureDataSet.ManagerProcedureRow procedure, string procedureText, string courtName, bool withExtraDate = false)
		{
			string result = string.Empty;
			if (procedure.ShortValue2 == -1)
			{
				result = procedureText;
			}
			else if (this.IsSettled(this.Loans().Procedures[0]))
			{
				result = procedureText;
			}
			else
			{
				string text = string.Empty;
				switch (procedure.ShortValue2)
				{
				case 1:
					text = StringTable.CourtRulingPrefix() + courtName;
					break;
				case 2:
					text = StringTable.AuthorityActPrefix() + TextUtils.DeclinePhrase(procedure.SecondAuthorityName, Padezh.Ablative);
					break;
				case 0:
					text = StringTable.CourtDecisionPrefix() + courtName;
					break;
				}
				text = text + StringTable.CaseDatePrefix() + procedure.DateValue3.ToShortDateString() + StringTable.CaseDateSuffix();
				// DateValue14 is added only when the caller sets withExtraDate and the column is
				// not null, since the typed accessor throws on DBNull.
				if (withExtraDate && !procedure.IsDateValue14Null())
				{
					text += StringTable.ExtraDatePrefix();
					text = text + procedure.DateValue14.ToShortDateString() + StringTable.ExtraDateSuffix();
				}
				text = text + StringTable.CaseNumberPrefix() + procedure.CaseNumber;
				text = text + StringTable.Space() + procedureText.ToLower();
				result = text;
			}
			return result;
		}

        /// <summary>
        /// Builds the opening of a letter. Any nonzero ShortValue1 selects the ruling prefix, and
        /// this method has no authority-act case. The manager is loaded again by the procedure's
        /// ManagerId instead of being read from Taxes().Managers. The text ends with a paragraph
        /// break.
        /// </summary>
        private string BuildLetterPreamble()
		{
			if (this.Loans().Procedures.Count > 0)
			{
				StringBuilder stringBuilder = new StringBuilder();
				DebtorTable.DebtorRow debtor = this.Items().Debtors[0];
				ManagerProcedureDataSet.ManagerProcedureRow procedure = this.Loans().Procedures[0];
				string courtName = TextUtils.DeclinePhrase(AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Addresses[0].Name, Padezh.Genitive);
				if (procedure.ShortValue1 != 0)
				{
					stringBuilder.Append(StringTable.CourtRulingPrefix());
				}
				else
				{
					stringBuilder.Append(StringTable.CourtDecisionPrefix());
				}
				stringBuilder.Append(courtName);
				stringBuilder.Append(StringTable.CaseDatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.CaseDateSuffix());
				stringBuilder.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
				string preamble = string.Empty;
				string procedureAblative = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Ablative, true, false, true);
				string separator = StringTable.Space();
				RecordHelper.OwnershipType2 kind = FoundationTextBuilder.GetKindForDocument(procedure);
				// This switch handles PersonalFirst but not PersonalSecond, so a PersonalSecond
				// procedure leaves the preamble empty and keeps the plain space separator.
				switch (kind)
				{
				case RecordHelper.OwnershipType2.Secondary:
				case RecordHelper.OwnershipType2.Primary:
					preamble = StringTable.PreambleSecondary();
					break;
				case RecordHelper.OwnershipType2.SecondaryVariant:
				case RecordHelper.OwnershipType2.PrimaryVariant:
					preamble = StringTable.PreambleVariant();
					break;
				case RecordHelper.OwnershipType2.SecondaryManaged:
				case RecordHelper.OwnershipType2.PrimaryManaged:
					preamble = StringTable.PreambleManaged();
					separator = StringTable.ManagedSeparator();
					break;
				case RecordHelper.OwnershipType2.SecondaryFinal:
				case RecordHelper.OwnershipType2.PrimaryFinal:
					preamble = StringTable.PreambleFinal();
					separator = StringTable.ManagedSeparator();
					break;
				case RecordHelper.OwnershipType2.Separate:
					preamble = StringTable.PreambleSeparate();
					separator = StringTable.ManagedSeparator();
					break;
				case RecordHelper.OwnershipType2.PersonalFirst:
					preamble = Conversions.ToString(Operators.AddObject(Interaction.IIf(-(Conversions.ToBoolean(this.Items().Debtors[0].GenderFlag) ? 1 : 0) == 0, StringTable.PreamblePersonal(), StringTable.PreamblePersonalAlt()), StringTable.PreamblePersonalSuffix()));
					break;
				}
				stringBuilder.Append(separator);
				// KindText is lowercased and compared in binary mode with LocalText578 and
				// LocalText580. A match writes the person's name, in the nominative for
				// LocalText580 and the genitive for LocalText578, or BlankText if the formatted
				// name is empty. Any other kind writes debtor.Name.
				if (Conversions.ToBoolean(Operators.CompareString(procedure.KindText.ToLower(), StringTable.LocalText578(), false) == 0 | (Operators.CompareString(procedure.KindText.ToLower(), StringTable.LocalText580(), false) == 0)))
				{
					string personName = TextUtils.FormatPersonName(ProcedureService.GetRowValueText(debtor, StringTable.LastNameColumn(), string.Empty), ProcedureService.GetRowValueText(debtor, StringTable.FirstNameColumn(), string.Empty), ProcedureService.GetRowValueText(debtor, StringTable.MiddleNameColumn(), string.Empty));
					Padezh nameCase = (Operators.CompareString(procedure.KindText.ToLower(), StringTable.LocalText580(), false) == 0) ? Padezh.Nominative : Padezh.Genitive;
					DeclensionFIOInfo fioInfo = FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
					stringBuilder.Append((Operators.CompareString(personName, string.Empty, false) == 0) ? StringTable.BlankText() : DeclensionExtensions.DeclineFullName(fioInfo, nameCase));
				}
				else
				{
					stringBuilder.Append(debtor.Name);
				}
				stringBuilder.Append(preamble);
				// A nonzero ShortValue2 appends the ablative text alone. Zero adds a ruling clause
				// with DateValue3 and the case number; unlike BuildShortNotice, it has no
				// DateValue14.
				if (procedure.ShortValue2 != 0)
				{
					stringBuilder.Append(procedureAblative);
				}
				else
				{
					stringBuilder.Append(StringTable.CourtRulingPrefix()).Append(courtName);
					stringBuilder.Append(StringTable.CaseDatePrefix()).Append(procedure.DateValue3.ToShortDateString() + StringTable.CaseDateSuffix());
					stringBuilder.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
					stringBuilder.Append(StringTable.Space() + procedureAblative.ToLower());
				}
				ManagerDataSet.ManagerRow manager = DebtorRepository2.LoadManagers(procedure.ManagerId).Managers[0];
				stringBuilder.Append(string.Format(StringTable.ManagerIntroFormat(), Interaction.IIf(manager.Column05, string.Empty, StringTable.LocalText538()))).Append(this.GetAbbreviatedName(false)).Append(StringTable.ParagraphBreak());
				return stringBuilder.ToString();
			}
			return null;
		}

        /// <summary>
        /// Returns null without procedures. The first block, titled by fullTitle, is always written
        /// with AppendDetails(true). The second block is built in a separate builder and added only
        /// if AppendDetails(false) produced any text, so an empty second pass leaves no empty
        /// section behind.
        /// </summary>
        private string BuildSection(Guid documentTypeId, bool fullTitle)
		{
			if (this.Loans().Procedures.Count > 0)
			{
				StringBuilder stringBuilder = new StringBuilder();
				string present;
				if (fullTitle)
				{
					present = StringTable.SectionTitleFull();
				}
				else
				{
					present = StringTable.SectionTitleShort();
				}
				stringBuilder.Append(StringTable.SectionStart());
				stringBuilder.Append(present);
				this.AppendDetails(stringBuilder, true);
				stringBuilder.Append(StringTable.ParagraphBreak()).Append(StringTable.SectionEnd());
				StringBuilder sb = new StringBuilder();
				this.AppendDetails(sb, false);
				if (sb.Length != 0)
				{
					stringBuilder.Append(StringTable.SectionStart());
					stringBuilder.Append(present);
					stringBuilder.Append(sb).Append(StringTable.ParagraphBreak());
					stringBuilder.Append(StringTable.SectionEnd());
				}
				// For the document type whose GUID is built from this constant, every occurrence
				// of SectionOldText in both blocks is replaced with SectionNewText.
				if (documentTypeId == CommonHelpers.GuidFromLong(195L))
				{
					return stringBuilder.ToString().Replace(StringTable.SectionOldText(), StringTable.SectionNewText());
				}
				return stringBuilder.ToString();
			}
			return null;
		}

        /// <summary>
        /// Managed kinds look up process number 21 and all other kinds number 13. The date comes
        /// from the first contact's first action found through abjx. If the contact is missing, the
        /// action is missing or its date is null, NoDeadlineText is returned.
        /// </summary>
        private string GetDeadlineText()
		{
			int actionNumber;
			switch (RecordHelper.FindAssetType(this.GetPrimaryGuid(), null))
			{
			case RecordHelper.OwnershipType2.SecondaryManaged:
			case RecordHelper.OwnershipType2.PrimaryManaged:
				actionNumber = 21;
				break;
			default:
				actionNumber = 13;
				break;
			}
			var processes = ProcessRepository.GetByIdAndNumber(this.GetPrimaryGuid(), actionNumber);
			if (processes.Contacts.Count > 0)
			{
				var contact = processes.Contacts[0];
				ReportDataSet actions = ActionRepository.FindAction(this.abjx, contact.Id, null);
				if (actions.Actions.Count > 0)
				{
					ReportDataSet.ReportItemRow action = actions.Actions[0];
					if (!action.IsActionDateNull())
					{
						return string.Format(StringTable.DeadlineFormat(), action.ActionDate.ToString(StringTable.DateFormat()));
					}
				}
			}
			return StringTable.NoDeadlineText();
		}

        /// <summary>
        /// Returns an empty string for Separate procedures, when there are no limit rows, or when
        /// the first limit's Amount is exactly zero. Whether the amount is shown in thousands
        /// depends on one of two AppConfig settings, chosen by joint ownership, and that also picks
        /// the format string.
        /// </summary>
        private string GetAmountText()
		{
			if (RecordHelper.FindAssetType(this.GetPrimaryGuid(), null) == RecordHelper.OwnershipType2.Separate)
			{
				return string.Empty;
			}
			var limits = TableRepository.LoadRecordsByProvider(this.abjx);
			if (limits.Limits.Any() && limits.Limits[0].Amount != 0.0)
			{
				double num = limits.Limits[0].Amount;
				bool inThousands = RecordHelper.IsJointOwnershipInDb(this.GetPrimaryGuid()) ? AppConfig.Instance().UseHighContrast : AppConfig.Instance().UseAntialiasing;
				string format = inThousands ? StringTable.CachedString974() : StringTable.CachedString973();
				RecordSet3 units = RecordRepository3.LoadRecordByKey(limits.Limits[0].UnitId);
				if (units.Records.Any())
				{
					RecordSet3.RecordRow unit = units.Records[0];
					if (!unit.IsUnitNameNull() && !string.IsNullOrEmpty(unit.UnitName))
					{
						// A unit whose name contains ThousandsMarker means the stored amount is
						// already in thousands. When the unit matches the display mode the value
						// passes through; otherwise it is scaled. Example: Amount 2500 with a
						// plain unit and thousands display gives 2.5; Amount 3 with a thousands
						// unit and plain display gives 3000.
						bool unitInThousands = unit.UnitName.Contains(StringTable.ThousandsMarker());
						if (unitInThousands == inThousands)
						{
							return string.Format(format, num);
						}
						return string.Format(format, unitInThousands ? (num * 1000.0) : (num / 1000.0));
					}
				}
				// With no usable unit name the amount is treated as plain units, so thousands
				// display divides it by 1000.
				return string.Format(format, inThousands ? (num / 1000.0) : num);
			}
			return string.Empty;
		}

        /// <summary>
        /// Loads the manager by RecordId and returns an empty string when Column61 holds no image
        /// bytes. Otherwise the bytes are decoded and written as PNG under a fixed file name in
        /// TempFolder/ImageSubfolder, so repeated calls write to the same path. The markup gets the
        /// width and height that GetScaledSize computes within maxWidth and maxHeight.
        /// </summary>
        private string SaveResizedImage(int maxWidth, int maxHeight)
		{
			string result;
			try
			{
				ManagerDataSet.ManagerRow manager = DebtorRepository2.LoadManagers(this.RecordId).Managers[0];
				if (manager.IsColumn61Null())
				{
					result = string.Empty;
				}
				else
				{
					string fileName = StringTable.ImageFileName();
					string folder = Path.Combine(AppConfig.Instance().TempFolder(), this.ImageSubfolder);
					// The subfolder is created on demand, because Image.Save needs an existing
					// directory.
					if (!Directory.Exists(folder))
					{
						Directory.CreateDirectory(folder);
					}
					string filePath = Path.Combine(folder, fileName);
					int width;
					int height;
					using (MemoryStream memoryStream = new MemoryStream(manager.Column61))
					{
						Image image = Image.FromStream(memoryStream);
						double scale = 0.0;
						Size size = DocumentExporter.GetScaledSize(image, maxWidth, maxHeight, ref scale);
						height = size.Height;
						width = size.Width;
						image.Save(filePath, ImageFormat.Png);
					}
					result = DocumentExporter.RegisterAndBuildMarkup(fileName, width, height, this.ImageFiles, this.GetOutputFolder());
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				this.abjk.ErrorFormat(StringTable.ImageSaveErrorFormat(), ex);
				ProjectData.ClearProjectError();
				result = string.Empty;
			}
			return result;
		}
    }
}
