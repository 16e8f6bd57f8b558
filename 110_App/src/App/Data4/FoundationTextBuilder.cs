/*
 * Builds a phrase describing a document's kind in a requested grammatical case. The phrase is an
 * optional prefix from GetPrefixText followed by a word chosen by the OwnershipType2 group that
 * FindKindById resolves from an id. FindKindById first matches the id against each enum value's
 * GUID. If that fails, it loads a record and follows its E id. GetDocumentText and
 * GetDocumentTextSimple are row-based entry points that pass the row's a id and al flag into these
 * helpers.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using App.Resources;
using CreditorRegistry;
using DataSync;
using OBVEVO.Domain.Declension;
using OwnershipType2 = App.Data4.RecordHelper.OwnershipType2;

namespace App.Data4
{
	[ComVisible(true)]
	public class FoundationTextBuilder
	{
		public FoundationTextBuilder()
		{
		}
		/// <summary>
		/// A null row gives an empty string, and the prefix applies only when both ae and the row's
		/// al are true. The arguments shift on the way: this ac becomes BuildKindText's
		/// capitalisation flag ad. This ad becomes BuildKindText's ae, which GetPrefixText uses to
		/// pick the fixed avM prefix.
		/// </summary>
		public static string GetDocumentText(ManagerProcedureDataSet.ManagerProcedureRow aa, Padezh ab = Padezh.Nominative, bool ac = false, bool ad = false, bool ae = true)
		{
			string text;
			if (aa == null)
			{
				text = string.Empty;
			}
			else
			{
				text = FoundationTextBuilder.BuildKindText(aa.a, ae & aa.al, ab, ac, ad);
			}
			return text;
		}

		public static string BuildKindText(Guid aa, bool ab, Padezh ac = Padezh.Nominative, bool ad = false, bool ae = false)
		{
			// The prefix uses the caller's case before it is overridden below. So with ab true and
			// Dative requested, the prefix is dative while the kind word is genitive.
			string text = FoundationTextBuilder.GetPrefixText(ab, ac, ae, true);
			if (ab)
			{
				ac = Padezh.Genitive;
			}
			OwnershipType2 kind = FoundationTextBuilder.FindKindById(aa);
			// Kinds fall into four groups: A and C; B and D; Secondary, b, Primary and d; E, e and
			// F. Unlisted kinds share the last group's text. Accusative reuses the Genitive
			// strings, and any unlisted case uses the Nominative ones.
			switch (ac)
			{
			case Padezh.Nominative:
				switch (kind)
				{
				case OwnershipType2.A:
				case OwnershipType2.C:
					text += StringTable.avG();
					break;
				case OwnershipType2.B:
				case OwnershipType2.D:
					text += StringTable.avg();
					break;
				case OwnershipType2.Secondary:
				case OwnershipType2.b:
				case OwnershipType2.Primary:
				case OwnershipType2.d:
					text += StringTable.avH();
					break;
				case OwnershipType2.E:
				case OwnershipType2.e:
				case OwnershipType2.F:
					text += StringTable.avh();
					break;
				default:
					text += StringTable.avh();
					break;
				}
				break;
			case Padezh.Genitive:
				switch (kind)
				{
				case OwnershipType2.A:
				case OwnershipType2.C:
					text += StringTable.avI();
					break;
				case OwnershipType2.B:
				case OwnershipType2.D:
					text += StringTable.avi();
					break;
				case OwnershipType2.Secondary:
				case OwnershipType2.b:
				case OwnershipType2.Primary:
				case OwnershipType2.d:
					text += StringTable.avJ();
					break;
				case OwnershipType2.E:
				case OwnershipType2.e:
				case OwnershipType2.F:
					text += StringTable.avj();
					break;
				default:
					text += StringTable.avj();
					break;
				}
				break;
			case Padezh.Dative:
				switch (kind)
				{
				case OwnershipType2.A:
				case OwnershipType2.C:
					text += StringTable.anw();
					break;
				case OwnershipType2.B:
				case OwnershipType2.D:
					text += StringTable.anZ();
					break;
				case OwnershipType2.Secondary:
				case OwnershipType2.b:
				case OwnershipType2.Primary:
				case OwnershipType2.d:
					text += StringTable.ant();
					break;
				case OwnershipType2.E:
				case OwnershipType2.e:
				case OwnershipType2.F:
					text += StringTable.aOB();
					break;
				default:
					text += StringTable.aOB();
					break;
				}
				break;
			case Padezh.Ablative:
				switch (kind)
				{
				case OwnershipType2.A:
				case OwnershipType2.C:
					text += StringTable.avK();
					break;
				case OwnershipType2.B:
				case OwnershipType2.D:
					text += StringTable.avk();
					break;
				case OwnershipType2.Secondary:
				case OwnershipType2.b:
				case OwnershipType2.Primary:
				case OwnershipType2.d:
					text += StringTable.avL();
					break;
				case OwnershipType2.E:
				case OwnershipType2.e:
				case OwnershipType2.F:
					text += StringTable.avl();
					break;
				default:
					text += StringTable.avl();
					break;
				}
				break;
			case Padezh.Accusative:
				switch (kind)
				{
				case OwnershipType2.A:
				case OwnershipType2.C:
					text += StringTable.avI();
					break;
				case OwnershipType2.B:
				case OwnershipType2.D:
					text += StringTable.avi();
					break;
				case OwnershipType2.Secondary:
				case OwnershipType2.b:
				case OwnershipType2.Primary:
				case OwnershipType2.d:
					text += StringTable.avJ();
					break;
				case OwnershipType2.E:
				case OwnershipType2.e:
				case OwnershipType2.F:
					text += StringTable.avj();
					break;
				default:
					text += StringTable.avj();
					break;
				}
				break;
			default:
				switch (kind)
				{
				case OwnershipType2.A:
				case OwnershipType2.C:
					text += StringTable.avG();
					break;
				case OwnershipType2.B:
				case OwnershipType2.D:
					text += StringTable.avg();
					break;
				case OwnershipType2.Secondary:
				case OwnershipType2.b:
				case OwnershipType2.Primary:
				case OwnershipType2.d:
					text += StringTable.avH();
					break;
				case OwnershipType2.E:
				case OwnershipType2.e:
				case OwnershipType2.F:
					text += StringTable.avh();
					break;
				default:
					text += StringTable.avh();
					break;
				}
				break;
			}
			// Upper-cases the first character and lower-cases everything after it, prefix
			// included. An empty result is left as is.
			if (ad & text.Length > 0)
			{
				text = text.Substring(0, 1).ToUpper() + text.Substring(1).ToLower();
			}
			return text;
		}

		public static OwnershipType2 FindKindById(Guid aa)
		{
			// FirstOrDefault returns the enum's default value when no GUID matches. A match on the
			// default member therefore looks the same as no match and also triggers the record
			// lookup.
			OwnershipType2 kind = Enum.GetValues(typeof(OwnershipType2)).Cast<OwnershipType2>().ToList<OwnershipType2>()
				.FirstOrDefault((OwnershipType2 ab) => RecordHelper.GetEnumGuid(ab) == aa);
			if (kind == default(OwnershipType2))
			{
				RecordSet2.ProcedureTypeRecord record = RecordQueries.LoadByIdInTransaction(aa, null, null).A.FirstOrDefault<RecordSet2.ProcedureTypeRecord>();
				// It recurses only when the record's d flag is set and m() returns false. Each
				// step passes the record's E id, so resolution can run through several records.
				if (record != null && record.d && !record.m())
				{
					kind = FoundationTextBuilder.FindKindById(record.E);
				}
			}
			return kind;
		}

		public static OwnershipType2 GetKindForDocument(ManagerProcedureDataSet.ManagerProcedureRow aa)
		{
			return FoundationTextBuilder.FindKindById(aa.a);
		}

		/// <summary>
		/// Returns the prefix alone, driven by the row's al flag, with no kind word.
		/// </summary>
		public static string GetDocumentTextSimple(ManagerProcedureDataSet.ManagerProcedureRow aa, Padezh ab = Padezh.Nominative, bool ac = false, bool ad = true)
		{
			return FoundationTextBuilder.GetPrefixText(aa.al, ab, ac, ad);
		}

		public static string GetPrefixText(bool aa, Padezh ab = Padezh.Nominative, bool ac = false, bool ad = true)
		{
			string text = string.Empty;
			// When aa is false the prefix is empty, whatever ac and ad say.
			if (aa)
			{
				// ac overrides the case and always gives avM. Accusative shares the Genitive
				// entry, and unlisted cases fall back to Nominative.
				if (ac)
				{
					text = StringTable.avM();
				}
				else
				{
					Padezh padezh = ab;
					switch (padezh)
					{
					case Padezh.Nominative:
						text = StringTable.avm();
						break;
					case Padezh.Genitive:
						text = StringTable.avN();
						break;
					case Padezh.Dative:
						text = StringTable.avn();
						break;
					case Padezh.Ablative:
						text = StringTable.avO();
						break;
					case Padezh.Accusative:
						text = StringTable.avN();
						break;
					default:
						text = StringTable.avm();
						break;
					}
				}
				// ad appends StringTable.d(), and BuildKindText always asks for it.
				if (ad)
				{
					text += StringTable.d();
				}
			}
			return text;
		}
	}
}
