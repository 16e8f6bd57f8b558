/*
 * Checks table chunks against a header row and a numbering row, builds lists of field chunks for a
 * kind and level, renders metadata records and contact rows as text, and copies a metadata record
 * into a contact row. ValidateRow walks a chunk's entries with FindNextFilledIndex and stores the
 * matched column indices in the chunk, which IsNonNumericField reads. BuildDetailReport writes its
 * lines through AppendIndentedLine and AppendKeyValueLine, which indent with RepeatIndent.
 * MapToRecord sets the row's group before ParseIntoRecord splits the title, because the split
 * depends on that group. PatternParser and AlternatePatternParser pull four integers from text
 * with a regular expression.
 */
using AmaCore;
using App.CreditorDemands;
using App.Data4;
using App.Resources;
using App.Storage;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace App.Appointments
{
     /// <summary>
     /// Keeps no fields and every method is static, so each call works only on its arguments and
     /// the shared lookup classes.
     /// </summary>
     [ComVisible(true)]
     public class RecordValidator
     {
          /// <summary>
          /// Returns true as soon as any list item, converted to text, trimmed and lower-cased,
          /// equals the trimmed, lower-cased value under a binary comparison; an empty list returns
          /// false. For example " Abc " matches "abc", but "ab c" does not.
          /// </summary>
          public static bool ContainsValue(string value, ArrayList values)
          {
               IEnumerator enumerator = default;
               try
               {
                    enumerator = values.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                         if (Operators.CompareString(Conversions.ToString(enumerator.Current).Trim().ToLower(), value.Trim().ToLower(), TextCompare: false) == 0)
                         {
                              return true;
                         }
                    }
               }
               finally
               {
                    // Disposes the enumerator when it supports it, also when the loop returns
                    // early from inside the try.
                    if (enumerator is IDisposable)
                    {
                         (enumerator as IDisposable).Dispose();
                    }
               }
               return false;
          }

          /// <summary>
          /// Takes the first entry of the chunk's data, an array of string arrays, and returns true
          /// when its first cell occurs anywhere inside the first header as a substring; for
          /// example a cell "Name" matches the header "Name of creditor". The chunk must hold at
          /// least one entry with at least one cell.
          /// </summary>
          public static bool MatchesFirstColumn(ChunkInfo chunk, ArrayList headers)
          {
               string[] firstEntry = (string[])chunk.Data.GetValue(0);
               return !(Conversions.ToString(headers[0]).IndexOf(firstEntry[0]) == -1);
          }

          /// <summary>
          /// Reads the value at the first column index in chunk.Indices, as ValidateRow stores
          /// them, and trims it; returns true when it is empty or its first character is not a
          /// digit. For example "  42" gives false, while "A1" or "" gives true.
          /// </summary>
          public static bool IsNonNumericField(ChunkInfo chunk, ArrayList values)
          {
               string value = values[Conversions.ToInteger(chunk.Indices[0])].ToString().Trim();
               return Operators.CompareString(value, string.Empty, TextCompare: false) == 0 || !char.IsDigit(value[0]);
          }

          /// <summary>
          /// Scans from start to the last item and returns the index of the first item that is
          /// non-null with non-empty text; returns -1 when there is none, including when start is
          /// past the end. A value made only of spaces counts as filled.
          /// </summary>
          public static int FindNextFilledIndex(ArrayList values, int start)
          {
               int last = checked(values.Count - 1);
               for (int i = start; i <= last; i = checked(i + 1))
               {
                    if (values[i] != null && Operators.CompareString(Conversions.ToString(values[i]), string.Empty, TextCompare: false) != 0)
                    {
                         return i;
                    }
               }
               return -1;
          }

          /// <summary>
          /// Matches each entry of the chunk, in order, to the next filled header after the
          /// previous match, so headers are consumed left to right and none is reused. For each
          /// entry the header must contain the entry's first cell, and the numbering row at that
          /// column must equal the entry's one-based position in the chunk. On the first failure it
          /// logs one message and returns false, leaving chunk.Indices unchanged; on success it
          /// replaces chunk.Indices with the matched columns.
          /// </summary>
          public static bool ValidateRow(ChunkInfo chunk, ArrayList headers, ArrayList numbers, LogFileWriter log)
          {
               IEnumerator enumerator = default;
               ArrayList indices = new ArrayList();
               int start = 0;
               try
               {
                    enumerator = chunk.Data.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                         string[] entry = (string[])enumerator.Current;
                         // Empty headers are skipped, so gaps between matched columns are allowed.
                         int index = FindNextFilledIndex(headers, start);
                         // Running out of filled headers while entries remain ends validation.
                         if (index == -1)
                         {
                              log.AppendLine(StringTable.NoFilledColumnMessage());
                              return false;
                         }
                         if (Conversions.ToString(headers[index]).IndexOf(entry[0]) == -1)
                         {
                              log.AppendLine(string.Format(StringTable.ColumnHeaderMismatchFormat(), Conversions.ToString(headers[index])));
                              return false;
                         }

                         // The position comes from Array.IndexOf on the chunk's data, so the first
                         // entry expects the number 1, the second 2, and so on.
                         int expectedNumber = checked(Array.IndexOf(chunk.Data, entry) + 1);
                         if (ConversionHelper.ParseInt(Conversions.ToString(numbers[index])) != expectedNumber)
                         {
                              log.AppendLine(string.Format(StringTable.ColumnNumberMismatchFormat(), Conversions.ToString(headers[index])));
                              return false;
                         }

                         indices.Add(index);
                         // The next search starts one past this column, so each later entry must
                         // sit further right.
                         start = checked(index + 1);
                    }
               }
               finally
               {
                    if (enumerator is IDisposable)
                    {
                         (enumerator as IDisposable).Dispose();
                    }
               }
               // Example: headers "", "Name", "", "Sum" with numbers "", "1", "", "2" and two
               // entries starting "Name" and "Sum" match columns 1 and 3 with numbers 1 and 2, so
               // Indices becomes 1, 3.
               chunk.Indices = indices;
               return true;
          }

          /// <summary>
          /// Removes the separator and three other string-table fragments from both strings,
          /// lower-cases them, then compares them with a binary comparison, so texts that differ
          /// only in those fragments or in letter case count as equal.
          /// </summary>
          public static bool EqualsNormalized(string first, string second)
          {
               first = first.Replace(StringTable.Separator(), StringTable.EmptyText()).Replace(StringTable.CachedString745(), StringTable.EmptyText()).Replace(StringTable.LocalText526(), StringTable.EmptyText())
                    .Replace(StringTable.LocalText527(), StringTable.EmptyText())
                    .ToLower();
               second = second.Replace(StringTable.Separator(), StringTable.EmptyText()).Replace(StringTable.CachedString745(), StringTable.EmptyText()).Replace(StringTable.LocalText526(), StringTable.EmptyText())
                    .Replace(StringTable.LocalText527(), StringTable.EmptyText())
                    .ToLower();
               return Operators.CompareString(first, second, TextCompare: false) == 0;
          }

          /// <summary>
          /// True only when the value is not empty and has at least minimumLength characters; with
          /// a minimumLength of zero or less, any non-empty value passes.
          /// </summary>
          public static bool HasMinimumLength(string value, int minimumLength)
          {
               return Operators.CompareString(value, string.Empty, TextCompare: false) != 0 && value.Length >= minimumLength;
          }

          /// <summary>
          /// Builds the chunk list for one kind and level; each chunk takes the caption,
          /// description and layout of a numbered ClaimRegistryForm entry, plus a flag, a kind and
          /// a level. Kinds 1 and 41 add entries 01 to 03, kinds 2 and 42 add 04 to 06, and kinds
          /// 3, 10, 43 and 44 add the group picked by level: 07 to 10, 11 to 13, 14 and 15, or 16
          /// to 18 for levels 1 to 4. Any other kind or level without all gives an empty list.
          /// </summary>
          public static ArrayList BuildFieldList(int kind, int level, bool all = false)
          {
               ArrayList fields = new ArrayList();
               // Kinds 3 and 10 and kinds 43 and 44 share the same level-based groups below.
               bool isMainKind = kind == 3 || kind == 10;
               bool isExtraKind = kind == 43 || kind == 44;
               // Kind -1 adds only the first entry of each group (01, 04, 07, 11 and 16), keeping
               // the given kind and level; with all set this block is skipped because the blocks
               // below add every entry.
               if (kind == -1 && !all)
               {
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption01, ClaimRegistryForm.Description01, ClaimRegistryForm.LayoutTable01, true, kind, level));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption04, ClaimRegistryForm.Description04, ClaimRegistryForm.LayoutTable04, true, kind, level));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption07, ClaimRegistryForm.Description07, ClaimRegistryForm.LayoutTable07, true, kind, level));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption11, ClaimRegistryForm.Description11, ClaimRegistryForm.LayoutTable11, true, kind, level));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption16, ClaimRegistryForm.Description16, ClaimRegistryForm.LayoutTable16, true, kind, level));
               }

               // Each group's first chunk gets the flag true and the others false, except the
               // level 3 group, where both are false.
               if (kind == 1 || kind == 41 || all)
               {
                    // With all set, the kind becomes the group's own kind (1 here, 2 for the next
                    // group and 3 for the rest) and the level is fixed per group, so all returns
                    // all eighteen entries in order.
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption01, ClaimRegistryForm.Description01, ClaimRegistryForm.LayoutTable01, true, Conversions.ToInteger(Interaction.IIf(all, 1, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption02, ClaimRegistryForm.Description02, ClaimRegistryForm.LayoutTable02, false, Conversions.ToInteger(Interaction.IIf(all, 1, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption03, ClaimRegistryForm.Description03, ClaimRegistryForm.LayoutTable03, false, Conversions.ToInteger(Interaction.IIf(all, 1, kind)), 1));
               }

               if (kind == 2 || kind == 42 || all)
               {
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption04, ClaimRegistryForm.Description04, ClaimRegistryForm.LayoutTable04, true, Conversions.ToInteger(Interaction.IIf(all, 2, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption05, ClaimRegistryForm.Description05, ClaimRegistryForm.LayoutTable05, false, Conversions.ToInteger(Interaction.IIf(all, 2, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption06, ClaimRegistryForm.Description06, ClaimRegistryForm.LayoutTable06, false, Conversions.ToInteger(Interaction.IIf(all, 2, kind)), 1));
               }

               // && binds tighter than ||, so all alone selects this group whatever the kind and
               // level. Example: kind 10 with level 2 skips this group and gets entries 11 to 13
               // below, each with kind 10 and level 2.
               if ((isMainKind || isExtraKind) && level == 1 || all)
               {
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption07, ClaimRegistryForm.Description07, ClaimRegistryForm.LayoutTable07, true, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption08, ClaimRegistryForm.Description08, ClaimRegistryForm.LayoutTable08, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption09, ClaimRegistryForm.Description09, ClaimRegistryForm.LayoutTable09, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 1));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption10, ClaimRegistryForm.Description10, ClaimRegistryForm.LayoutTable10, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 1));
               }

               if ((isMainKind || isExtraKind) && level == 2 || all)
               {
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption11, ClaimRegistryForm.Description11, ClaimRegistryForm.LayoutTable11, true, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 2));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption12, ClaimRegistryForm.Description12, ClaimRegistryForm.LayoutTable12, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 2));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption13, ClaimRegistryForm.Description13, ClaimRegistryForm.LayoutTable13, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 2));
               }

               if ((isMainKind || isExtraKind) && level == 3 || all)
               {
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption14, ClaimRegistryForm.Description14, ClaimRegistryForm.LayoutTable14, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 3));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption15, ClaimRegistryForm.Description15, ClaimRegistryForm.LayoutTable15, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 3));
               }

               if ((isMainKind || isExtraKind) && level == 4 || all)
               {
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption16, ClaimRegistryForm.Description16, ClaimRegistryForm.LayoutTable16, true, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 4));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption17, ClaimRegistryForm.Description17, ClaimRegistryForm.LayoutTable17, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 4));
                    fields.Add(new ChunkInfo(ClaimRegistryForm.Caption18, ClaimRegistryForm.Description18, ClaimRegistryForm.LayoutTable18, false, Conversions.ToInteger(Interaction.IIf(all, 3, kind)), 4));
               }

               return fields;
          }

          /// <summary>
          /// Inserts the index into the string-table index format.
          /// </summary>
          public static string FormatIndex(int index)
          {
               return string.Format(StringTable.IndexFormat(), index);
          }

          /// <summary>
          /// Writes five lines, subtitle, author, genre, edition and publisher in that order, each
          /// through its own string-table format and each ending with a newline, so the result also
          /// ends with one.
          /// </summary>
          internal static string BuildSummary(MetadataRecord record)
          {
               StringBuilder stringBuilder = new StringBuilder();
               stringBuilder.Append(string.Format(StringTable.SummarySubtitleFormat(), record.Subtitle));
               stringBuilder.Append(Environment.NewLine);
               stringBuilder.Append(string.Format(StringTable.SummaryAuthorFormat(), record.Author));
               stringBuilder.Append(Environment.NewLine);
               stringBuilder.Append(string.Format(StringTable.SummaryGenreFormat(), record.Genre));
               stringBuilder.Append(Environment.NewLine);
               stringBuilder.Append(string.Format(StringTable.SummaryEditionFormat(), record.Edition));
               stringBuilder.Append(Environment.NewLine);
               stringBuilder.Append(string.Format(StringTable.SummaryPublisherFormat(), record.Publisher));
               stringBuilder.Append(Environment.NewLine);
               return stringBuilder.ToString();
          }

          /// <summary>
          /// Renders a contact row as an indented text block: table and group lines at depth 1,
          /// then either an organization name or a person name header with three name parts at
          /// depth 2, then the note, two address blocks of four lines each, and the comment.
          /// Nullable columns are tested with their null checks and written as empty text when
          /// null.
          /// </summary>
          internal static string BuildDetailReport(BankContactCollection.ContactRow row)
          {
               StringBuilder stringBuilder = new StringBuilder();
               // The table line formats the whole row through AddressRepository.FormatWithParts.
               AppendKeyValueLine(StringTable.ReportTableLabel(), AddressRepository.FormatWithParts(row), stringBuilder, 1);
               // The label is the person text only when the group is Person2; any other group gets
               // the organization text.
               AppendKeyValueLine(StringTable.ReportGroupLabel(), Conversions.ToString(Interaction.IIf(row.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2), StringTable.PersonGroupText(), StringTable.OrganizationGroupText())), stringBuilder, 1);
               string value;
               // Only the Organization group gets a single name line; every other group gets the
               // person name block.
               if (row.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization))
               {
                    if (!row.IsOrganizationNameNull())
                    {
                         value = row.OrganizationName;
                    }
                    else
                    {
                         value = string.Empty;
                    }

                    AppendKeyValueLine(StringTable.OrganizationNameLabel(), value, stringBuilder, 1);
               }
               else
               {
                    AppendIndentedLine(StringTable.PersonNameHeader(), stringBuilder, 1);
                    if (!row.IsLastNameNull())
                    {
                         value = row.LastName;
                    }
                    else
                    {
                         value = string.Empty;
                    }

                    AppendKeyValueLine(StringTable.PersonNamePart1Label(), value, stringBuilder, 2);
                    if (!row.IsFirstNameNull())
                    {
                         value = row.FirstName;
                    }
                    else
                    {
                         value = string.Empty;
                    }

                    AppendKeyValueLine(StringTable.PersonNamePart2Label(), value, stringBuilder, 2);
                    if (!row.IsMiddleNameNull())
                    {
                         value = row.MiddleName;
                    }
                    else
                    {
                         value = string.Empty;
                    }

                    AppendKeyValueLine(StringTable.PersonNamePart3Label(), value, stringBuilder, 2);
               }

               if (!row.IsNoteNull())
               {
                    value = row.Note;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.NoteLabel(), value, stringBuilder, 1);
               // Both address blocks use the same four line labels under different headers.
               AppendIndentedLine(StringTable.FirstAddressHeader(), stringBuilder, 1);
               if (!row.IsFirstAddressLine1Null())
               {
                    value = row.FirstAddressLine1;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine1Label(), value, stringBuilder, 2);
               if (!row.IsFirstAddressLine2Null())
               {
                    value = row.FirstAddressLine2;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine2Label(), value, stringBuilder, 2);
               if (!row.IsFirstAddressLine3Null())
               {
                    value = row.FirstAddressLine3;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine3Label(), value, stringBuilder, 2);
               if (!row.IsFirstAddressLine4Null())
               {
                    value = row.FirstAddressLine4;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine4Label(), value, stringBuilder, 2);
               AppendIndentedLine(StringTable.SecondAddressHeader(), stringBuilder, 1);
               if (!row.IsSecondAddressLine1Null())
               {
                    value = row.SecondAddressLine1;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine1Label(), value, stringBuilder, 2);
               if (!row.IsSecondAddressLine2Null())
               {
                    value = row.SecondAddressLine2;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine2Label(), value, stringBuilder, 2);
               if (!row.IsSecondAddressLine3Null())
               {
                    value = row.SecondAddressLine3;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine3Label(), value, stringBuilder, 2);
               if (!row.IsSecondAddressLine4Null())
               {
                    value = row.SecondAddressLine4;
               }
               else
               {
                    value = string.Empty;
               }

               AppendKeyValueLine(StringTable.AddressLine4Label(), value, stringBuilder, 2);
               AppendKeyValueLine(StringTable.CommentLabel(), row.Comment, stringBuilder, 1);
               return stringBuilder.ToString();
          }

          /// <summary>
          /// Returns depth + 1 copies of the indent unit, because the loop runs from 0 to depth
          /// inclusive: depth 1 gives two copies, depth 2 three, and any negative depth an empty
          /// string.
          /// </summary>
          internal static string RepeatIndent(int depth)
          {
               string indent = string.Empty;
               for (int i = 0; i <= depth; i = checked(i + 1))
               {
                    indent += StringTable.CachedString927();
               }

               return indent;
          }

          /// <summary>
          /// Writes one line with the indent for depth as the first format argument and the text as
          /// the second, then a newline.
          /// </summary>
          internal static void AppendIndentedLine(string text, StringBuilder builder, int depth)
          {
               builder.AppendFormat(StringTable.IndentedLineFormat(), RepeatIndent(depth), text);
               builder.Append(Environment.NewLine);
          }

          /// <summary>
          /// Same as AppendIndentedLine but passes key and value after the indent, giving one key
          /// and value line.
          /// </summary>
          internal static void AppendKeyValueLine(string key, string value, StringBuilder builder, int depth)
          {
               builder.AppendFormat(StringTable.KeyValueLineFormat(), RepeatIndent(depth), key, value);
               builder.Append(Environment.NewLine);
          }

          /// <summary>
          /// Splits a name into up to three parts on the row. For the Organization group the whole
          /// value, untrimmed, goes to NamePart1 and nothing else is touched. Otherwise the trimmed
          /// text is split at its first two separators, and parts that are not reached keep
          /// whatever the row held before.
          /// </summary>
          internal static void ParseIntoRecord(BankContactCollection.ContactRow row, string value)
          {
               if (row.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization))
               {
                    row.NamePart1 = value;
                    return;
               }

               string text = value.Trim();
               int firstSeparator = text.IndexOf(StringTable.Separator());
               // The second search starts just after the first separator and is shifted back to a
               // position in the whole text; the +1 steps assume a one-character separator. With
               // no first separator, firstSeparator is -1, the search covers the whole text and
               // its result is not used.
               int secondSeparator = text.Substring(checked(firstSeparator + 1)).IndexOf(StringTable.Separator());
               if (secondSeparator != -1)
               {
                    secondSeparator = checked(secondSeparator + (firstSeparator + 1));
               }

               // Text with no separator leaves all three name parts unchanged.
               if (firstSeparator != -1)
               {
                    row.NamePart1 = text.Substring(0, firstSeparator);
                    // Example with a one-character separator at positions 2 and 5 of an
                    // eight-character text: NamePart1 is characters 0 to 1, NamePart2 is
                    // characters 3 to 4 and NamePart3 is characters 6 to 7.
                    if (secondSeparator != firstSeparator && secondSeparator != -1)
                    {
                         row.NamePart2 = text.Substring(checked(firstSeparator + 1), checked(secondSeparator - firstSeparator - 1));
                         row.NamePart3 = text.Substring(checked(secondSeparator + 1));
                    }
                    else
                    {
                         // With only one separator, the rest of the text becomes NamePart2, which
                         // is empty if the separator ends the text, and NamePart3 keeps its old
                         // value.
                         row.NamePart2 = text.Substring(checked(firstSeparator + 1));
                    }
               }
          }

          /// <summary>
          /// Copies a metadata record into a contact row and returns any problems found as
          /// newline-ended lines; an empty result means there were none. The row is changed even
          /// when messages are returned, and empty record fields are skipped rather than cleared.
          /// </summary>
          internal static string MapToRecord(MetadataRecord record, BankContactCollection.ContactRow row, bool skipGenreCheck)
          {
               StringBuilder stringBuilder = new StringBuilder();
               // A subtitle longer than six characters makes the row Person2; an empty or shorter
               // subtitle makes it Organization. For example, a seven-character subtitle gives
               // Person2 and a six-character one gives Organization.
               if (Operators.CompareString(record.Subtitle, string.Empty, TextCompare: false) != 0 && record.Subtitle.Length > 6)
               {
                    row.GroupId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
               }
               else
               {
                    row.GroupId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization);
               }

               // Must follow the group assignment, since ParseIntoRecord chooses how to split the
               // title from the group.
               ParseIntoRecord(row, record.Title);
               // A missing genre is reported only for Organization rows and only when
               // skipGenreCheck is false.
               if (Operators.CompareString(record.Genre, string.Empty, TextCompare: false) == 0 & row.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization) && !skipGenreCheck)
               {
                    stringBuilder.Append(StringTable.MissingGenreMessage());
                    stringBuilder.Append(Environment.NewLine);
               }

               if (Operators.CompareString(record.Author, string.Empty, TextCompare: false) == 0)
               {
                    stringBuilder.Append(StringTable.MissingAuthorMessage());
                    stringBuilder.Append(Environment.NewLine);
               }

               // Any non-empty subtitle, including one of six characters or fewer, is split into
               // three code parts. If at least one part is non-empty, the root account id and all
               // three parts are written; otherwise two lines naming the subtitle are reported and
               // no code columns are set.
               if (Operators.CompareString(record.Subtitle, string.Empty, TextCompare: false) != 0)
               {
                    string codePart1 = AddressSplitter.GetCodePart1(record.Subtitle);
                    string codePart2 = AddressSplitter.GetCodePart2(record.Subtitle);
                    string codePart3 = AddressSplitter.GetCodePart3(record.Subtitle);
                    if (Operators.CompareString(codePart1, string.Empty, TextCompare: false) != 0 || Operators.CompareString(codePart2, string.Empty, TextCompare: false) != 0 || Operators.CompareString(codePart3, string.Empty, TextCompare: false) != 0)
                    {
                         // The root account id is written as text through CommonHelpers.GuidToText
                         // with the Guid field kind.
                         RecordHelper.SetRowValue(row, StringTable.RootAccountColumn(), CommonHelpers.GuidToText(RecordRepository.RootAccountId), RecordHelper.FieldKind.Guid);
                         RecordHelper.SetRowValue(row, StringTable.CodePart1Column(), codePart1, RecordHelper.FieldKind.Text);
                         RecordHelper.SetRowValue(row, StringTable.CodePart2Column(), codePart2, RecordHelper.FieldKind.Text);
                         RecordHelper.SetRowValue(row, StringTable.CodePart3Column(), codePart3, RecordHelper.FieldKind.Text);
                    }
                    else
                    {
                         stringBuilder.Append(StringTable.UnsplitCodeMessage());
                         stringBuilder.Append(Environment.NewLine);
                         stringBuilder.AppendFormat(StringTable.UnsplitCodeFormat(), record.Subtitle);
                         stringBuilder.Append(Environment.NewLine);
                    }
               }

               // The author is spread over five part columns, and the genre below over four, with
               // the same AddressSplitter part functions.
               if (Operators.CompareString(record.Author, string.Empty, TextCompare: false) != 0)
               {
                    RecordHelper.SetRowValue(row, StringTable.AuthorPart1Column(), AddressSplitter.GetPart1(record.Author), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.AuthorPart2Column(), AddressSplitter.GetPart2(record.Author), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.AuthorPart3Column(), AddressSplitter.GetPart3(record.Author), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.AuthorPart4Column(), AddressSplitter.GetPart4(record.Author), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.AuthorPart5Column(), AddressSplitter.GetPart5(record.Author), RecordHelper.FieldKind.Text);
               }

               if (Operators.CompareString(record.Genre, string.Empty, TextCompare: false) != 0)
               {
                    RecordHelper.SetRowValue(row, StringTable.GenrePart1Column(), AddressSplitter.GetPart1(record.Genre), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.GenrePart2Column(), AddressSplitter.GetPart2(record.Genre), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.GenrePart3Column(), AddressSplitter.GetPart3(record.Genre), RecordHelper.FieldKind.Text);
                    RecordHelper.SetRowValue(row, StringTable.GenrePart4Column(), AddressSplitter.GetPart4(record.Genre), RecordHelper.FieldKind.Text);
               }

               if (Operators.CompareString(record.Edition, string.Empty, TextCompare: false) != 0)
               {
                    RecordHelper.SetRowValue(row, StringTable.EditionColumn(), record.Edition, RecordHelper.FieldKind.Text);
               }

               // The publisher goes into Note and clears NoteFlag.
               if (Operators.CompareString(record.Publisher, string.Empty, TextCompare: false) != 0)
               {
                    row.Note = record.Publisher;
                    row.NoteFlag = false;
               }

               return stringBuilder.ToString();
          }
     }
}
namespace App.Appointments
{
     /// <summary>
     /// Parses four integers out of text when constructed; after a failed match IsMatch is false
     /// and all four parts stay -1.
     /// </summary>
     [ComVisible(true)]
     public class PatternParser
     {
          public int FirstPart;

