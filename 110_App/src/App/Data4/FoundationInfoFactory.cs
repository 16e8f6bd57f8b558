/*
 * Builds FoundationInfo values, either from a VoteResult2 or from a ManagerProcedureRow, and fills
 * in the type text in three grammatical cases plus the court name and its genitive form. The
 * row-based builders read a small integer index (ShortValue1, ShortValue2 or aJ) and map 0, 1 and
 * 2 to VoteResult2.a, B and b. They then call CreateFoundationInfo and set the court name from a
 * matching column. The MatchesKind methods test those same index columns against an OwnershipType2
 * found through RecordHelper.FindAssetType. All members are static and share no state.
 */
using System.Runtime.InteropServices;
using System.Text;
using AmaCore;
using App.Resources;
using CreditorRegistry;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerProcedure;
using OwnershipType2 = App.Data4.RecordHelper.OwnershipType2;
using VoteResult2 = App.Data4.RecordHelper.VoteResult2;

namespace App.Data4
{
	[ComVisible(true)]
	public sealed class FoundationInfoFactory
	{
		/// <summary>
		/// Picks a string-table entry by VoteResult2 (B, b, or any other value) and then by case.
		/// Only Genitive and Ablative have their own entries, so every other case gets the
		/// nominative text.
		/// </summary>
		public static string GetFoundationTypeText(VoteResult2 aa, Padezh ab = Padezh.Nominative)
		{
			string text;
			switch (aa)
			{
			case VoteResult2.B:
				switch (ab)
				{
				case Padezh.Genitive:
					text = StringTable.aog();
					break;
				case Padezh.Ablative:
					text = StringTable.avo();
					break;
				default:
					text = StringTable.aoI();
					break;
				}
				break;
			case VoteResult2.b:
				switch (ab)
				{
				case Padezh.Genitive:
					text = StringTable.avP();
					break;
				case Padezh.Ablative:
					text = StringTable.avp();
					break;
				default:
					text = StringTable.avQ();
					break;
				}
				break;
			default:
				switch (ab)
				{
				case Padezh.Genitive:
					text = StringTable.aoH();
					break;
				case Padezh.Ablative:
					text = StringTable.avq();
					break;
				default:
					text = StringTable.ym();
					break;
				}
				break;
			}
			return text;
		}

		/// <summary>
		/// With ad false, only VoteResult2.b uses the ac name, and every other value uses the avR
		/// format with ab. With ad true, values other than B and b use the avS format instead. In
		/// every branch the inserted name is declined into the genitive first.
		/// </summary>
		public static string FormatCourtName(VoteResult2 aa, string ab, string ac, bool ad = false)
		{
			StringBuilder stringBuilder = new StringBuilder();
			if (ad)
			{
				switch (aa)
				{
				case VoteResult2.B:
					stringBuilder.AppendFormat(StringTable.avR(), TextUtils.DeclinePhrase(ab, Padezh.Genitive));
					break;
				case VoteResult2.b:
					stringBuilder.AppendFormat(StringTable.avr(), TextUtils.DeclinePhrase(ac, Padezh.Genitive));
					break;
				default:
					stringBuilder.AppendFormat(StringTable.avS(), TextUtils.DeclinePhrase(ab, Padezh.Genitive));
					break;
				}
			}
			else
			{
				if (aa == VoteResult2.b)
				{
					stringBuilder.AppendFormat(StringTable.avr(), TextUtils.DeclinePhrase(ac, Padezh.Genitive));
				}
				else
				{
					stringBuilder.AppendFormat(StringTable.avR(), TextUtils.DeclinePhrase(ab, Padezh.Genitive));
				}
			}
			return stringBuilder.ToString();
		}

		public static FoundationInfo CreateFoundationInfo(VoteResult2 aa)
		{
			return new FoundationInfo
			{
				FoundationType = (DocumentOnInproductionProcedure)aa,
				FoundationTypeTextNominative = FoundationInfoFactory.GetFoundationTypeText(aa, Padezh.Nominative),
				FoundationTypeTextGenitive = FoundationInfoFactory.GetFoundationTypeText(aa, Padezh.Genitive),
				FoundationTypeTextAblative = FoundationInfoFactory.GetFoundationTypeText(aa, Padezh.Ablative)
			};
		}

