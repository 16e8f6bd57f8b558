/*
 * Imports creditor data from a spreadsheet for one procedure. It finds named sections by scanning
 * the sheet rows, turns each section's rows into contacts, creditors, claims, transfers, accounts
 * and ledger entries held in in-memory datasets, and writes a line-by-line report of every
 * addition and rejection. ReadLastSequence points the worker thread at RunImport, which runs
 * ReadFile, ParseSections and SaveData in that order and stops early if reading fails. The
 * importers share state through hashtables keyed by section, form and a code. _primarySets holds
 * one dataset per creditor code and _secondarySets holds the dataset that owns each claim or
 * transfer code, so each importer depends on the sets filled by the importers that run before it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using AmaCore;
using App.Access;
using App.Appointments;
using App.Core2;
using App.CreditorDemands;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using ContactRow = CreditorRegistry.BankContactCollection.ContactRow;
using CreditorRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRow;
using CreditorRow2 = CreditorRegistry.CreditorRegistryDataSet.CreditorRow2;
using CreditorRegistryRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow;
using CreditorAccountRow = CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;

namespace App.Import
{
	/// <summary>
	/// Background import job whose progress is reported through the inherited Progress object. Its
	/// report file path is exposed by ReportText. One instance handles one file; the fields
	/// accumulate state across the whole run and are never reset.
	/// </summary>
	[ComVisible(true)]
	public class ImportJob2 : ReportWorker
	{
		/// <summary>
		/// Procedure that new creditors are stamped with through RecordId, and by which existing
		/// creditors and claims are looked up and saved.
		/// </summary>
		private Guid _procedureId;

		/// <summary>
		/// Selected section type, where 0 together with a form type of 0 means every section. In
		/// all-forms mode ParseSections overwrites this field for each section and form pair, so
		/// GetSlotsForAll, the importers and SaveData read the current pair rather than the
		/// constructor value.
		/// </summary>
		private long _sectionType;

		/// <summary>
		/// Selected form type. Like _sectionType, it is reassigned for each pass in all-forms mode.
		/// </summary>
		private long _formType;

		/// <summary>
		/// Maps a key built with SetKeyFormat from section, form and creditor code to a
		/// CreditorRegistryDataSet. Each set starts with a single creditor, and claims and accounts
		/// for that creditor are later added to the same set. A repeated creditor code replaces the
		/// earlier set.
		/// </summary>
		private Hashtable _primarySets;

		/// <summary>
		/// Maps a key built with SetKeyFormat from section, form and claim or transfer code to the
		/// dataset that holds that claim or transfer. For claims this is the creditor's set; for
		/// transfers it is a fresh set per row. Accounts and entries find their claim through this
		/// table.
		/// </summary>
		private Hashtable _secondarySets;

		/// <summary>
		/// Pairs an earlier claim identifier with the identifier of a later claim that references
		/// it. ImportClaims fills it, and the last step of SaveData either swaps the two items or
		/// marks the earlier one inactive.
		/// </summary>
		private Dictionary<Guid, Guid> _linkedIds;

		/// <summary>
		/// Maps each claim's unique key, made of label number, separator and claim code, to the
		/// claim's identifier. A later claim whose number key equals one of these keys is linked to
		/// that claim.
		/// </summary>
		private Dictionary<string, Guid> _keyIds;

		/// <summary>
		/// Collects every report line. It is replaced in Initialize, so the writer created in the
		/// constructor is discarded.
		/// </summary>
		private LogFileWriter _report;

		private string _fileName;

		/// <summary>
		/// When true, SaveData stops after writing CheckOnlyNotice, so the run only validates the
		/// file and reports the result.
		/// </summary>
		private bool _isZip;

		/// <summary>
		/// Opened and closed inside ReadFile. ReadRow, DetectSection and ReadSectionRows are only
		/// valid while that method's loop runs.
		/// </summary>
		private WorkbookReader _reader;

		/// <summary>
		/// ChunkInfo descriptors built by RecordValidator.BuildFieldList. GetSlots and
		/// GetSlotsForAll address them by fixed position, so the order produced by BuildFieldList
		/// is part of the contract.
		/// </summary>
		private ArrayList _sections;

		/// <summary>
		/// Every row read by the main loop of ReadFile. Only the most recent row is handed to
		/// DetectSection.
		/// </summary>
		private ArrayList _rows;

		/// <summary>
		/// Contacts collected in controlled mode, both newly created rows and existing ones that
		/// were updated. SaveData writes them with InsertAddresses.
		/// </summary>
		private BankContactCollection _contacts;

		/// <summary>
		/// Contacts-only mode. ParseSections runs ImportContacts instead of the creditor importers,
		/// and SaveData only saves _contacts.
		/// </summary>
		private bool _inControlled;

		/// <summary>
		/// Set in the constructor when both section type and form type are 0, which selects the
		/// full section layout read by GetSlotsForAll.
		/// </summary>
		private bool _allForms;

		private bool _noPrograms;

		private static readonly ILog Logger = LogManager.GetLogger(typeof(ImportJob2));

		/// <summary>
		/// Returns the path of the log file, not its contents.
		/// </summary>
		public string ReportText
		{
			get
			{
				return this._report.GetLogFilePath();
			}
		}

		/// <summary>
		/// The field defaults are assigned first and then overwritten by the arguments. Initialize
		/// must come last because it reads _sectionType, _formType and _allForms.
		/// </summary>
		public ImportJob2(string fileName, bool isZip, Guid procedureId, long sectionType, long formType, bool inControlled, bool noPrograms)
		{
			this._procedureId = Guid.Empty;
			this._sectionType = -1L;
			this._formType = -1L;
			this._primarySets = new Hashtable();
			this._secondarySets = new Hashtable();
			this._linkedIds = new Dictionary<Guid, Guid>();
			this._keyIds = new Dictionary<string, Guid>();
			this._report = new LogFileWriter();
			this._fileName = string.Empty;
			this._isZip = true;
			this._reader = null;
			this._sections = new ArrayList();
			this._rows = new ArrayList();
			this._contacts = new BankContactCollection();
			this._inControlled = false;
			this._allForms = false;
			this._noPrograms = false;
			this._fileName = fileName;
			this._isZip = isZip;
			this._procedureId = procedureId;
			this._sectionType = sectionType;
			this._formType = formType;
			// Example: sectionType 0 with formType 0 gives _allForms = true, while sectionType 3
			// with formType 0 gives false.
			this._allForms = (this._sectionType == 0L && this._formType == 0L);
			this._inControlled = inControlled;
			this._noPrograms = noPrograms;
			this.Initialize();
		}

		/// <summary>
		/// Declared with new, so it hides the base method. Only a call made through an ImportJob2
		/// reference assigns RunImport as the worker thread before the base method runs; a call
		/// through a ReportWorker reference skips this assignment.
		/// </summary>
		public new void ReadLastSequence()
		{
			this.WorkThread = new Thread(new ThreadStart(this.RunImport));
			base.ReadLastSequence();
		}

		/// <summary>
		/// The checked casts throw OverflowException if a section or form type does not fit in an
		/// int. The section list depends on the selected section and form, or on the full layout
		/// when _allForms is true.
		/// </summary>
		private void Initialize()
		{
			this._report = new LogFileWriter();
			this._sections = RecordValidator.BuildFieldList(checked((int)this._sectionType), checked((int)this._formType), this._allForms);
		}

		/// <summary>
		/// Entry point of the worker thread. Any exception from the three steps is logged, and its
		/// message is written to the report after ImportFailed. The finally block always closes the
		/// report with ImportFinished and sets the progress style to Level4.
		/// </summary>
		public void RunImport()
		{
			try
			{
				this._report.AppendLine(StringTable.ImportStarted());
				this._report.AppendLine(StringTable.Blank());
				// A missing file ends the run before any reader is opened. The finally block still
				// runs after this return.
				if (!File.Exists(this._fileName))
				{
					this._report.AppendLine(StringTable.FileNotFound() + this._fileName);
					this._report.AppendLine(StringTable.Blank());
					this._report.AppendLine(StringTable.ImportFinished());
					this.Progress.Style = Priority.Level4;
					return;
				}
				// ReadFile returns false when the user cancels or when none of the expected
				// sections was found; either way nothing is parsed or saved.
				if (!this.ReadFile())
				{
					return;
				}
				if (!this.ParseSections())
				{
					return;
				}
				// ParseSections returns true in every path shown, so saving follows whenever
				// reading found at least one section.
				this.SaveData();
			}
			catch (Exception ex)
			{
				Logger.Error(ex);
				this._report.AppendLine(StringTable.ImportFailed());
				this._report.AppendLine(ex.Message);
			}
			finally
			{
				this._report.AppendLine(StringTable.Blank());
				this._report.AppendLine(StringTable.ImportFinished());
				this.Progress.Style = Priority.Level4;
			}
		}

		/// <summary>
		/// Reads the first sheet row by row, with 1-based row indices, and lets DetectSection pull
		/// each recognised section's rows into its ChunkInfo. Returns true when at least one
		/// section was located. The reader is always closed, even when the method returns early or
		/// throws.
		/// </summary>
		private bool ReadFile()
		{
			this._report.AppendLine(StringTable.ReadingFileHeader());
			this._report.AppendLine(StringTable.HeaderUnderline());
			this._report.AppendLine(StringTable.Blank());
			this.Progress.SelectedIndex = 0;
			this.Progress.IsEnabled = true;
			this._reader = new WorkbookReader(this._fileName);
			this._reader.SelectSheet(1);
			bool result;
			try
			{
				// The loop bound is read once. Progress.Count re-reads the row count on every pass
				// only for display.
				int rowCount = this._reader.RowCount();
				for (int rowIndex = 1; rowIndex <= rowCount; rowIndex = checked(rowIndex + 1))
				{
					this.Progress.Count = this._reader.RowCount();
					this.Progress.Index = rowIndex;
					// When UseSecondary is set, the read stops with progress style Level2 and the
					// method returns false. The finally block still closes the reader.
					if (this.UseSecondary)
					{
						this.Progress.Style = Priority.Level2;
						return false;
					}
					this.Progress.Caption = StringTable.ReadingRowPrefix() + rowIndex.ToString() + StringTable.ReadingRowOf() + Conversions.ToString(this._reader.RowCount());
					this._rows.Add(this._reader.ReadRow(rowIndex, this._reader.ColumnCount()));
					// DetectSection advances rowIndex by reference past the name, header and
					// column rows it consumes. It does not skip the body rows it read, so the loop
					// visits them again, where they can only match sections that are not yet
					// loaded.
					this.DetectSection((ArrayList)this._rows[checked(this._rows.Count - 1)], ref rowIndex);
				}
				// A section whose FirstIndex is still -1 after the scan was never reached by
				// ReadSectionRows. The names of such sections are listed in the report.
				ArrayList missing = new ArrayList();
				foreach (ChunkInfo section in this._sections)
				{
					if (section.FirstIndex == -1)
					{
						missing.Add(section.Name);
					}
				}
				if (missing.Count > 0)
				{
					this._report.AppendLine(StringTable.SectionsNotFound());
					this._report.AppendLines(missing);
					this._report.AppendLine(StringTable.Blank());
				}
				// Example: with three expected sections of which two are missing, 2 != 3 gives
				// true. With all three missing, 3 == 3 gives false and the run stops.
				result = (missing.Count != this._sections.Count);
			}
			catch (Exception ex)
			{
				// The failure is recorded through Fail and then rethrown, so RunImport's catch
				// also logs it and reports ImportFailed.
				this.Fail(ex);
				throw;
			}
			finally
			{
				this._reader.Close();
			}
			return result;
		}

		/// <summary>
		/// Reads the whole row, up to the sheet's current column count.
		/// </summary>
		private ArrayList ReadRow(int rowIndex)
		{
			return this._reader.ReadRow(rowIndex, this._reader.ColumnCount());
		}

		/// <summary>
		/// startIndex is the row holding the column titles, so data starts on the next row. Rows
		/// are collected until RecordValidator.IsNonNumericField accepts one; that closing row is
		/// not stored. Example: startIndex 10 with data in rows 11 to 13 and a closing row 14 gives
		/// FirstIndex 11, three children, a reported range of 11 to 13, and a return value of 14.
		/// </summary>
		private int ReadSectionRows(ChunkInfo section, int startIndex)
		{
			int rowIndex = checked(startIndex + 1);
			section.FirstIndex = rowIndex;
			ArrayList row = this.ReadRow(rowIndex);
			while (!RecordValidator.IsNonNumericField(section, row))
			{
				section.Children.Add(row);
				rowIndex = checked(rowIndex + 1);
				row = this.ReadRow(rowIndex);
			}
			this._report.AppendLine(string.Format(StringTable.SectionRowsFormat(), section.Name, section.Children.Count));
			if (section.Children.Count > 0)
			{
				// The last data row equals FirstIndex + Count - 1. Example: 11 + 3 - 1 = 13.
				this._report.AppendLine(string.Format(StringTable.SectionRangeFormat(), section.FirstIndex, checked(section.FirstIndex + section.Children.Count - 1)));
			}
			else
			{
				this._report.AppendLine(string.Format(StringTable.SectionEmpty(), new object[0]));
			}
			this._report.AppendLine(StringTable.Blank());
			// Marks the section as loaded so that DetectSection ignores its name if it appears
			// again further down the sheet.
			section.IsLoaded = true;
			return rowIndex;
		}

		/// <summary>
		/// Checks the row against every section that is not yet loaded. A section starts where its
		/// name appears; the next row must match the section's first column and the row after that
		/// must pass ValidateRow before the body is read. Only the first matching section is
		/// handled. Returns 0 when nothing matched, otherwise the last row index it reached.
		/// </summary>
		private int DetectSection(ArrayList row, ref int rowIndex)
		{
			foreach (ChunkInfo section in this._sections)
			{
				// The non-short-circuit & evaluates ContainsValue even for sections that are
				// already loaded; the result is the same as with &&.
				if (!section.IsLoaded & RecordValidator.ContainsValue(section.Name, row))
				{
					this._report.AppendLine(string.Format(StringTable.SectionFoundFormat(), section.Name, rowIndex.ToString()));
					rowIndex = checked(rowIndex + 1);
					ArrayList header = this.ReadRow(rowIndex);
					if (!RecordValidator.MatchesFirstColumn(section, header))
					{
						this._report.AppendLine(string.Format(StringTable.SectionHeaderMismatchFormat(), section.Name));
						// A header mismatch leaves the section unloaded with FirstIndex unchanged,
						// so a later row carrying the same name can still start it.
						return rowIndex;
					}
					rowIndex = checked(rowIndex + 1);
					ArrayList columns = this.ReadRow(rowIndex);
					if (!RecordValidator.ValidateRow(section, header, columns, this._report))
					{
						this._report.AppendLine(string.Format(StringTable.ColumnsMismatchLine1() + Environment.NewLine + StringTable.ColumnsMismatchLine2() + Environment.NewLine + StringTable.ColumnsMismatchLine3(), section.Name));
						this._report.AppendLine(StringTable.Blank());
						// After a column mismatch the section also stays unloaded, and rowIndex
						// has already moved past the header and column rows.
						return rowIndex;
					}
					return this.ReadSectionRows(section, rowIndex);
				}
			}
			return 0;
		}

		/// <summary>
		/// Chooses what to import: contacts only in controlled mode, every section and form pair
		/// present in the sheet in all-forms mode, or otherwise the single pair given to the
		/// constructor. Progress switches to step 1.
		/// </summary>
		private bool ParseSections()
		{
			this._report.AppendLine(StringTable.ParsingHeader());
			this._report.AppendLine(StringTable.HeaderUnderline());
			this._report.AppendLine(StringTable.Blank());
			this.Progress.SelectedIndex = 1;
			this.Progress.IsEnabled = true;
			// Section types that all-forms mode can visit. Type 10 is absent from this list even
			// though GetSlots and GetSlotsForAll accept it.
			List<byte> sectionTypes = new List<byte>
			{
				1,
				2,
				3,
				41,
				42,
				43,
				44
			};
			Dictionary<byte, List<byte>> formTypes = new Dictionary<byte, List<byte>>();
			foreach (byte sectionType in sectionTypes)
			{
				List<byte> forms = new List<byte>
				{
					1
				};
				// Types ending in 1 or 2 get only form 1; the others get forms 1 to 4. Example: 41
				// % 10 = 1 gives [1], while 43 % 10 = 3 and 3 % 10 = 3 give [1, 2, 3, 4].
				if (sectionType % 10 != 1 && sectionType % 10 != 2)
				{
					forms.AddRange(new byte[]
					{
						2,
						3,
						4
					});
				}
				formTypes.Add(sectionType, forms);
			}
			if (this._inControlled)
			{
				this.ImportContacts();
			}
			else if (this._allForms)
			{
				foreach (KeyValuePair<byte, List<byte>> pair in formTypes)
				{
					foreach (byte formType in pair.Value)
					{
						// The fields are overwritten rather than passed as arguments, because
						// ProcessForm, GetSlotsForAll and every importer read the current pair
						// from these fields.
						this._sectionType = pair.Key;
						this._formType = formType;
						// The lambda reads the fields at the moment it runs, so it compares each
						// ChunkInfo's Offset and Length with the pair just assigned. A form is
						// processed only when the section list contains a chunk for that pair.
						if (this._sections.Cast<object>().Select((object o) => (ChunkInfo)o).Where((ChunkInfo c) => c.Offset == this._sectionType && c.Length == this._formType).Any<ChunkInfo>())
						{
							this.ProcessForm();
						}
					}
				}
			}
			else
			{
				this.ProcessForm();
			}
			return true;
		}

		/// <summary>
		/// For each compressed, non-empty section, turns every row into a contact. Rows without a
		/// title are rejected. Rows whose normalized title already exists in the stored contacts
		/// are reported and skipped. Otherwise a contact with the same name that was collected
		/// earlier in this run is updated, or a new one is created. Everything gathered ends up in
		/// _contacts for SaveData.
		/// </summary>
		private void ImportContacts()
		{
			Dictionary<string, List<ContactRow>> contactIndex = this.BuildContactIndex();
			foreach (ChunkInfo section in this._sections)
			{
				if (section.IsCompressed & !section.IsEmpty())
				{
					this.Progress.Count = section.Children.Count;
					this._report.AppendLine(string.Concat(StringTable.ContactsSectionHeader(), section.Name, Environment.NewLine));
					foreach (ArrayList row in section.Children)
					{
						// ArrayList.IndexOf finds the row by reference, which gives the row's
						// position within Children. Adding FirstIndex turns that position into the
						// sheet row number. Example: position 2 with FirstIndex 11 gives row 13.
						int position = section.Children.IndexOf(row);
						int rowNumber = checked(position + section.FirstIndex);
						this.Progress.Caption = string.Concat(StringTable.ContactRowCaption(), Conversions.ToString(rowNumber), StringTable.NameSeparator(), section.Name);
						this.Progress.Index = position;
						MetadataRecord record = new MetadataRecord(section, row);
						record.FillFields();
						bool valid = true;
						// The title is the only required field; a row without one is reported and
						// skipped.
						if (Operators.CompareString(record.Title, string.Empty, false) == 0)
						{
							this._report.AppendLine(string.Concat(StringTable.RowLabel(), Conversions.ToString(rowNumber), StringTable.TitleMissing()));
							valid = false;
						}
						if (valid)
						{
							// Checks the stored contacts through the normalized, lower-cased index
							// built once before the loop. Contacts added during this run are not
							// in that index and are matched by the loop below instead.
							if (this.FindContacts(record.Title, contactIndex).Count > 0)
							{
								this._report.AppendLine(string.Concat(new string[]
								{
									RecordValidator.FormatIndex(rowNumber),
									string.Format(StringTable.ContactExistsFormat(), record.Title),
									Environment.NewLine,
									StringTable.ContactExistsDetails(),
									Environment.NewLine,
									RecordValidator.BuildSummary(record)
								}));
							}
							else
							{
								ContactRow contact = null;
								bool isNew = false;
								foreach (ContactRow candidate in this._contacts.Contacts)
								{
									string name = string.Empty;
									// A person's name is composed as Name, separator, FirstName,
									// plus separator and MiddleName when one is set. Other kinds
									// use Name alone. The composed value must equal the title
									// exactly.
									if (candidate.KindId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
									{
										name = string.Concat(name, candidate.Name, StringTable.NameSeparator(), candidate.FirstName);
										if (!candidate.IsMiddleNameNull())
										{
											name = string.Concat(name, StringTable.NameSeparator(), candidate.MiddleName);
										}
									}
									else
									{
										name = candidate.Name;
									}
									if (name.Equals(record.Title))
									{
										contact = candidate;
										break;
									}
								}
								if (contact == null)
								{
									contact = AddressRepository.NewAddressRow(this._contacts);
									isNew = true;
								}
								// The last argument is true only for the first two positions in
								// _sections. A non-empty return value holds details that are
								// written to the report.
								string details = RecordValidator.MapToRecord(record, contact, this._sections.IndexOf(section) <= 1);
								if (Operators.CompareString(details, string.Empty, false) != 0)
								{
									this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), Environment.NewLine, details));
								}
								// A reused contact is already in the collection, so only a newly
								// created row is added to it.
								if (isNew)
								{
									this._contacts.Contacts.AddContactRow(contact);
								}
								this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.ContactAddedFormat(), record.Title)));
								this._report.AppendLine(RecordValidator.BuildDetailReport(contact));
								this._report.AppendLine(string.Concat(StringTable.ContactDetailsEnd(), Environment.NewLine));
							}
						}
					}
					this._report.AppendLine(StringTable.Blank());
				}
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Maps positions in the single-form section list to import slots. FirstChunk holds
		/// creditors, SecondChunk holds claims or transfers, ThirdChunk holds accounts and Header
		/// holds entries. For section types 3, 10, 43 and 44, form 1 has four sections including
		/// accounts, forms 2 and 4 have three, and form 3 has no creditor slot. Any other type or
		/// form leaves every slot null.
		/// </summary>
		internal EntrySlots GetSlots(long sectionType)
		{
			EntrySlots slots = new EntrySlots();
			switch (sectionType)
			{
			case 1L:
			case 2L:
			case 41L:
			case 42L:
				slots.FirstChunk = (ChunkInfo)this._sections[0];
				slots.SecondChunk = (ChunkInfo)this._sections[1];
				slots.Header = (ChunkInfo)this._sections[2];
				break;
			case 3L:
			case 10L:
			case 43L:
			case 44L:
				switch (this._formType)
				{
				case 1L:
					slots.FirstChunk = (ChunkInfo)this._sections[0];
					slots.SecondChunk = (ChunkInfo)this._sections[1];
					slots.ThirdChunk = (ChunkInfo)this._sections[2];
					slots.Header = (ChunkInfo)this._sections[3];
					break;
				case 2L:
				case 4L:
					slots.FirstChunk = (ChunkInfo)this._sections[0];
					slots.SecondChunk = (ChunkInfo)this._sections[1];
					slots.Header = (ChunkInfo)this._sections[2];
					break;
				case 3L:
					slots.SecondChunk = (ChunkInfo)this._sections[0];
					slots.Header = (ChunkInfo)this._sections[1];
					break;
				}
				break;
			}
			return slots;
		}

		/// <summary>
		/// Same mapping as GetSlots, but for the full list built in all-forms mode, where each
		/// section and form pair has fixed positions. Types 1 and 2 use positions 0 to 5, types 3
		/// and 10 use 6 to 17 according to form, and types 41 and 42 use 18 to 23. Types 43 and 44
		/// get empty slots, so ProcessForm reports them as missing.
		/// </summary>
		internal EntrySlots GetSlotsForAll(long sectionType)
		{
			EntrySlots slots = new EntrySlots();
			switch (sectionType)
			{
			case 1L:
			case 2L:
			{
				// Example: type 1 gives (1 - 1) * 3 = 0, so positions 0 to 2; type 2 gives 3, so
				// positions 3 to 5.
				int offset = checked((int)((sectionType - 1L) * 3L));
				slots.FirstChunk = (ChunkInfo)this._sections[offset];
				slots.SecondChunk = (ChunkInfo)this._sections[checked(offset + 1)];
				slots.Header = (ChunkInfo)this._sections[checked(offset + 2)];
				break;
			}
			case 3L:
			case 10L:
				switch (this._formType)
				{
				case 1L:
					slots.FirstChunk = (ChunkInfo)this._sections[6];
					slots.SecondChunk = (ChunkInfo)this._sections[7];
					slots.ThirdChunk = (ChunkInfo)this._sections[8];
					slots.Header = (ChunkInfo)this._sections[9];
					break;
				case 2L:
					slots.FirstChunk = (ChunkInfo)this._sections[10];
					slots.SecondChunk = (ChunkInfo)this._sections[11];
					slots.Header = (ChunkInfo)this._sections[12];
					break;
				case 3L:
					slots.SecondChunk = (ChunkInfo)this._sections[13];
					slots.Header = (ChunkInfo)this._sections[14];
					break;
				case 4L:
					slots.FirstChunk = (ChunkInfo)this._sections[15];
					slots.SecondChunk = (ChunkInfo)this._sections[16];
					slots.Header = (ChunkInfo)this._sections[17];
					break;
				}
				break;
			case 41L:
			case 42L:
			{
				// Example: type 41 gives 18 + 0 * 3 = 18, so positions 18 to 20; type 42 gives 21,
				// so positions 21 to 23.
				int offset = checked((int)(18L + (sectionType - 41L) * 3L));
				slots.FirstChunk = (ChunkInfo)this._sections[offset];
				slots.SecondChunk = (ChunkInfo)this._sections[checked(offset + 1)];
				slots.Header = (ChunkInfo)this._sections[checked(offset + 2)];
				break;
			}
			}
			return slots;
		}

		/// <summary>
		/// Converts a form number for the extended missing-section message. Only section type 4 is
		/// remapped: form 1 becomes 2 and form 2 becomes 4. Every other input is returned
		/// unchanged, for example (43, 3) gives 3.
		/// </summary>
		private int MapFormNumber(int sectionType, int formType)
		{
			int result = formType;
			if (sectionType == 4)
			{
				if (formType == 1)
				{
					result = 2;
				}
				if (formType == 2)
				{
					result = 4;
				}
			}
			return result;
		}

		/// <summary>
		/// Runs the importers for the current section and form in dependency order. Creditors come
		/// first, then claims or transfers, then accounts, then entries. The order matters because
		/// each later step looks up datasets that an earlier step put into _primarySets or
		/// _secondarySets.
		/// </summary>
		private void ProcessForm()
		{
			EntrySlots slots;
			if (this._allForms)
			{
				slots = this.GetSlotsForAll(this._sectionType);
			}
			else
			{
				slots = this.GetSlots(this._sectionType);
			}
			// & binds tighter than |, so the test reads as (FirstChunk missing and section not 10
			// and section not 3 and form not 3) or SecondChunk missing. Example: section 3 form 3
			// has no creditor slot but passes, because transfers need none; a null SecondChunk
			// always fails.
			if (slots.FirstChunk == null & this._sectionType != 10L & this._sectionType != 3L & this._formType != 3L | slots.SecondChunk == null)
			{
				// Types below 4 get the message with section and form numbers; higher types get
				// the extended message built with MapFormNumber.
				if (this._sectionType < 4L)
				{
					this._report.AppendLine(StringTable.SectionMissingPrefix() + Conversions.ToString(this._sectionType) + StringTable.FormMissingMiddle() + Conversions.ToString(this._formType) + StringTable.SectionMissingSuffix());
					return;
				}
				this._report.AppendLine(StringTable.ExtendedSectionMissingPrefix() + Conversions.ToString(checked(this.MapFormNumber((int)this._sectionType, (int)this._formType))) + StringTable.SectionMissingSuffix());
				return;
			}
			// Sections 3, 10, 43 and 44 form the group where form 3 holds transfers and form 1
			// adds accounts.
			bool transferSection = this._sectionType == 3L || this._sectionType == 10L || this._sectionType == 43L || this._sectionType == 44L;
			if (!(transferSection & this._formType == 3L))
			{
				// Transfer forms reference creditors that are already stored or were imported
				// earlier in this run, so they import no creditor rows of their own.
				this.ImportCreditors(slots);
			}
			if (transferSection & this._formType == 3L)
			{
				this.ImportTransfers(slots);
			}
			else
			{
				this.ImportClaims(slots);
			}
			if (transferSection & this._formType == 1L)
			{
				this.ImportAccounts(slots);
			}
			if (transferSection & this._formType == 3L)
			{
				this.ImportEntriesForTransfers(slots);
			}
			else
			{
				this.ImportEntries(slots);
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Loads all stored contacts and groups them under a key built with FormatWithParts,
		/// normalized and lower-cased. Each key holds a list because several contacts can share a
		/// key.
		/// </summary>
		private Dictionary<string, List<ContactRow>> BuildContactIndex()
		{
			BankContactCollection contacts = AddressRepository.LoadByFilter(StringTable.Blank(), null);
			Dictionary<string, List<ContactRow>> index = new Dictionary<string, List<ContactRow>>();
			foreach (ContactRow contact in contacts.Contacts)
			{
				string key = AddressRepository.FormatWithParts(contact);
				key = AddressRepository.NormalizeText(key);
				key = key.ToLower();
				List<ContactRow> list;
				if (index.ContainsKey(key))
				{
					list = index[key];
					list.Add(contact);
				}
				else
				{
					list = new List<ContactRow>();
					list.Add(contact);
					index.Add(key, list);
				}
			}
			return index;
		}

		/// <summary>
		/// Normalizes the name the same way as the index keys, but starts from the raw title rather
		/// than from FormatWithParts. Returns an empty list, never null, when nothing matches.
		/// </summary>
		private List<ContactRow> FindContacts(string name, Dictionary<string, List<ContactRow>> index)
		{
			name = AddressRepository.NormalizeText(name);
			name = name.ToLower();
			List<ContactRow> result = null;
			if (!index.TryGetValue(name, out result))
			{
				result = new List<ContactRow>();
			}
			return result;
		}

		/// <summary>
		/// Creates one creditor dataset per row and stores it in _primarySets under section, form
		/// and creditor code (record.Version). Each creditor must resolve to a stored contact;
		/// several candidates are narrowed with MatchContact. If a row cannot be resolved, the
		/// method reports it and returns, so the rows after it in this section are not imported.
		/// </summary>
		private void ImportCreditors(EntrySlots slots)
		{
			this._report.AppendLine(string.Concat(StringTable.CreditorsHeader(), slots.FirstChunk.Name));
			int index = 0;
			Dictionary<string, List<ContactRow>> contactIndex = this.BuildContactIndex();
			foreach (ArrayList row in slots.FirstChunk.Children)
			{
				int rowNumber = checked(index + slots.FirstChunk.FirstIndex);
				MetadataRecord record = new MetadataRecord(slots.FirstChunk, row);
				record.FillFields();
				Guid contactId = Guid.Empty;
				List<ContactRow> contacts = this.FindContacts(record.Title, contactIndex);
				if (contacts.Count > 0)
				{
					if (contacts.Count > 1)
					{
						// With several contacts under the same name, tax, registration or address
						// data decides which one to use. If none matches, the import of this
						// section stops.
						contactId = this.MatchContact(contacts, record);
						if (contactId == Guid.Empty)
						{
							this._report.AppendLine(string.Concat(new string[]
							{
								StringTable.RowLabel(),
								rowNumber.ToString(),
								StringTable.ContactNotFoundPrefix(),
								record.Title,
								StringTable.ContactNotFoundSuffix()
							}));
							return;
						}
					}
					else
					{
						contactId = contacts[0].Id;
					}
				}
				else
				{
					this._report.AppendLine(string.Concat(new string[]
					{
						StringTable.RowLabel(),
						rowNumber.ToString(),
						StringTable.ContactNotFoundPrefix(),
						record.Title,
						StringTable.ContactNotFoundSuffix()
					}));
					return;
				}
				CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
				CreditorRow creditor = DataSetLoader2.CreateEntry(dataSet);
				// The creditor number is set only when a positive integer can be extracted from
				// the source cell; otherwise the new row keeps its default.
				if (CommonHelpers.ExtractFirstInteger(record.Source) > 0)
				{
					creditor.Number = (long)CommonHelpers.ExtractFirstInteger(record.Source);
				}
				// Conversions.ToLong throws on a code that is not numeric. The exception ends the
				// whole import and RunImport reports it as ImportFailed.
				creditor.ExternalCode = Conversions.ToLong(record.Version);
				creditor.ContactId = contactId;
				creditor.SectionType = checked((byte)this._sectionType);
				creditor.FormType = checked((byte)this._formType);
				creditor.RecordId = this._procedureId;
				creditor.Status = record.Title;
				RecordHelper.SetRowValue(creditor, StringTable.LocalText700(), AddressSplitter.Clean(record.Timestamp), RecordHelper.ValueKind.Date);
				RecordHelper.SetRowValue(creditor, StringTable.LabelColumn(), record.Label, RecordHelper.ValueKind.Text);
				// Key shared with ImportClaims and ImportAccounts, which rebuild it from their own
				// code cell to find this creditor's dataset.
				string key = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Version);
				// A repeated creditor code in the same section and form is reported with both
				// names. The earlier dataset is dropped and replaced by the new one.
				if (this._primarySets.ContainsKey(key))
				{
					CreditorRegistryDataSet previous = (CreditorRegistryDataSet)this._primarySets[key];
					this._report.AppendLine(string.Concat(new string[]
					{
						this.RowPrefix(rowNumber),
						StringTable.DuplicateCodePrefix(),
						record.Version,
						StringTable.DuplicateCodeMiddle(),
						previous.Creditors[0].Status,
						StringTable.DuplicateCodeNameMiddle(),
						record.Title,
						StringTable.DuplicateCodeSuffix()
					}));
					this._primarySets.Remove(key);
				}
				dataSet.Creditors.AddCreditorRow(creditor);
				this._primarySets.Add(key, dataSet);
				this._report.AppendLine(string.Concat(new string[]
				{
					this.RowPrefix(rowNumber),
					StringTable.CreditorAddedPrefix(),
					record.Title,
					StringTable.CreditorAddedMiddle(),
					record.Version,
					StringTable.CreditorAddedSuffix()
				}));
				index = checked(index + 1);
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Returns the identifier of the first contact that matches on tax number and tax code
		/// together, on normalized registration number, or on joined address. Returns Guid.Empty
		/// when none matches. Fields that are null on the contact remain empty strings, and
		/// CompareString treats null and empty as equal, so an empty record value matches a contact
		/// that lacks that field.
		/// </summary>
		private Guid MatchContact(List<ContactRow> contacts, MetadataRecord record)
		{
			string leftPart = AddressSplitter.LeftPart(record.Subtitle);
			string rightPart = AddressSplitter.RightPart(record.Subtitle);
			string registrationNumber = AddressSplitter.Normalize(record.Publisher);
			string part1 = AddressSplitter.Part1(record.Author);
			string part2 = AddressSplitter.Part2(record.Author);
			string part3 = AddressSplitter.Part3(record.Author);
			string part4 = AddressSplitter.Part4(record.Author);
			// Joins the four address parts from the record's author cell so they can be compared
			// with the contact's parts joined the same way.
			string address = TextUtils.JoinParts(part1, part2, part3, part4, TextUtils.JoinMode.Standard);
			foreach (ContactRow contact in contacts)
			{
				string contactLeft = string.Empty;
				string contactRight = string.Empty;
				string contactRegistration = string.Empty;
				string contactAddress = string.Empty;
				string contactPart1 = string.Empty;
				string contactPart2 = string.Empty;
				string contactPart3 = string.Empty;
				string contactPart4 = string.Empty;
				if (!contact.IsTaxNumberNull())
				{
					contactLeft = contact.TaxNumber;
				}
				if (!contact.IsTaxCodeNull())
				{
					contactRight = contact.TaxCode;
				}
				if (!contact.IsRegistrationNumberNull())
				{
					contactRegistration = AddressSplitter.Normalize(contact.RegistrationNumber);
				}
				if (!contact.IsAddressPart1Null())
				{
					contactPart1 = contact.AddressPart1;
				}
				if (!contact.IsAddressPart3Null())
				{
					contactPart3 = contact.AddressPart3;
				}
				if (!contact.IsAddressPart2Null())
				{
					contactPart2 = contact.AddressPart2;
				}
				if (!contact.IsAddressPart4Null())
				{
					contactPart4 = contact.AddressPart4;
				}
				contactAddress = TextUtils.JoinParts(contactPart1, contactPart2, contactPart3, contactPart4, TextUtils.JoinMode.Standard);
				// The comparison is binary, so case matters. Both tax values must match together,
				// while registration or address alone is enough.
				if (Operators.CompareString(leftPart, contactLeft, false) == 0 && Operators.CompareString(rightPart, contactRight, false) == 0 || (Operators.CompareString(registrationNumber, contactRegistration, false) == 0 || Operators.CompareString(address, contactAddress, false) == 0))
				{
					return contact.Id;
				}
			}
			return Guid.Empty;
		}

		/// <summary>
		/// Row label used in the report lines for creditors.
		/// </summary>
		private string RowPrefix(int rowNumber)
		{
			return StringTable.RowLabel() + rowNumber.ToString() + StringTable.RowLabelSuffix();
		}

		/// <summary>
		/// Adds one claim per row to the dataset of the creditor named by record.Version. A row is
		/// rejected when its creditor is unknown, when its claim number or code is not a positive
		/// integer, when its amount is not a currency value, when it lacks a date, or when it lacks
		/// a region in sections other than SectionWithoutRegion. Accepted claims register keys used
		/// to link claims and to find them again in accounts and entries.
		/// </summary>
		private void ImportClaims(EntrySlots slots)
		{
			this._report.AppendLine(string.Concat(StringTable.ClaimsHeader(), slots.SecondChunk.Name));
			Hashtable seenRows = new Hashtable();
			int index = 0;
			foreach (ArrayList row in slots.SecondChunk.Children)
			{
				int rowNumber = checked(index + slots.SecondChunk.FirstIndex);
				MetadataRecord record = new MetadataRecord(slots.SecondChunk, row);
				record.FillFields();
				StringBuilder errors = new StringBuilder();
				string key = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Version);
				CreditorRegistryDataSet dataSet = (CreditorRegistryDataSet)this._primarySets[key];
				if (dataSet == null || dataSet.Creditors.Rows.Count == 0)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.CreditorNotFoundFormat(), record.Version), Environment.NewLine));
				}
				// The field checks run only when the creditor was found, so a row with an unknown
				// creditor reports just that one error.
				if (errors.Length == 0)
				{
					if (CommonHelpers.ExtractFirstInteger(record.Source) <= 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimNumberInvalid(), Environment.NewLine));
					}
					int claimCode = 0;
					// Only an integer code is parsed; anything else leaves 0, which fails the
					// positive check below.
					if (CommonHelpers.IsInteger(record.Notes))
					{
						claimCode = ConversionHelper.ParseInt(record.Notes);
					}
					if (claimCode <= 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimCodeInvalid(), Environment.NewLine));
					}
					if (!ConversionHelper.IsCurrency(record.Language))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimAmountInvalid(), Environment.NewLine));
					}
					if (!slots.SecondChunk.Name.Equals(StringTable.SectionWithoutRegion()) && Operators.CompareString(record.Region, string.Empty, false) == 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimRegionMissing(), Environment.NewLine));
					}
					if (Operators.CompareString(record.Timestamp, string.Empty, false) == 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimDateMissing(), Environment.NewLine));
					}
					if (errors.Length == 0)
					{
						CreditorRegistryRow claim = AmountQueries.CreateNewItem(dataSet);
						claim.IsActive = true;
						RecordHelper.SetRowValue(claim, StringTable.NumberColumn(), Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), RecordHelper.ValueKind.Integer);
						RecordHelper.SetRowValue(claim, StringTable.CodeColumn(), record.Notes, RecordHelper.ValueKind.Integer);
						RecordHelper.SetRowValue(claim, StringTable.LocalText700(), AddressSplitter.Clean(record.Timestamp), RecordHelper.ValueKind.Date);
						RecordHelper.SetRowValue(claim, StringTable.CategoryColumn(), record.Category, RecordHelper.ValueKind.Text);
						RecordHelper.SetRowValue(claim, StringTable.DurationColumn(), AddressSplitter.Clean(record.Duration), RecordHelper.ValueKind.Date);
						RecordHelper.SetRowValue(claim, StringTable.LocalText699(), record.Language, RecordHelper.ValueKind.Decimal);
						RecordHelper.SetRowValue(claim, StringTable.RegionColumn(), record.Region, RecordHelper.ValueKind.Text);
						RecordHelper.SetRowValue(claim, StringTable.FormatColumn(), record.Format, RecordHelper.ValueKind.Text);
						RecordHelper.SetRowValue(claim, StringTable.LabelColumn(), record.Label, RecordHelper.ValueKind.Text);
						// The unique key is "0" when the label converts to 0, otherwise label
						// number, separator and code. Example: label 5 with code 7 gives
						// "5<sep>7".
						long labelNumber = AddressSplitter.ToLong(record.Label);
						string uniqueKey = labelNumber == 0L ? "0" : string.Concat(labelNumber.ToString(), StringTable.KeySeparator(), record.Notes);
						if (Operators.CompareString(uniqueKey, StringTable.LocalText511(), false) != 0)
						{
							this._keyIds.Add(uniqueKey, claim.Identifier);
						}
						// The number key uses this claim's own number. Example: number 5 with code
						// 7 gives "5<sep>7", which matches an earlier claim whose label was 5 with
						// code 7. The earlier claim's identifier then maps to this one in
						// _linkedIds and becomes this claim's ContractId.
						string numberKey = string.Concat(Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), StringTable.KeySeparator(), record.Notes);
						Guid linkedId;
						if (this._keyIds.ContainsKey(numberKey))
						{
							this._keyIds.TryGetValue(numberKey, out linkedId);
							this._linkedIds.Add(linkedId, claim.Identifier);
							claim.ContractId = linkedId;
						}
						// Read before ReplaceDuplicate, because that method removes the number key
						// from seenRows.
						bool duplicate = seenRows.ContainsKey(numberKey);
						// removePrevious is false, so an earlier duplicate is only reported and
						// stays in the dataset. The new claim is added to the creditor's dataset
						// inside ReplaceDuplicate.
						this.ReplaceDuplicate(seenRows, uniqueKey, numberKey, rowNumber, dataSet, claim, record, false);
						string secondaryKey = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Notes);
						// For a duplicate, the existing code mapping is removed so that the
						// current dataset takes its place. Otherwise the first dataset registered
						// for a code is kept.
						if (duplicate && this._secondarySets.ContainsKey(secondaryKey))
						{
							this._secondarySets.Remove(secondaryKey);
						}
						if (!this._secondarySets.ContainsKey(secondaryKey))
						{
							this._secondarySets.Add(secondaryKey, dataSet);
						}
						this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.ClaimAddedFormat(), record.Notes)));
					}
				}
				if (errors.Length != 0)
				{
					this._report.AppendLine(errors.ToString());
				}
				index = checked(index + 1);
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Imports transfer rows for form 3 of sections 3, 10, 43 and 44. Each row names a source
		/// creditor and a target claim through coded references parsed by PatternParser and
		/// AlternatePatternParser. Both must point to section 3 or 10, in a form other than 3, and
		/// to the same section or form. Each transfer is built in its own dataset and registered in
		/// _secondarySets under the transfer code.
		/// </summary>
		private void ImportTransfers(EntrySlots slots)
		{
			this._report.AppendLine(string.Concat(StringTable.TransfersHeader(), slots.SecondChunk.Name));
			int index = 0;
			Hashtable seenRows = new Hashtable();
			foreach (ArrayList row in slots.SecondChunk.Children)
			{
				int rowNumber = checked(index + slots.SecondChunk.FirstIndex);
				MetadataRecord record = new MetadataRecord(slots.SecondChunk, row);
				record.FillFields();
				StringBuilder errors = new StringBuilder();
				PatternParser source = new PatternParser(record.Version, checked((int)this._sectionType));
				if (!source.IsMatch)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferSourceInvalid(), Environment.NewLine));
				}
				AlternatePatternParser target = new AlternatePatternParser(record.Notes, checked((int)this._sectionType));
				if (!target.IsMatch)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferTargetInvalid(), Environment.NewLine));
				}
				if (errors.Length == 0)
				{
					// Only sections 3 and 10 may be referenced, and form 3 is excluded because it
					// holds transfers themselves.
					if (source.SecondPart != 3 && source.SecondPart != 10)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferSourceSectionFormat(), source.SecondPart), Environment.NewLine));
					}
					if (source.ThirdPart == 3)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferSourceFormFormat(), source.ThirdPart), Environment.NewLine));
					}
					if (target.SecondPart != 3 && target.SecondPart != 10)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferTargetSectionFormat(), target.SecondPart), Environment.NewLine));
					}
					if (target.ThirdPart == 3)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferTargetFormFormat(), target.ThirdPart), Environment.NewLine));
					}
					// Reported only when both the section and the form differ, because the &
					// requires both comparisons to fail.
					if (!(source.SecondPart == target.SecondPart) & !(source.ThirdPart == target.ThirdPart))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferMismatchFormat(), new object[]
						{
							source.SecondPart,
							source.ThirdPart,
							target.SecondPart,
							target.ThirdPart
						}), Environment.NewLine));
					}
				}
				CreditorRegistryDataSet lookup = new CreditorRegistryDataSet();
				CreditorRegistryDataSet pendingSet = null;
				CreditorRow creditor = null;
				if (errors.Length == 0)
				{
					// The source creditor is looked up first among stored creditors of that
					// section and form. If none is found, the creditor set created earlier in this
					// run under the same key is used.
					DataSetLoader2.LoadByTypeCodes(this._procedureId, checked((byte)source.SecondPart), checked((byte)source.ThirdPart), lookup, false, null, null);
					DataRow[] creditors = lookup.Creditors.Select(string.Concat(StringTable.CreditorCodeFilter(), Conversions.ToString(source.FirstPart)));
					string key = string.Format(StringTable.SetKeyFormat(), source.SecondPart.ToString(), source.ThirdPart.ToString(), source.FirstPart);
					if (creditors.Length == 0)
					{
						if (this._primarySets.ContainsKey(key))
						{
							pendingSet = (CreditorRegistryDataSet)this._primarySets[key];
							creditor = pendingSet.Creditors[0];
						}
						else
						{
							errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferCreditorNotFoundFormat(), source.FirstPart)));
						}
					}
					else
					{
						creditor = (CreditorRow)creditors[0];
					}
				}
				CreditorRegistryRow claim = null;
				if (errors.Length == 0)
				{
					// The target claim is looked up among stored claims. Failing that, it is
					// searched for by Amount in the pending creditor set, which exists only when
					// the creditor came from this run.
					AmountQueries.FillFiltered(this._procedureId, checked((byte)target.SecondPart), checked((byte)target.ThirdPart), lookup, false, null);
					DataRow[] claims = lookup.RegistryRows.Select(string.Concat(StringTable.ClaimCodeFilter(), Conversions.ToString(target.FirstPart)));
					if (claims.Length == 0)
					{
						bool missing = true;
						if (pendingSet != null && pendingSet.RegistryRows.Count > 0)
						{
							// The lambda captures target, so it compares each pending claim's
							// Amount with the code parsed from the target cell.
							claim = pendingSet.RegistryRows.FirstOrDefault((CreditorRegistryRow r) => r.Amount == target.FirstPart);
							missing = (claim == null);
						}
						if (missing)
						{
							errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferClaimNotFoundFormat(), target.FirstPart)));
						}
					}
					else
					{
						claim = (CreditorRegistryRow)claims[0];
					}
				}
				if (errors.Length == 0)
				{
					if (Operators.CompareString(record.Timestamp, string.Empty, false) == 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferDateMissing(), new object[0])));
					}
					if (!ConversionHelper.IsCurrency(record.Tag))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferAmountInvalid(), Environment.NewLine));
					}
					if (Operators.CompareString(record.Category, string.Empty, false) == 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferCategoryMissing(), Environment.NewLine));
					}
					int transferCode = 0;
					if (CommonHelpers.IsInteger(record.Reference))
					{
						transferCode = ConversionHelper.ParseInt(record.Reference);
					}
					if (transferCode <= 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferCodeInvalid(), Environment.NewLine));
					}
					if (CommonHelpers.ExtractFirstInteger(record.Source) <= 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferNumberInvalid(), Environment.NewLine));
					}
				}
				if (errors.Length == 0)
				{
					CreditorRegistryDataSet transferSet = new CreditorRegistryDataSet();
					CreditorRegistryRow transfer = AmountQueries.CreateNewItem(transferSet);
					transfer.IsActive = true;
					RecordHelper.SetRowValue(transfer, StringTable.LocalText700(), AddressSplitter.Clean(record.Timestamp), RecordHelper.ValueKind.Date);
					transfer.CreditorId = creditor.Id;
					transfer.ReferenceId3 = claim.Identifier;
					// An invalid priority is replaced by StringTable.DefaultPriority before the
					// decimal conversion, so ToDecimal sees either a valid currency value or that
					// default.
					if (!ConversionHelper.IsCurrency(record.Priority))
					{
						record.Priority = StringTable.DefaultPriority();
					}
					RecordHelper.SetRowValue(transfer, StringTable.PriorityColumn(), Conversions.ToString(Conversions.ToDecimal(record.Priority)), RecordHelper.ValueKind.Decimal);
					RecordHelper.SetRowValue(transfer, StringTable.RatingColumn(), record.Rating, RecordHelper.ValueKind.Text);
					RecordHelper.SetRowValue(transfer, StringTable.NumberColumn(), Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), RecordHelper.ValueKind.Integer);
					RecordHelper.SetRowValue(transfer, StringTable.CodeColumn(), record.Reference, RecordHelper.ValueKind.Integer);
					RecordHelper.SetRowValue(transfer, StringTable.LocalText699(), record.Tag, RecordHelper.ValueKind.Decimal);
					RecordHelper.SetRowValue(transfer, StringTable.RegionColumn(), record.Category, RecordHelper.ValueKind.Text);
					RecordHelper.SetRowValue(transfer, StringTable.LabelColumn(), record.Label, RecordHelper.ValueKind.Text);
					long labelNumber = AddressSplitter.ToLong(record.Label);
					string uniqueKey = string.Concat(labelNumber.ToString(), StringTable.KeySeparator(), record.Reference);
					string numberKey = string.Concat(Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), StringTable.KeySeparator(), record.Reference);
					// Adds the transfer row to its own dataset. A repeated number key is reported
					// but the earlier transfer is kept, because removePrevious is false.
					this.ReplaceDuplicate(seenRows, uniqueKey, numberKey, rowNumber, transferSet, transfer, record, false);
					string secondaryKey = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Reference);
					// The first dataset registered for a transfer code is kept, and later rows
					// with the same code do not replace it.
					if (!this._secondarySets.ContainsKey(secondaryKey))
					{
						this._secondarySets.Add(secondaryKey, transferSet);
					}
					this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferAddedFormat(), record.Reference)));
				}
				if (errors.Length != 0)
				{
					this._report.AppendLine(errors.ToString());
				}
				this._report.AppendLine(StringTable.Blank());
				index = checked(index + 1);
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Shared duplicate handling for claims and transfers. seenRows stores rows under their
		/// unique key and is probed with the number key, so a row is a duplicate when its number
		/// and code equal an earlier row's label number and code. The earlier row is reported,
		/// removed from the dataset only when removePrevious is true, and forgotten. The new row is
		/// always added to RegistryRows here, so callers do not add it themselves.
		/// </summary>
		private void ReplaceDuplicate(Hashtable seenRows, string uniqueKey, string numberKey, int rowNumber, CreditorRegistryDataSet dataSet, DataRow row, MetadataRecord record, bool removePrevious)
		{
			if (seenRows.ContainsKey(numberKey))
			{
				CreditorRegistryRow previous = (CreditorRegistryRow)seenRows[numberKey];
				this._report.AppendLine(string.Concat(new string[]
				{
					RecordValidator.FormatIndex(rowNumber),
					StringTable.DuplicateRowPrefix(),
					record.Notes,
					StringTable.DuplicateRowMiddle(),
					Conversions.ToString(previous.Count),
					StringTable.DuplicateRowNumberMiddle(),
					record.Source,
					StringTable.DuplicateRowSuffix()
				}));
				if (removePrevious && dataSet.RegistryRows.Count > 0)
				{
					dataSet.RegistryRows.RemoveRegistryRow(previous);
				}
				seenRows.Remove(numberKey);
			}
			dataSet.RegistryRows.Rows.Add(row);
			// The first row registered under a unique key keeps it. A key equal to LocalText511 is
			// never registered.
			if (!seenRows.ContainsKey(uniqueKey) && Operators.CompareString(uniqueKey, StringTable.LocalText511(), false) != 0)
			{
				seenRows.Add(uniqueKey, row);
			}
		}

		/// <summary>
		/// Account variant. A duplicate's earlier account is always removed from Accounts. The new
		/// row is not added here; ImportAccounts adds it afterwards.
		/// </summary>
		private void ReplaceDuplicate(Hashtable seenRows, string uniqueKey, string numberKey, int rowNumber, CreditorRegistryDataSet dataSet, CreditorAccountRow row, MetadataRecord record)
		{
			if (seenRows.ContainsKey(numberKey))
			{
				CreditorAccountRow previous = (CreditorAccountRow)seenRows[numberKey];
				this._report.AppendLine(string.Concat(new string[]
				{
					string.Format(RecordValidator.FormatIndex(rowNumber), new object[0]),
					StringTable.DuplicateEntryPrefix(),
					Conversions.ToString(previous.Number),
					StringTable.DuplicateRowNumberMiddle(),
					record.Source,
					StringTable.DuplicateRowSuffix()
				}));
				seenRows.Remove(numberKey);
				dataSet.Accounts.RemoveAccountRow(previous);
			}
			if (!seenRows.ContainsKey(uniqueKey))
			{
				seenRows.Add(uniqueKey, row);
			}
		}

		/// <summary>
		/// Ledger entry variant. A duplicate's earlier entry is removed from Creditors2 of the
		/// given dataset. The caller adds the new entry afterwards.
		/// </summary>
		private void ReplaceDuplicate(Hashtable seenRows, string uniqueKey, string numberKey, int rowNumber, CreditorRegistryDataSet dataSet, CreditorRow2 row, MetadataRecord record)
		{
			if (seenRows.ContainsKey(numberKey))
			{
				CreditorRow2 previous = (CreditorRow2)seenRows[numberKey];
				this._report.AppendLine(string.Concat(new string[]
				{
					string.Format(RecordValidator.FormatIndex(rowNumber), new object[0]),
					StringTable.DuplicateEntryPrefix(),
					Conversions.ToString(previous.Number),
					StringTable.DuplicateRowNumberMiddle(),
					record.Source,
					StringTable.DuplicateRowSuffix()
				}));
				seenRows.Remove(numberKey);
				dataSet.Creditors2.RemoveCreditorRow2(previous);
			}
			if (!seenRows.ContainsKey(uniqueKey))
			{
				seenRows.Add(uniqueKey, row);
			}
		}

		/// <summary>
		/// Imports accounts, which exist only for form 1 of sections 3, 10, 43 and 44. Each row
		/// must name a known creditor, a claim code registered in _secondarySets that resolves to a
		/// claim, a date, an owner, a currency amount and a positive account number. All errors of
		/// a row are reported together; a valid row adds an account to the creditor's dataset.
		/// </summary>
		private void ImportAccounts(EntrySlots slots)
		{
			this._report.AppendLine(string.Concat(StringTable.AccountsHeader(), slots.ThirdChunk.Name));
			int index = 0;
			Hashtable seenRows = new Hashtable();
			foreach (ArrayList row in slots.ThirdChunk.Children)
			{
				int rowNumber = checked(index + slots.ThirdChunk.FirstIndex);
				MetadataRecord record = new MetadataRecord(slots.ThirdChunk, row);
				record.FillFields();
				StringBuilder errors = new StringBuilder();
				string key = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Version);
				CreditorRegistryDataSet creditorSet = (CreditorRegistryDataSet)this._primarySets[key];
				if (creditorSet == null)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountCreditorMissing(), Environment.NewLine));
				}
				string claimKey = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Notes);
				CreditorRegistryDataSet claimSet = (CreditorRegistryDataSet)this._secondarySets[claimKey];
				if (claimSet == null)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountClaimMissing(), Environment.NewLine));
				}
				CreditorRegistryRow claim = null;
				if (claimSet != null)
				{
					// Compares each claim's Amount with the first integer of the code cell. The
					// loop does not break, so the last match wins.
					foreach (CreditorRegistryRow candidate in claimSet.RegistryRows.Rows)
					{
						if (candidate.Amount == CommonHelpers.ExtractFirstInteger(record.Notes))
						{
							claim = candidate;
						}
					}
					// The claim check applies only when a claim set exists; a missing set was
					// reported just above.
					if (claim == null)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimCodeInvalid(), Environment.NewLine));
					}
				}
				if (Operators.CompareString(record.Timestamp, string.Empty, false) == 0)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountDateMissing(), Environment.NewLine));
				}
				if (Operators.CompareString(record.Owner, string.Empty, false) == 0)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountOwnerMissing(), Environment.NewLine));
				}
				if (!ConversionHelper.IsCurrency(record.Language))
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountAmountInvalid(), Environment.NewLine));
				}
				if (CommonHelpers.ExtractFirstInteger(record.Source) <= 0)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountNumberInvalid(), Environment.NewLine));
				}
				if (Operators.CompareString(errors.ToString(), string.Empty, false) != 0)
				{
					this._report.AppendLine(errors.ToString());
				}
				else
				{
					// Reached only without errors, so creditorSet is not null here.
					CreditorAccountRow account = DataGateway.CreateRecord(creditorSet);
					RecordHelper.SetRowValue(account, StringTable.NumberColumn(), Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), RecordHelper.ValueKind.Integer);
					RecordHelper.SetRowValue(account, StringTable.LocalText700(), record.Timestamp, RecordHelper.ValueKind.Date);
					RecordHelper.SetRowValue(account, StringTable.OwnerColumn(), record.Owner, RecordHelper.ValueKind.Text);
					RecordHelper.SetRowValue(account, StringTable.AccountAmountColumn(), record.Language, RecordHelper.ValueKind.Decimal);
					RecordHelper.SetRowValue(account, StringTable.LabelColumn(), record.Label, RecordHelper.ValueKind.Text);
					long labelNumber = AddressSplitter.ToLong(record.Label);
					string uniqueKey = string.Concat(new string[]
					{
						labelNumber.ToString(),
						StringTable.KeySeparator(),
						record.Version,
						StringTable.KeySeparator(),
						record.Notes
					});
					string numberKey = string.Concat(new string[]
					{
						record.Source,
						StringTable.KeySeparator(),
						record.Version,
						StringTable.KeySeparator(),
						record.Notes
					});
					this.ReplaceDuplicate(seenRows, uniqueKey, numberKey, checked(index + slots.SecondChunk.FirstIndex), creditorSet, account, record);
					creditorSet.Accounts.AddAccountRow(account);
					this._report.AppendLine(string.Concat(string.Format(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.AccountAddedFormat()), record.Notes, record.Version), Environment.NewLine));
				}
				this._report.AppendLine(StringTable.Blank());
				index = checked(index + 1);
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Adds ledger entries to the dataset that holds the claim whose code is in record.Notes.
		/// When no set exists for the code, claim stays null and the row produces only a blank
		/// report line. When the entry carries a start date, the claim's start and end dates are
		/// updated, whether or not the entry itself passed validation.
		/// </summary>
		private void ImportEntries(EntrySlots slots)
		{
			this._report.AppendLine(string.Concat(StringTable.EntriesHeader(), slots.Header.Name));
			int index = 0;
			Hashtable seenRows = new Hashtable();
			foreach (ArrayList row in slots.Header.Children)
			{
				int rowNumber = checked(index + slots.Header.FirstIndex);
				MetadataRecord record = new MetadataRecord(slots.Header, row);
				record.FillFields();
				StringBuilder errors = new StringBuilder();
				string key = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Notes);
				CreditorRegistryDataSet claimSet = (CreditorRegistryDataSet)this._secondarySets[key];
				CreditorRegistryRow claim = null;
				if (claimSet != null)
				{
					List<CreditorRegistryRow> matches = claimSet.RegistryRows.Where((CreditorRegistryRow r) => r.Amount == CommonHelpers.ExtractFirstInteger(record.Notes)).ToList<CreditorRegistryRow>();
					// Among several claims with the same code, the first one without a grade or
					// with an empty City2 value is preferred. Otherwise the first match is used.
					if (matches.Count > 1)
					{
						CreditorRegistryRow unnamed = matches.FirstOrDefault((CreditorRegistryRow r) => r.IsGradeNull() || string.IsNullOrEmpty(r.City2));
						if (unnamed == null)
						{
							claim = matches.First<CreditorRegistryRow>();
						}
						else
						{
							claim = unnamed;
						}
					}
					else if (matches.Count == 1)
					{
						claim = matches.First<CreditorRegistryRow>();
					}
					if (claim == null)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimCodeInvalid(), Environment.NewLine));
					}
				}
				if (claim != null)
				{
					if (!ConversionHelper.IsCurrency(record.Language))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryAmountInvalid(), Environment.NewLine));
					}
					if (Operators.CompareString(record.Keyword, string.Empty, false) == 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryDateMissing(), Environment.NewLine));
					}
					if (Operators.CompareString(record.Timestamp, string.Empty, false) == 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryTimestampMissing(), Environment.NewLine));
					}
					if (CommonHelpers.ExtractFirstInteger(record.Source) <= 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryNumberInvalid(), Environment.NewLine));
					}
					if (errors.Length == 0)
					{
						// The entry is created in the claim's dataset and linked back through the
						// claim identifier set in LocalText696.
						CreditorRow2 entry = LedgerRepository.CreateEntry(claimSet);
						RecordHelper.SetRowValue(entry, StringTable.NumberColumn(), Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), RecordHelper.ValueKind.Integer);
						RecordHelper.SetRowValue(entry, StringTable.EntryAmountColumn(), record.Language, RecordHelper.ValueKind.Decimal);
						RecordHelper.SetRowValue(entry, StringTable.EntryDateColumn(), record.Keyword, RecordHelper.ValueKind.Date);
						RecordHelper.SetRowValue(entry, StringTable.LocalText700(), record.Timestamp, RecordHelper.ValueKind.Date);
						RecordHelper.SetRowValue(entry, StringTable.EntryCategoryColumn(), record.Category, RecordHelper.ValueKind.Text);
						RecordHelper.SetRowValue(entry, StringTable.LabelColumn(), record.Label, RecordHelper.ValueKind.Text);
						RecordHelper.SetRowValue(entry, StringTable.LocalText696(), CommonHelpers.GuidToText(claim.Identifier), RecordHelper.ValueKind.Identifier);
						long labelNumber = AddressSplitter.ToLong(record.Label);
						string uniqueKey = string.Concat(new string[]
						{
							labelNumber.ToString(),
							StringTable.KeySeparator(),
							record.Version,
							StringTable.KeySeparator(),
							record.Notes
						});
						string numberKey = string.Concat(new string[]
						{
							record.Source,
							StringTable.KeySeparator(),
							record.Version,
							StringTable.KeySeparator(),
							record.Notes
						});
						this.ReplaceDuplicate(seenRows, uniqueKey, numberKey, checked(index + slots.SecondChunk.FirstIndex), claimSet, entry, record);
						claimSet.Creditors2.AddCreditorRow2(entry);
						this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.EntryAddedFormat(), record.Notes, record.Language)));
					}
					// Runs outside the error check, so the claim dates are updated even when the
					// entry row was rejected.
					if (Operators.CompareString(record.StartDate, string.Empty, false) != 0)
					{
						RecordHelper.SetRowValue(claim, StringTable.StartDateColumn(), record.StartDate, RecordHelper.ValueKind.Date);
						RecordHelper.SetRowValue(claim, StringTable.EndDateColumn(), record.EndDate, RecordHelper.ValueKind.Text);
						this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.ClaimDatesUpdatedFormat(), record.Notes)));
					}
				}
				if (errors.Length != 0)
				{
					this._report.AppendLine(errors.ToString());
				}
				index = checked(index + 1);
				this._report.AppendLine(StringTable.Blank());
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Entries for transfers. The claim is found through the transfer set registered in
		/// _secondarySets under the code. Unlike ImportEntries, a missing claim is always an error,
		/// and the date cells must pass IsValidDate rather than just be non-empty. If a set exists
		/// but has no matching claim, both ClaimCodeInvalid and EntryClaimMissing are reported.
		/// </summary>
		private void ImportEntriesForTransfers(EntrySlots slots)
		{
			this._report.AppendLine(string.Concat(StringTable.TransferEntriesHeader(), slots.Header.Name));
			int index = 0;
			Hashtable seenRows = new Hashtable();
			foreach (ArrayList row in slots.Header.Children)
			{
				int rowNumber = checked(index + slots.Header.FirstIndex);
				MetadataRecord record = new MetadataRecord(slots.Header, row);
				record.FillFields();
				StringBuilder errors = new StringBuilder();
				string key = string.Format(StringTable.SetKeyFormat(), this._sectionType.ToString(), this._formType.ToString(), record.Notes);
				CreditorRegistryDataSet claimSet = (CreditorRegistryDataSet)this._secondarySets[key];
				CreditorRegistryRow claim = null;
				if (claimSet != null)
				{
					// Same last-match-wins scan over Amount as in ImportAccounts.
					foreach (CreditorRegistryRow candidate in claimSet.RegistryRows.Rows)
					{
						if (candidate.Amount == CommonHelpers.ExtractFirstInteger(record.Notes))
						{
							claim = candidate;
						}
					}
					if (claim == null)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.ClaimCodeInvalid(), Environment.NewLine));
					}
				}
				if (claim == null)
				{
					errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryClaimMissing(), Environment.NewLine));
				}
				if (errors.Length == 0)
				{
					if (!ConversionHelper.IsValidDate(record.Timestamp))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryTimestampInvalid(), Environment.NewLine));
					}
					if (!ConversionHelper.IsCurrency(record.Language))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.TransferEntryAmountInvalid(), Environment.NewLine));
					}
					if (!ConversionHelper.IsValidDate(record.Keyword))
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryDateInvalid(), Environment.NewLine));
					}
					if (CommonHelpers.ExtractFirstInteger(record.Source) <= 0)
					{
						errors.Append(string.Concat(RecordValidator.FormatIndex(rowNumber), StringTable.EntryNumberInvalid(), Environment.NewLine));
					}
				}
				if (errors.Length == 0)
				{
					// No errors implies that a claim was found, so claimSet is not null here.
					CreditorRow2 entry = LedgerRepository.CreateEntry(claimSet);
					RecordHelper.SetRowValue(entry, StringTable.NumberColumn(), Conversions.ToString(CommonHelpers.ExtractFirstInteger(record.Source)), RecordHelper.ValueKind.Integer);
					RecordHelper.SetRowValue(entry, StringTable.EntryAmountColumn(), record.Language, RecordHelper.ValueKind.Decimal);
					RecordHelper.SetRowValue(entry, StringTable.EntryDateColumn(), record.Keyword, RecordHelper.ValueKind.Date);
					RecordHelper.SetRowValue(entry, StringTable.LocalText700(), record.Timestamp, RecordHelper.ValueKind.Date);
					RecordHelper.SetRowValue(entry, StringTable.EntryCategoryColumn(), record.Category, RecordHelper.ValueKind.Text);
					RecordHelper.SetRowValue(entry, StringTable.LabelColumn(), record.Label, RecordHelper.ValueKind.Text);
					long labelNumber = AddressSplitter.ToLong(record.Label);
					string uniqueKey = string.Concat(new string[]
					{
						labelNumber.ToString(),
						StringTable.KeySeparator(),
						record.Version,
						StringTable.KeySeparator(),
						record.Notes
					});
					string numberKey = string.Concat(new string[]
					{
						record.Source,
						StringTable.KeySeparator(),
						record.Version,
						StringTable.KeySeparator(),
						record.Notes
					});
					this.ReplaceDuplicate(seenRows, uniqueKey, numberKey, checked(index + slots.SecondChunk.FirstIndex), claimSet, entry, record);
					claimSet.Creditors2.AddCreditorRow2(entry);
					this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferEntryAddedFormat(), record.Notes, record.Language)));
				}
				// The transfer's dates are updated only when a claim was found, the start date is
				// valid and the end date is non-empty, independent of the entry's own errors.
				if (claim != null && ConversionHelper.IsValidDate(record.StartDate) && Operators.CompareString(record.EndDate, string.Empty, false) != 0)
				{
					RecordHelper.SetRowValue(claim, StringTable.StartDateColumn(), record.StartDate, RecordHelper.ValueKind.Date);
					RecordHelper.SetRowValue(claim, StringTable.EndDateColumn(), record.EndDate, RecordHelper.ValueKind.Text);
					this._report.AppendLine(string.Concat(RecordValidator.FormatIndex(rowNumber), string.Format(StringTable.TransferClaimDatesUpdatedFormat(), record.Notes)));
				}
				if (errors.Length != 0)
				{
					this._report.AppendLine(errors.ToString());
				}
				index = checked(index + 1);
				this._report.AppendLine(StringTable.Blank());
			}
			this._report.AppendLine(StringTable.Blank());
		}

		/// <summary>
		/// Writes the collected data for step 2 of the progress display. Check-only runs stop after
		/// a notice, and controlled runs save only the contacts. Otherwise the existing claims of
		/// the procedure are synchronized, the datasets for the current form are saved one by one,
		/// and finally each linked claim pair is resolved. In all-forms mode the section and form
		/// fields hold whatever pair ParseSections set last, not the constructor's zeros.
		/// </summary>
		private bool SaveData()
		{
			this.Progress.SelectedIndex = 2;
			this.Progress.IsEnabled = false;
			this.Progress.Caption = StringTable.SavingCaption();
			this._report.AppendLine(StringTable.SavingHeader());
			this._report.AppendLine(StringTable.HeaderUnderline());
			this._report.AppendLine(StringTable.Blank());
			if (this._isZip)
			{
				this._report.AppendLine(StringTable.CheckOnlyNotice());
				return true;
			}
			if (this._inControlled)
			{
				this.Progress.Count = 1;
				this.Progress.Index = 1;
				this._report.AppendLine(StringTable.SavingContacts());
				AddressRepository.InsertAddresses(this._contacts, null);
				return true;
			}
			// Transfer forms save the transfer sets in _secondarySets; every other form saves the
			// creditor sets in _primarySets. The progress total is sized to match, plus one step
			// per linked pair.
			if ((this._sectionType == 3L || this._sectionType == 10L || this._sectionType == 43L || this._sectionType == 44L) & this._formType == 3L)
			{
				this.Progress.Count = checked(this._secondarySets.Values.Count + this._linkedIds.Count);
			}
			else
			{
				this.Progress.Count = checked(this._primarySets.Values.Count + this._linkedIds.Count);
				if (this._allForms)
				{
					this.Progress.Count = checked(this.Progress.Count + this._secondarySets.Keys.Count);
				}
			}
			this.Progress.Index = 1;
			// Loads the claims already stored for this procedure, section and form so they can be
			// synchronized before the new data is saved.
			CreditorRegistryDataSet existing = new CreditorRegistryDataSet();
			AmountQueries.FillFiltered(this._procedureId, checked((byte)this._sectionType), checked((byte)this._formType), existing, false, null);
			ArrayList existingClaims = new ArrayList();
			foreach (CreditorRegistryRow claim in existing.RegistryRows)
			{
				existingClaims.Add(claim);
			}
			ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(this._procedureId).Procedures[0];
			this._report.AppendLine(StringTable.SynchronizingClaims());
			// Synchronization is allowed when the feature flag is off, or when a link exists
			// between the current user and the procedure.
			bool allowed = !FeatureFlags.IsFeatureEnabled || LinkRepository.LinkExists(ChangeTracker.GetInstance().GetUserId(), procedure.IdentifierValue4);
			AmountQueries.SynchronizeDemandItems(existingClaims, allowed);
			this._report.AppendLine(StringTable.SavingClaims());
			if ((this._sectionType == 3L || this._sectionType == 10L || this._sectionType == 43L || this._sectionType == 44L) & this._formType == 3L)
			{
				foreach (CreditorRegistryDataSet dataSet in this._secondarySets.Values)
				{
					this.Progress.Index = checked(this.Progress.Index + 1);
					try
					{
						// Sets without claim or transfer rows are skipped, so a creditor dataset
						// with no claims is not saved.
						if (dataSet.RegistryRows.Count > 0)
						{
							AmountQueries.SaveDemand(dataSet, procedure, true);
						}
					}
					catch (Exception ex)
					{
						// A failed save is logged and the remaining sets continue. A set without a
						// creditor row is reported by the error message, since it has no code to name.
						Logger.Error(ex);
						if (dataSet.Creditors.Rows.Count > 0)
						{
							this._report.AppendLine(string.Format(StringTable.SaveFailedFormat(), dataSet.Creditors[0].ExternalCode));
						}
						else
						{
							this._report.AppendLine(ex.Message);
						}
					}
				}
			}
			else
			{
				// Creditor sets are saved with false as the third argument, while transfer sets
				// and the all-forms secondary sets use true.
				foreach (CreditorRegistryDataSet dataSet in this._primarySets.Values)
				{
					this.Progress.Index = checked(this.Progress.Index + 1);
					try
					{
						if (dataSet.RegistryRows.Count > 0)
						{
							AmountQueries.SaveDemand(dataSet, procedure, false);
						}
					}
					catch (Exception ex)
					{
						// Only failures for sets that have a creditor row are reported and logged;
						// the loop then continues with the next set.
						if (dataSet.Creditors.Rows.Count > 0)
						{
							this._report.AppendLine(string.Format(StringTable.SaveFailedFormat(), dataSet.Creditors[0].ExternalCode));
							Logger.Error(ex);
						}
					}
				}
				if (this._allForms)
				{
					// In all-forms mode, secondary sets whose key contains AllFormsKeyMarker are
					// saved as well, alongside the creditor sets.
					string marker = StringTable.AllFormsKeyMarker();
					foreach (object keyObject in this._secondarySets.Keys)
					{
						string key = Conversions.ToString(keyObject);
						this.Progress.Index = checked(this.Progress.Index + 1);
						if (key.Contains(marker))
						{
							CreditorRegistryDataSet dataSet = (CreditorRegistryDataSet)this._secondarySets[key];
							try
							{
								if (dataSet.RegistryRows.Count > 0)
								{
									AmountQueries.SaveDemand(dataSet, procedure, true);
								}
							}
							catch (Exception ex)
							{
								if (dataSet.Creditors.Rows.Count > 0)
								{
									this._report.AppendLine(string.Format(StringTable.SaveFailedFormat(), dataSet.Creditors[0].ExternalCode));
									Logger.Error(ex);
								}
							}
						}
					}
				}
			}
			// Each pair holds an earlier claim and a later claim that references it, both already
			// saved. If both loaded items have the same status code and priority, their positions
			// are swapped. Otherwise the earlier item is marked inactive.
			foreach (KeyValuePair<Guid, Guid> link in this._linkedIds)
			{
				this.Progress.Index = checked(this.Progress.Index + 1);
				Guid sourceId = link.Key;
				Guid targetId = link.Value;
				CreditorRegistryRow first = AmountQueries.LoadFirst(sourceId, null);
				CreditorRegistryRow second = AmountQueries.LoadFirst(targetId, null);
				if (first.StatusCode == second.StatusCode && first.Priority == second.Priority)
				{
					AmountQueries.SwapItemPositions(sourceId, targetId, null);
				}
				else
				{
					AmountQueries.MarkDemandInactive(sourceId, null);
				}
			}
			return true;
		}
	}
}