          public int SecondPart;

          public int ThirdPart;

          public int FourthPart;

          public bool IsMatch;

          /// <summary>
          /// Sets the defaults before parsing, so a failed match leaves -1 in every part.
          /// </summary>
          public PatternParser(string text, int kind)
          {
               FirstPart = -1;
               SecondPart = -1;
               ThirdPart = -1;
               FourthPart = -1;
               IsMatch = false;
               Parse(text, kind);
          }

          /// <summary>
          /// Builds the regular expression from the string table on each call and expands each
          /// group substitution with Match.Result before parsing it as an integer; int.Parse throws
          /// if an expanded group is not an integer.
          /// </summary>
          private void Parse(string text, int kind)
          {
               Regex regex = new Regex(StringTable.PatternExpression());
               Match match = regex.Match(text);
               IsMatch = match.Success;
               if (IsMatch)
               {
                    FirstPart = int.Parse(match.Result(StringTable.PatternFirstGroup()));
                    SecondPart = int.Parse(match.Result(StringTable.PatternSecondGroup()));
                    // For kind 10, a second part of 3 becomes 10; any other kind keeps 3.
                    if (SecondPart == 3 && kind == 10)
                    {
                         SecondPart = 10;
                    }

                    ThirdPart = int.Parse(match.Result(StringTable.PatternThirdGroup()));
                    FourthPart = int.Parse(match.Result(StringTable.PatternFourthGroup()));
               }
          }
     }
}
namespace App.Appointments
{
     /// <summary>
     /// Works like PatternParser but with a different expression and first-group substitution; the
     /// second, third and fourth groups use PatternParser's substitutions.
     /// </summary>
     [ComVisible(true)]
     public class AlternatePatternParser
     {
          public int FirstPart;

          public int SecondPart;

          public int ThirdPart;

          public int FourthPart;

          public bool IsMatch;

          public AlternatePatternParser(string text, int kind)
          {
               FirstPart = -1;
               SecondPart = -1;
               ThirdPart = -1;
               FourthPart = -1;
               IsMatch = false;
               Parse(text, kind);
          }

          private void Parse(string text, int kind)
          {
               Regex regex = new Regex(StringTable.AlternatePatternExpression());
               Match match = regex.Match(text);
               IsMatch = match.Success;
               if (IsMatch)
               {
                    FirstPart = int.Parse(match.Result(StringTable.AlternateFirstGroup()));
                    SecondPart = int.Parse(match.Result(StringTable.PatternSecondGroup()));
                    // Same kind 10 rule as in PatternParser.
                    if (SecondPart == 3 && kind == 10)
                    {
                         SecondPart = 10;
                    }

                    ThirdPart = int.Parse(match.Result(StringTable.PatternThirdGroup()));
                    FourthPart = int.Parse(match.Result(StringTable.PatternFourthGroup()));
               }
          }
     }
}