		public static FoundationInfo CreateFoundationInfoFromDocument(ManagerProcedureDataSet.ManagerProcedureRow aa)
		{
			FoundationInfo foundationInfo = new FoundationInfo();
			int foundationIndex = aa.ShortValue1;
			// A ShortValue1 of 0, 1 or 2 selects a, B or b. Any other value keeps the empty
			// FoundationInfo from above, with no type or type texts, but the court name is still
			// filled in below.
			switch (foundationIndex)
			{
			case 0:
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.a);
				break;
			case 1:
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.B);
				break;
			case 2:
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.b);
				break;
			}
			foundationInfo.CourtName = aa.am;
			// A null or empty court name gives an empty genitive and skips the declension call.
			foundationInfo.CourtNameGenitive = (string.IsNullOrEmpty(foundationInfo.CourtName) ? string.Empty : TextUtils.DeclinePhrase(foundationInfo.CourtName, Padezh.Genitive));
			return foundationInfo;
		}

		public static FoundationInfo CreateFoundationInfoByNumberField(ManagerProcedureDataSet.ManagerProcedureRow aa)
		{
			FoundationInfo foundationInfo = new FoundationInfo();
			// With ShortValue2 at -1, ShortValue1 is cast straight to VoteResult2 without the 0 to
			// 2 mapping, and the court name comes from am. Otherwise ShortValue2 is the index and
			// the name comes from aN.
			if (aa.ShortValue2 == -1)
			{
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo((VoteResult2)aa.ShortValue1);
				// This overrides the type set by CreateFoundationInfo, while the three type texts
				// stay those of the cast ShortValue1 value.
				foundationInfo.FoundationType = DocumentOnInproductionProcedure.Aforemention;
				foundationInfo.CourtName = aa.am;
				foundationInfo.CourtNameGenitive = (string.IsNullOrEmpty(foundationInfo.CourtName) ? string.Empty : TextUtils.DeclinePhrase(foundationInfo.CourtName, Padezh.Genitive));
			}
			else
			{
				int foundationIndex = aa.ShortValue2;
				switch (foundationIndex)
				{
				case 0:
					foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.a);
					break;
				case 1:
					foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.B);
					break;
				case 2:
					foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.b);
					break;
				}
				foundationInfo.CourtName = aa.aN;
				foundationInfo.CourtNameGenitive = (string.IsNullOrEmpty(foundationInfo.CourtName) ? string.Empty : TextUtils.DeclinePhrase(foundationInfo.CourtName, Padezh.Genitive));
			}
			return foundationInfo;
		}

		/// <summary>
		/// Same mapping as CreateFoundationInfoFromDocument, but the index comes from aJ and the
		/// court name from ap.
		/// </summary>
		public static FoundationInfo CreateFoundationInfoByAltField(ManagerProcedureDataSet.ManagerProcedureRow aa)
		{
			FoundationInfo foundationInfo = new FoundationInfo();
			int foundationIndex = aa.aJ;
			switch (foundationIndex)
			{
			case 0:
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.a);
				break;
			case 1:
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.B);
				break;
			case 2:
				foundationInfo = FoundationInfoFactory.CreateFoundationInfo(VoteResult2.b);
				break;
			}
			foundationInfo.CourtName = aa.ap;
			foundationInfo.CourtNameGenitive = (string.IsNullOrEmpty(foundationInfo.CourtName) ? string.Empty : TextUtils.DeclinePhrase(foundationInfo.CourtName, Padezh.Genitive));
			return foundationInfo;
		}

		public static bool MatchesKindByIndex(ManagerProcedureDataSet.ManagerProcedureRow aa, OwnershipType2 ab)
		{
			bool flag;
			// For OwnershipType2.F the row matches when ShortValue2 is 0. For any other kind it
			// matches only at -1, the value CreateFoundationInfoByNumberField routes to its
			// cast-ShortValue1 branch.
			if (ab == OwnershipType2.F)
			{
				flag = aa.ShortValue2 == 0;
			}
			else
			{
				flag = aa.ShortValue2 == -1;
			}
			return flag;
		}

		public static bool MatchesKindByMainIndex(ManagerProcedureDataSet.ManagerProcedureRow aa)
		{
			OwnershipType2 kind = RecordHelper.FindAssetType(aa.a, null);
			return FoundationInfoFactory.MatchesKindByIndex(aa, kind);
		}

		public static bool MatchesKindByAltIndex(ManagerProcedureDataSet.ManagerProcedureRow aa, OwnershipType2 ab)
		{
			bool flag;
			// Same rule as MatchesKindByIndex, applied to column aJ.
			if (ab == OwnershipType2.F)
			{
				flag = aa.aJ == 0;
			}
			else
			{
				flag = aa.aJ == -1;
			}
			return flag;
		}

		public static bool MatchesKindByAltMain(ManagerProcedureDataSet.ManagerProcedureRow aa)
		{
			OwnershipType2 kind = RecordHelper.FindAssetType(aa.a, null);
			return FoundationInfoFactory.MatchesKindByAltIndex(aa, kind);
		}
	}
}
