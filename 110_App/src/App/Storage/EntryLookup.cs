/*
 * Finds the row in a contact table that corresponds to a given row, and indexes reference rows by
 * normalized text. FindMatchingEntry narrows the candidates to rows that share the target's a
 * value. It then applies one of three predicates from MatchContext, which holds the target, and
 * returns the first hit or null.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using App.Data4;
using CreditorRegistry;
using DataSync;

namespace App.Storage
{
	[StandardModule]
	internal sealed class EntryLookup
	{
		internal static BankContactCollection.ContactRow FindMatchingEntry(BankContactCollection.esa aa, BankContactCollection.ContactRow ab)
		{
			EntryLookup.MatchContext match = new EntryLookup.MatchContext();
			match.Target = ab;
			BankContactCollection.ContactRow result = null;
			var source = aa.Where(match.MatchesKey).ToArray<BankContactCollection.ContactRow>();
			// A CreditorGroup.c target with ba() false and an aA that is set and differs from A
			// uses the stricter identity match. Every other target of that group takes the loose
			// match. Other groups take the fallback, whose test is the same as the loose one.
			if (match.Target.a == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.c))
			{
				if (!match.Target.ba() && match.Target.aA != Guid.Empty && match.Target.aA != match.Target.A)
				{
					result = source.FirstOrDefault(match.MatchesIdentity);
				}
				else
				{
					result = source.FirstOrDefault(match.MatchesLoose);
				}
			}
			else
			{
				result = source.FirstOrDefault(match.MatchesFallback);
			}
			return result;
		}

		internal static Dictionary<string, ProcedureDataSet.ReferenceRow> BuildIndex(ProcedureDataSet.emm aa)
		{
			Dictionary<string, ProcedureDataSet.ReferenceRow> dictionary = new Dictionary<string, ProcedureDataSet.ReferenceRow>();
			foreach (ProcedureDataSet.ReferenceRow current in aa)
			{
				// Keys are trimmed and lower-cased, and the first row for a key wins: " Foo" and
				// then "foo" both map to "foo", and the first row is kept.
				string text = current.a.Trim().ToLower();
				if (!dictionary.ContainsKey(text))
				{
					dictionary.Add(text.ToLower(), current);
				}
			}
			return dictionary;
		}

		internal sealed class MatchContext
		{
			internal bool MatchesKey(BankContactCollection.ContactRow aa)
			{
				return aa.a == this.Target.a;
			}

			/// <summary>
			/// Matches on an equal A, or when both rows have ar() and ac() false and equal i and B
			/// values. CompareString with false compares in binary and treats null as equal to an
			/// empty string.
			/// </summary>
			internal bool MatchesIdentity(BankContactCollection.ContactRow aa)
			{
				return aa.A == this.Target.A || (!aa.ar() && !this.Target.ar() && Operators.CompareString(aa.i, this.Target.i, false) == 0 && !aa.ac() && !this.Target.ac() && Operators.CompareString(aa.B, this.Target.B, false) == 0);
			}

			internal bool MatchesLoose(BankContactCollection.ContactRow aa)
			{
				return aa.A == this.Target.A || (Operators.CompareString(aa.h, this.Target.h, false) == 0 && aa.ar() && aa.Ba()) || (!aa.ar() && !this.Target.ar() && Operators.CompareString(aa.i, this.Target.i, false) == 0) || (!aa.Ba() && !this.Target.Ba() && Operators.CompareString(aa.N, this.Target.N, false) == 0);
			}

			internal bool MatchesFallback(BankContactCollection.ContactRow aa)
			{
				return aa.A == this.Target.A || (Operators.CompareString(aa.h, this.Target.h, false) == 0 && aa.ar() && aa.Ba()) || (!aa.ar() && !this.Target.ar() && Operators.CompareString(aa.i, this.Target.i, false) == 0) || (!aa.Ba() && !this.Target.Ba() && Operators.CompareString(aa.N, this.Target.N, false) == 0);
			}

			public BankContactCollection.ContactRow Target;
		}
	}
}
