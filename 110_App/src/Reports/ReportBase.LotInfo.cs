	/*
	 * Builds a plain-text description of a lot object by appending StringTable pieces to the
	 * caller's text. It reads the lot only through Visual Basic late binding, so the lot and its
	 * item list need no static type, but each section and item must be a Dictionary<string,
	 * object>. After the item list come a bounds line, the main section, the first and second
	 * sections, and three per-item fields. Each field prints once when every item shares it and
	 * per item otherwise. A null lot gets a fixed sequence of pieces instead.
	 */
	using System;
	using System.Collections.Generic;
	using System.Web.UI.WebControls;
	using System.Web.UI;
	using App.Resources;
	using Microsoft.VisualBasic.CompilerServices;

	namespace Reports
	{
		public abstract partial class ReportBase
		{

			/// <summary>
			/// Returns text with the lot description appended; because strings are immutable, the
			/// caller's own string is unchanged and only the return value carries the result.
			/// fallbackText is printed for an item whose two text fields and nested list give no
			/// usable value.
			/// </summary>
			[Obsolete("Use GetLotInfo2(...)")]
			private string FormatLotInfo(
				object lot,
				string text,
				string fallbackText
			)
			{
				// Calls, by late binding, the member whose name StringTable.Bds() returns, passing
				// the key as its one argument, and converts the result to a Boolean; it gates the
				// optional sections below.
				bool HasKey(object source, string key) =>
					Conversions.ToBoolean(NewLateBinding.LateGet(source, null, StringTable.Bds(), new object[] { key }, null, null, null));

				object LateIndex(object source, object key) =>
					NewLateBinding.LateIndexGet(source, new object[] { key }, null);

				// Each call re-reads the count through late binding, so the loops and checks below
				// see the list's count at that moment rather than a stored value.
				int CountOf(object list) =>
					Conversions.ToInteger(NewLateBinding.LateGet(list, null, StringTable.wn(), new object[0], null, null, null));

				// The cast throws InvalidCastException if an element is some other non-null type,
				// so every item must be a Dictionary<string, object>.
				Dictionary<string, object> ItemAt(object list, int index) =>
					(Dictionary<string, object>)LateIndex(list, index);

				// This opening piece is added for both a null and a non-null lot.
				text += StringTable.buD();

				if (lot != null)
				{
#pragma warning disable
					// A section missing from the lot becomes null here, and each later use checks
					// for null and falls back to default pieces.
					Dictionary<string, object> firstSection = HasKey(lot, StringTable.BdT()) ? (Dictionary<string, object>)LateIndex(lot, StringTable.BdT()) : null;
					Dictionary<string, object> secondSection = HasKey(lot, StringTable.Bdt()) ? (Dictionary<string, object>)LateIndex(lot, StringTable.Bdt()) : null;
					Dictionary<string, object> mainSection = HasKey(lot, StringTable.BdU()) ? (Dictionary<string, object>)LateIndex(lot, StringTable.BdU()) : null;
					Dictionary<string, object> boundsSection = HasKey(lot, StringTable.Bdu()) ? (Dictionary<string, object>)LateIndex(lot, StringTable.Bdu()) : null;
					// Unlike the sections, the item list is read without a HasKey check, so a
					// non-null lot must supply it.
					object items = LateIndex(lot, StringTable.BEC());

					// With three items this is 2, so the loop prints items numbered 1 to 3; with
					// none it is -1 and the loop does not run.
					var lastItemIndex = CountOf(items) - 1;

					for (int itemIndex = 0; itemIndex <= lastItemIndex; itemIndex++)
					{
						Dictionary<string, object> item = ItemAt(items, itemIndex);

						text += string.Format(StringTable.BeY(), itemIndex + 1, item[StringTable.Bey()]);
						text += StringTable.BeZ();

						// Dictionary indexing throws KeyNotFoundException for an absent key, so
						// each item must carry every key read here and below.
						if (item[StringTable.BFA()].Equals(string.Empty))
						{
							text += StringTable.bud();
						}
						else
						{
							text += string.Format(StringTable.bDY(), item[StringTable.BFA()]);
						}
						// The separator goes only between items: with three items it follows items
						// 1 and 2, not item 3.
						if (itemIndex < CountOf(items) - 1)
						{
							text += StringTable.aaT();
						}
					}
					// An empty item list still gets a placeholder line, and the sections below
					// then list no items.
					if (CountOf(items) == 0)
					{
						text += StringTable.BFa();
					}

					// Both bound keys must be present; then the four empty or non-empty
					// combinations choose among four pieces, and a missing section or key gives
					// the buE piece instead.
					if (boundsSection != null && boundsSection.ContainsKey(StringTable.BFB())
						&& boundsSection.ContainsKey(StringTable.Wd()))
					{
						if (boundsSection[StringTable.BFB()].Equals(string.Empty)
							&& boundsSection[StringTable.Wd()].Equals(string.Empty))
						{
							text += StringTable.BFb();
						}
						
						else if (boundsSection[StringTable.BFB()].Equals(string.Empty))
						{
							text += string.Format(
							StringTable.BFC(),
							boundsSection[StringTable.Wd()]
							);
						}
						else if (boundsSection[StringTable.Wd()].Equals(string.Empty))
						{
							text += string.Format(
							StringTable.BFc(),
							boundsSection[StringTable.BFB()]

							);
						}
						else
						{
							text += string.Format(
							StringTable.BFD(),
							boundsSection[StringTable.BFB()],
							boundsSection[StringTable.Wd()]

						   );
						}
					}
					else
					{
						text += StringTable.buE();
					}

					// Each section value starts at a default (BFE for the Bdv key, TJ for the Bdw
					// key) and is replaced only when the section exists, has the key, and the
					// value is not empty.
					string mainPrimary = StringTable.BFE();

					if (mainSection != null && mainSection.ContainsKey(StringTable.Bdv())
						&& !mainSection[StringTable.Bdv()].Equals(string.Empty))
					{
						mainPrimary = Conversions.ToString(mainSection[StringTable.Bdv()]);
					}

					string mainSecondary = StringTable.TJ();
					if (mainSection != null && mainSection.ContainsKey(StringTable.Bdw())
						&& !mainSection[StringTable.Bdw()].Equals(string.Empty))
					{
						mainSecondary = Conversions.ToString(mainSection[StringTable.Bdw()]);
					}

					text += string.Format(
						StringTable.BFe(),
						mainPrimary, mainSecondary
						);
					// The same BFF piece also appears in the null-lot sequence.
					text += StringTable.BFF();

					string firstPrimary = StringTable.BFE();

					if (firstSection != null && firstSection.ContainsKey(StringTable.Bdv())
						&& !firstSection[StringTable.Bdv()].Equals(string.Empty))
					{
						firstPrimary = Conversions.ToString(firstSection[StringTable.Bdv()]);
					}

					string firstSecondary = StringTable.TJ();
					if (firstSection != null && firstSection.ContainsKey(StringTable.Bdw())
						&& !firstSection[StringTable.Bdw()].Equals(string.Empty))
					{
						firstSecondary = Conversions.ToString(firstSection[StringTable.Bdw()]);
					}

					string secondPrimary = StringTable.BFE();

					if (secondSection != null && secondSection.ContainsKey(StringTable.Bdv())
						&& !secondSection[StringTable.Bdv()].Equals(string.Empty))
					{
						secondPrimary = Conversions.ToString(secondSection[StringTable.Bdv()]);
					}

					string secondSecondary = StringTable.TJ();
					if (secondSection != null && secondSection.ContainsKey(StringTable.Bdw())
						&& !secondSection[StringTable.Bdw()].Equals(string.Empty))
					{
						secondSecondary = Conversions.ToString(secondSection[StringTable.Bdw()]);
					}

					text += string.Format(
						StringTable.BFf(),
						 firstPrimary, firstSecondary, secondPrimary, secondSecondary);
					text += StringTable.BFG();

					// With exactly one item its BFH value is printed directly, using one of three
					// formats chosen by emptiness and by whether its BFI value equals
					// CachedString950.
					if (CountOf(items) == 1)
					{
						text += StringTable.bue();

						Dictionary<string, object> onlyItem = ItemAt(items, 0);


						if (onlyItem[StringTable.BFH()].Equals(string.Empty))
						{
							text += StringTable.buF();
						}
						else if (onlyItem[StringTable.BFI()].Equals(StringTable.CachedString950()))
						{
							text += string.Format(
							StringTable.buf(),
							onlyItem[StringTable.BFH()]
							);
						}
						else
						{
							text += string.Format(
							StringTable.buG(),
							onlyItem[StringTable.BFH()]
							);
						}

						text += StringTable.bug();
					}
					else
					{
						// Both flags stay false when there is only the first item, but the count
						// here is never 1. With zero items, there is no first item to compare.
						bool sameKind = false;
						bool sameValue = false;
						Dictionary<string, object> firstItem = CountOf(items) > 0 ? ItemAt(items, 0) : null;


						// Starting at i = 1 compares each later item with item 0 and stops at the
						// first difference, in kind (BFI) or in value (BFH).
						for (int last = CountOf(items) - 1, i = 1; i <= last; i++)
						{
							Dictionary<string, object> item = ItemAt(items, i);

							if (item[StringTable.BFI()].Equals(firstItem[StringTable.BFI()]))
							{
								sameKind = true;

								if (item[StringTable.BFH()].Equals(firstItem[StringTable.BFH()]))
								{
									sameValue = true;
								}
								else
								{
									sameValue = false;
									break;
								}
								continue;

							}
							else
							{
								sameKind = false;
								break;
							}
						}

						// Both flags are needed: for items A, A, B where B has another kind,
						// sameValue is left true from item 1 while sameKind turns false at item 2,
						// so the list branch is taken.
						if (sameKind && sameValue != false)
						{
							text += StringTable.bue();

							if (firstItem[StringTable.BFH()].Equals(string.Empty))
							{
								text += StringTable.buH();
							}
							else
							{
								// Appending the object uses its string form; this path prints one
								// value for all items instead of a numbered list.
								text += firstItem[StringTable.BFH()];
							}

							if (firstItem[StringTable.BFI()].Equals(StringTable.CachedString950()))
							{
								text += StringTable.buh();
							}
							else
							{
								text += StringTable.aGh();
							}

							text += StringTable.buI();
						}
						else
						{
							// With zero items this branch runs too and prints only the BFg and bui
							// pieces around an empty list.
							text += StringTable.BFg();

							for (int last = CountOf(items) - 1, i = 0; i <= last; i++)
							{
								Dictionary<string, object> item = ItemAt(items, i);

								if (item[StringTable.BFH()].Equals(string.Empty))
								{
									text += string.Format(StringTable.BFh(), i + 1);
								}
								else if (item[StringTable.BFI()].Equals(StringTable.CachedString950()))
								{
									text += string.Format(
									StringTable.BFi(),
									i + 1,
									item[StringTable.BFH()]
									);
								}
								else
								{
									text += string.Format(
									StringTable.BFJ(),
									i + 1,
									item[StringTable.BFH()]
									);
								}

								if (i < CountOf(items) - 1)
								{
									text += StringTable.LocalText487();
								}
							}

							text += StringTable.bui();
						}

					}



					// This block repeats the previous one for the BFk value and BFl kind, but with
					// no surrounding opening and closing pieces in any of its cases.
					text += StringTable.BFK();
					if (CountOf(items) == 1)
					{


						Dictionary<string, object> onlyItem = ItemAt(items, 0);


						if (onlyItem[StringTable.BFk()].Equals(string.Empty))
						{
							text += StringTable.buJ();
						}
						else if (onlyItem[StringTable.BFl()].Equals(StringTable.CachedString950()))
						{
							text += string.Format(
							StringTable.buj(),
							onlyItem[StringTable.BFk()]
							);
						}
						else
						{
							text += string.Format(
							StringTable.buK(),
							onlyItem[StringTable.BFk()]
							);
						}

					}
					else
					{
						bool sameKind = false;
						bool sameValue = false;
						Dictionary<string, object> firstItem = CountOf(items) > 0 ? ItemAt(items, 0) : null;


						for (int last = CountOf(items) - 1, i = 1; i <= last; i++)
						{
							Dictionary<string, object> item = ItemAt(items, i);

							if (item[StringTable.BFl()].Equals(firstItem[StringTable.BFl()]))
							{
								sameKind = true;

								if (item[StringTable.BFk()].Equals(firstItem[StringTable.BFk()]))
								{
									sameValue = true;
								}
								else
								{
									sameValue = false;
									break;
								}
								continue;

							}
							else
							{
								sameKind = false;
								break;
							}
						}

						if (sameKind && sameValue != false)
						{

							if (firstItem[StringTable.BFk()].Equals(string.Empty))
							{
								text += StringTable.buH();
							}
							else
							{
								text += firstItem[StringTable.BFk()];
							}

							// The non-matching case reuses aGh as above, while the matching case
							// uses buk rather than buh.
							if (firstItem[StringTable.BFl()].Equals(StringTable.CachedString950()))
							{
								text += StringTable.buk();
							}
							else
							{
								text += StringTable.aGh();
							}

						}
						else
						{
							for (int last = CountOf(items) - 1, i = 0; i <= last; i++)
							{
								Dictionary<string, object> item = ItemAt(items, i);

								if (item[StringTable.BFk()].Equals(string.Empty))
								{
									text += string.Format(StringTable.buL(), i + 1);
								}
								else if (item[StringTable.BFl()].Equals(StringTable.CachedString950()))
								{
									text += string.Format(
									StringTable.bul(),
									i + 1,
									item[StringTable.BFk()]
									);
								}
								else
								{
									text += string.Format(
									StringTable.BFm(),
									i + 1,
									item[StringTable.BFk()]
									);
								}

								if (i < CountOf(items) - 1)
								{
									text += StringTable.LocalText487();
								}
							}
						}

					}


					// For the BFO and BFP fields a non-empty BFO wins; else a non-empty BFP; else
					// the first entry of the nested BFp list decides between bun and fallbackText.
					text += StringTable.bva();
					if (CountOf(items) == 1)
					{
						text += StringTable.buN();

						Dictionary<string, object> onlyItem = ItemAt(items, 0);


						if (!onlyItem[StringTable.BFO()].Equals(string.Empty))
						{
							text += onlyItem[StringTable.BFO()];
						}
						else if (onlyItem[StringTable.BFP()].Equals(string.Empty))
						{
							// BFp is read only when both BFO and BFP are empty, so only such items
							// need that key.
							var nested = onlyItem[StringTable.BFp()];

							// A null or empty nested list gives fallbackText; otherwise the first
							// entry's BFQ value selects bun if it equals any of four StringTable
							// values.
							if (nested != null && CountOf(nested) > 0)
							{
								Dictionary<string, object> nestedFirst = ItemAt(nested, 0);

								if (nestedFirst[StringTable.BFQ()].Equals(StringTable.atK())
									|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFq())
									|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFR())
									|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFr())
									)
								{
									text += StringTable.bun();
								}
								else
								{
									text += fallbackText;
								}
							}
							else
							{
								text += fallbackText;
							}
						}
						else
						{
							text += onlyItem[StringTable.BFP()];
						}
					}
					else
					{
						// Both the first and second fields are compared, so differing first-field
						// values are listed per item rather than hidden behind item 0's.
						bool sameValue = false;

						Dictionary<string, object> firstItem = CountOf(items) > 0 ? ItemAt(items, 0) : null;


						// With zero items the loop does not run, sameValue stays false, and the
						// numbered list below prints only its BFn header.
						for (int last = CountOf(items) - 1, i = 1; i <= last; i++)
						{
							if (ItemAt(items, i)[StringTable.BFP()].Equals(firstItem[StringTable.BFP()])
								&& ItemAt(items, i)[StringTable.BFO()].Equals(firstItem[StringTable.BFO()]))
							{
								sameValue = true;
							}
							else
							{
								sameValue = false;
								break;
							}

						}

						// True only if every later item's first and second fields equal item 0's.
						if (sameValue)
						{
							text += StringTable.buN();

							if (!firstItem[StringTable.BFO()].Equals(string.Empty))
							{
								text += firstItem[StringTable.BFO()];
							}
							else if (firstItem[StringTable.BFP()].Equals(string.Empty))
							{
								var nested = firstItem[StringTable.BFp()];

								if (nested != null && CountOf(nested) > 0)
								{
									Dictionary<string, object> nestedFirst = ItemAt(nested, 0);

									if (nestedFirst[StringTable.BFQ()].Equals(StringTable.atK())
											|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFq())
											|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFR())
											|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFr())
											)
									{
										text += StringTable.bun();
									}
									else
									{
										text += fallbackText;
									}
								}
								else
								{
									text += fallbackText;
								}
							}
							else
							{
								text += firstItem[StringTable.BFP()];
							}
						}
						else
						{
							text += StringTable.BFn();

							for (int last = CountOf(items) - 1, i = 0; i <= last; i++)
							{
								Dictionary<string, object> item = ItemAt(items, i);


								if (!item[StringTable.BFO()].Equals(string.Empty))
								{
									// Per-item lines follow the same precedence as the single-item
									// case but embed the 1-based item number, and a nested match
									// uses BFS with no value.
									text += string.Format(StringTable.BFo(), i + 1, item[StringTable.BFO()]);
								}
								else if (item[StringTable.BFP()].Equals(string.Empty))
								{
									var nested = item[StringTable.BFp()];

									if (nested != null && CountOf(nested) > 0)
									{
										Dictionary<string, object> nestedFirst = ItemAt(nested, 0);

										if (nestedFirst[StringTable.BFQ()].Equals(StringTable.atK())
											|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFq())
											|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFR())
											|| nestedFirst[StringTable.BFQ()].Equals(StringTable.BFr())
											)
										{
											text += string.Format(StringTable.BFS(), i + 1);
										}
										else
										{
											text += string.Format(StringTable.BFs(), i + 1, fallbackText);
										}
									}
									else
									{
										text += string.Format(StringTable.BFs(), i + 1, fallbackText);
									}
								}
								else
								{
									text += string.Format(StringTable.BFs(), i + 1, item[StringTable.BFP()]);
								}

								if (i < CountOf(items) - 1)
								{
									text += StringTable.LocalText487();
								}
							}
						}

					}

					// This closing piece ends every non-null description.
					text += StringTable.BFT();
#pragma warning restore
				}
				else
				{
#pragma warning disable

					// A null lot yields this fixed sequence of nine pieces, whatever fallbackText
					// holds.
					text += StringTable.BFt();
					text += StringTable.BFU();
					text += StringTable.buO();
					text += StringTable.BFF();
					text += StringTable.BFV();
					text += StringTable.BFv();
					text += StringTable.buo();
					text += StringTable.BFw();
					text += StringTable.bvB();
#pragma warning restore
				}

				// The result is the original text, then the opening piece, then either the lot
				// description or the null-lot sequence.
				return text;

			}
		}
	}
