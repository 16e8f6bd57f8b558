/*
 * Imports creditor and manager records from two named ranges of a COM-based spreadsheet source
 * into the address repository, behind a modal progress dialog. ImportFromForm connects, hands
 * RunImport to the base WorkThread and shows the dialog. RunImport walks the creditor range and
 * then the manager range. It validates each non-bold row, inserts the valid ones, and collects
 * per-row lines into an imported log and an error log. The counters and both StringBuilders are
 * shared by the import methods and reset at the start of each run. At the end the results and a
 * completed or failed line go to the log file whose path Summary returns, and the COM source is
 * released on a separate thread.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using log4net;
using AmaCore;
using App.Commit;
using App.Core2;
using App.Csv;
using App.Data4;
using App.Processing;
using App.Resources;
using Contracts;
using CreditorRegistry;
using DataAccess;

namespace App.Controls2
{
	/// <summary>
	/// Extends ReportWorker, whose Progress object carries both the status messages and the final
	/// result that ImportFromForm turns into its return value.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DataImporter : ReportWorker
	{

		/// <summary>
		/// Created by Connect, then disposed and cleared by ReleaseConnection, which
		/// GetProcessedCount runs.
		/// </summary>
		private IRangeSource source;
		private ILog log;
		/// <summary>
		/// Collects the human-readable import report; every outcome, including a failed connection,
		/// is appended here rather than shown directly.
		/// </summary>
		private LogFileWriter logWriter;
		private string statusText;
		/// <summary>
		/// Per-row report lines; a missing-tax-number warning goes to importedLog even though it is
		/// not an error.
		/// </summary>
		private StringBuilder importedLog;
		private StringBuilder errorLog;
		/// <summary>
		/// totalCount counts every non-bold row of both ranges; each row that finishes processing
		/// adds one to exactly one of errorCount or importedCount.
		/// </summary>
		private int totalCount;
		private int errorCount;
		private int importedCount;

		/// <summary>
		/// Returns the log file path rather than the report text, so callers read the report from
		/// that file.
		/// </summary>
		public string Summary
		{
			get
			{
				return this.logWriter.GetLogFilePath();
			}
		}

		public DataImporter()
		{
			this.log = LogManager.GetLogger(typeof(DataImporter));
			this.logWriter = new LogFileWriter();
			this.importedLog = new StringBuilder();
			this.errorLog = new StringBuilder();
			this.totalCount = 0;
			this.errorCount = 0;
			this.importedCount = 0;
		}

		/// <summary>
		/// Creates the COM source and asks it to become invisible. A false answer counts as a
		/// failed connection: it is logged, written to the log file with the failed marker, and the
		/// source is disposed before false is returned.
		/// </summary>
		private bool Connect()
		{
			this.source = new ComApplication();
			bool result;
			if (!this.source.Visible(false))
			{
				this.log.Info(StringTable.ConnectionErrorText());
				this.logWriter.AppendLine(StringTable.ConnectionErrorText());
				this.source.Dispose();
				this.logWriter.AppendLine(StringTable.EmptyText());
				this.logWriter.AppendLine(StringTable.FailedText());
				result = false;
				return result;
			}
			else
			{
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Runs ReleaseConnection on a new thread, and Join blocks the caller until it finishes, so
		/// the source is disposed before this method returns; nothing happens when no source was
		/// created.
		/// </summary>
		public void GetProcessedCount()
		{
			if (this.source != null)
			{
				Thread thread = new Thread(new ThreadStart(this.ReleaseConnection));
				thread.Start();
				thread.Join();
			}
		}

		/// <summary>
		/// A failing Dispose is only logged, so release never throws into ImportFromForm's finally
		/// block; in that case source keeps its reference, because the null assignment comes after
		/// Dispose.
		/// </summary>
		private void ReleaseConnection()
		{
			try
			{
				this.source.Dispose();
				this.source = null;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				this.log.Error(error.Message, error);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Runs the whole import modally over owner and returns true only when the progress result
		/// is Level4, which RunImport sets after both ranges finish without an exception. A failed
		/// Connect returns false directly, and the finally block releases the source in every case.
		/// </summary>
		public bool ImportFromForm(Form owner)
		{
			bool result;
			try
			{
				this.logWriter.AppendLine(StringTable.ImportTitleText());
				this.logWriter.AppendLine(StringTable.EmptyText());
				if (!this.Connect())
				{
					result = false;
					return result;
				}
				// Repaints the owner before the modal dialog opens.
				owner.Update();
				ProgressDialog dialog = new ProgressDialog(StringTable.ProgressTitleText(), this);
				// The thread is assigned to the base class here but is not started in this method.
				WorkThread = new Thread(new ThreadStart(this.RunImport));
				base.ReadLastSequence();
				dialog.ShowDialog(owner);
			}
			catch (Exception ex)
			{
				// Exceptions from setup or from the dialog are logged and written into the report;
				// the return value is then still taken from the progress result.
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				this.log.Error(error.Message, error);
				this.logWriter.AppendLine(error.Message);
				ProjectData.ClearProjectError();
			}
			finally
			{
				this.GetProcessedCount();
			}
			// Example: if RunImport caught an exception and called Fail, any result other than
			// Level4 yields false.
			result = this.Progress.GetResult() == Priority.Level4;
			return result;
		}

		/// <summary>
		/// Each non-bold creditor row is counted and checked in order for a missing name, a missing
		/// number, an existing contact with the same name and an existing number. The later checks
		/// use &amp; and not &amp;&amp;, so their lookups still run when valid is already false.
		/// Only the first failure is reported, because each branch requires valid. Each valid row
		/// becomes one new contact, inserted in its own collection.
		/// </summary>
		private void ImportCreditors()
		{
			ITextSettings creditors = this.source.Range(StringTable.CreditorsSourceName());
			creditors.Enable(false);
			// Rows are processed while Enable2(true) returns true; bold rows are skipped without
			// being counted.
			while (creditors.Enable2(true))
			{
				if (!creditors.IsBold())
				{
					checked
					{
						this.totalCount++;
					}
					// Tag supplies the creditor name and Text its number; the other three fields
					// come from named columns and are trimmed.
					string name = creditors.Tag();
					string number = creditors.Text();
					string address = Conversions.ToString(creditors.Label(StringTable.AddressColumnName())).Trim();
					string office = Conversions.ToString(creditors.Label(StringTable.OfficeColumnName())).Trim();
					string taxNumber = Conversions.ToString(creditors.Label(StringTable.TaxNumberColumnName())).Trim();
					bool valid = true;
					if (Operators.CompareString(name, StringTable.EmptyText(), false) == 0)
					{
						this.Progress.SetStatus(StringTable.MissingNameText());
						this.errorLog.Append(StringTable.MissingNameText()).Append(StringTable.CachedString745());
						checked
						{
							this.errorCount++;
						}
						valid = false;
					}
					if (valid & Operators.CompareString(number, StringTable.EmptyText(), false) == 0)
					{
						this.Progress.SetStatus(StringTable.MissingNumberPrefixText() + name + StringTable.MissingNumberSuffixText());
						this.errorLog.Append(StringTable.MissingNumberPrefixText() + name + StringTable.MissingNumberSuffixText()).Append(StringTable.CachedString745());
						checked
						{
							this.errorCount++;
						}
						valid = false;
					}
					if (valid & AddressRepository.FindByOwnerText(name, default(Guid), null).Contacts.Count > 0)
					{
						this.Progress.SetStatus(StringTable.CreditorPrefixText() + name + StringTable.AlreadyExistsSuffixText());
						this.errorLog.Append(StringTable.CreditorPrefixText() + name + StringTable.AlreadyExistsSuffixText()).Append(StringTable.CachedString745());
						checked
						{
							this.errorCount++;
						}
						valid = false;
					}
					if (valid & AddressRepository.HasAddress(number, default(Guid)))
					{
						this.Progress.SetStatus(StringTable.CreditorPrefixText() + name + StringTable.NumberInfixText() + number + StringTable.AlreadyExistsSuffixText());
						this.errorLog.Append(StringTable.CreditorPrefixText() + name + StringTable.NumberInfixText() + number + StringTable.AlreadyExistsSuffixText()).Append(StringTable.CachedString745());
						checked
						{
							this.errorCount++;
						}
						valid = false;
					}
					if (valid)
					{
						BankContactCollection contacts = new BankContactCollection();
						BankContactCollection.ContactRow contact = AddressRepository.NewAddressRow(contacts);
						// The raw address is split into four parts; unlike in ImportManagers, an
						// empty fourth part is stored as returned, not replaced with null.
						contact.AddressPart1 = AddressSplitter.GetPart1(address);
						contact.AddressPart4 = AddressSplitter.GetPart4(address);
						contact.AddressPart2 = AddressSplitter.GetPart2(address);
						contact.AddressPart3 = AddressSplitter.GetPart3(address);
						// When the office matches the suffix pattern, the named group goes to
						// OfficeSuffix and the matched text is removed before the office is
						// stored; an office left blank is not assigned.
						Regex officePattern = new Regex(StringTable.OfficeSuffixPattern());
						if (officePattern.Match(office).Success)
						{
							contact.OfficeSuffix = officePattern.Match(office).Groups[StringTable.OfficeSuffixGroupName()].Value;
							office = officePattern.Replace(office, StringTable.EmptyText()).Trim();
						}
						contact.KindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Default);
						if (Operators.CompareString(office.Trim(), string.Empty, false) != 0)
						{
							contact.Office = office.Trim();
						}
						// Stored mapping: name to Name, number to FirstName, tax number to
						// MiddleName, with the kind fixed to the Default creditor group.
						contact.Name = name;
						if (Operators.CompareString(taxNumber.Trim(), string.Empty, false) != 0)
						{
							contact.MiddleName = taxNumber.Trim();
						}
						contact.FirstName = number;
						// A failed insert is counted as an error for this row only, and the loop
						// goes on with the next row.
						try
						{
							contacts.Contacts.Add(contact);
							AddressRepository.InsertAddresses(contacts, null);
							this.Progress.SetStatus(StringTable.CreditorPrefixText() + name);
							this.importedLog.Append(StringTable.CreditorPrefixText() + name + StringTable.ImportedSuffixText()).Append(StringTable.CachedString745());
							checked
							{
								this.importedCount++;
							}
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							Exception error = ex;
							this.log.Error(StringTable.CreditorSaveErrorText(), error);
							this.Progress.SetStatus(StringTable.CreditorPrefixText() + name);
							this.errorLog.Append(StringTable.CreditorPrefixText() + name + StringTable.SaveErrorSuffixText()).Append(StringTable.CachedString745());
							checked
							{
								this.errorCount++;
							}
							ProjectData.ClearProjectError();
						}
					}
				}
			}
		}

		/// <summary>
		/// Uses the same row loop as ImportCreditors but derives more. The address falls back to
		/// the legal address, the tax codes are split into a number and a suffix, and the kind
		/// comes from the association cell or a marker in the name. Person names are normalised and
		/// split into Name, FirstName and MiddleName, and a missing tax number is only a warning
		/// written to the imported log.
		/// </summary>
		private void ImportManagers()
		{
			ITextSettings managers = this.source.Range(StringTable.ManagersSourceName());
			this.source.Range(StringTable.PositionsSourceName());
			managers.Enable(false);
			while (managers.Enable2(true))
			{
				if (!managers.IsBold())
				{
					checked
					{
						this.totalCount++;
					}
					string name = Conversions.ToString(managers.Label(StringTable.ManagerNameColumnName())).Trim();
					string legalAddress = Conversions.ToString(managers.Label(StringTable.LegalAddressColumnName())).Trim();
					string address = Conversions.ToString(managers.Label(StringTable.ActualAddressColumnName())).Trim();
					string office = Conversions.ToString(managers.Label(StringTable.OfficeColumnName())).Trim();
					// The organization and association cells are wrapped in separate COM helpers,
					// which are disposed at the end of each row.
					ITextSettings organization = new ObjectHandle(this.source);
					((IValueConverter2)organization).Convert(RuntimeHelpers.GetObjectValue(managers.Label(StringTable.OrganizationColumnName())));
					IFieldSet association = new ObjectWrapper(this.source);
					((IValueConverter2)association).Convert(RuntimeHelpers.GetObjectValue(managers.Label(StringTable.AssociationColumnName())));
					// An empty actual address is replaced by the legal address.
					if (Operators.CompareString(address, StringTable.EmptyText(), false) == 0)
					{
						address = legalAddress;
					}
					string codes = Conversions.ToString(managers.Label(StringTable.TaxCodesColumnName())).Trim();
					string taxNumber = string.Empty;
					string taxSuffix = string.Empty;
					// Each separator that splits the codes into exactly two parts overrides the
					// previous one, in the order backslash, slash, space. Example: "1234/56" gives
					// number 1234 and suffix 56. "12 34/56" is first split on the slash and then
					// again on the space, ending as 12 and 34/56.
					if (codes.Split(new char[] { '\\' }).Length == 2)
					{
						taxNumber = codes.Split(new char[] { '\\' })[0].Trim();
						taxSuffix = codes.Split(new char[] { '\\' })[1].Trim();
					}
					if (codes.Split(new char[] { '/' }).Length == 2)
					{
						taxNumber = codes.Split(new char[] { '/' })[0].Trim();
						taxSuffix = codes.Split(new char[] { '/' })[1].Trim();
					}
					if (codes.Split(new char[] { ' ' }).Length == 2)
					{
						taxNumber = codes.Split(new char[] { ' ' })[0].Trim();
						taxSuffix = codes.Split(new char[] { ' ' })[1].Trim();
					}
					// When no split produced a number, the whole trimmed codes string becomes the
					// number and the suffix stays empty.
					if (Operators.CompareString(taxNumber, string.Empty, false) == 0)
					{
						taxNumber = codes.Trim();
					}
					bool valid = true;
					if (Operators.CompareString(name, StringTable.EmptyText(), false) == 0)
					{
						this.Progress.SetStatus(StringTable.MissingManagerNameText());
						this.errorLog.Append(StringTable.MissingManagerNameText()).Append(StringTable.CachedString745());
						checked
						{
							this.errorCount++;
						}
						valid = false;
					}
					// Defaults to the Organization group. An association Average of exactly 1, or
					// a name matching the person marker pattern, selects Person2, and in the
					// second case the marker is stripped from the name.
					Guid kindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization);
					if (association.Average() == 1d)
					{
						kindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
					}
					Regex markerPattern = new Regex(StringTable.PersonMarkerPattern());
					if (markerPattern.Match(name).Success)
					{
						kindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
						name = markerPattern.Replace(name, StringTable.EmptyText());
					}
					if (kindId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
					{
						// Repeated separators are collapsed until none remain. Then only the first
						// three space-separated words are kept and rejoined with the separator,
						// and a blank third word is dropped. Example: four words keep only the
						// first three.
						for (; name.IndexOf(StringTable.RepeatedSeparatorText()) != -1; name = name.Replace(StringTable.RepeatedSeparatorText(), StringTable.SeparatorText()))
						{
						}
						string[] parts = name.Split(new char[] { ' ' });
						name = parts[0];
						if (parts.Length > 1)
						{
							name = string.Concat(name, StringTable.SeparatorText(), parts[1]);
						}
						if (parts.Length > 2 && Operators.CompareString(parts[2].Trim(), string.Empty, false) != 0)
						{
							name = string.Concat(name, StringTable.SeparatorText(), parts[2]);
						}
					}
					// The duplicate lookup sees the name after marker removal and word trimming.
					if (valid & AddressRepository.FindByOwnerText(name, default(Guid), null).Contacts.Count > 0)
					{
						this.Progress.SetStatus(StringTable.ManagerPrefixText() + name + StringTable.AlreadyExistsSuffixText());
						this.errorLog.Append(StringTable.ManagerPrefixText() + name + StringTable.AlreadyExistsSuffixText()).Append(StringTable.CachedString745());
						checked
						{
							this.errorCount++;
						}
						valid = false;
					}
					// The tax number checks run only for a non-empty number. An existing contact
					// found by LoadByEmail rejects the row. A number failing the check-digit test
					// is reported with the warning prefix but still counted as an error and not
					// imported.
					if (valid & Operators.CompareString(taxNumber, StringTable.EmptyText(), false) != 0)
					{
						if (AddressRepository.LoadByEmail(taxNumber, default(Guid)).Contacts.Count > 0)
						{
							this.Progress.SetStatus(StringTable.ManagerPrefixText() + name + StringTable.TaxNumberInfixText() + taxNumber + StringTable.AlreadyExistsSuffixText());
							this.errorLog.Append(StringTable.ManagerPrefixText() + name + StringTable.TaxNumberInfixText() + taxNumber + StringTable.AlreadyExistsSuffixText()).Append(StringTable.CachedString745());
							checked
							{
								this.errorCount++;
							}
							valid = false;
						}
						if (valid & !FormValidation.ControlValidator.IsCheckDigitsValid(taxNumber))
						{
							this.Progress.SetStatus(StringTable.ManagerWarningPrefixText() + name + StringTable.InvalidTaxNumberInfixText() + taxNumber + StringTable.InvalidTaxNumberSuffixText());
							this.errorLog.Append(StringTable.ManagerWarningPrefixText() + name + StringTable.InvalidTaxNumberInfixText() + taxNumber + StringTable.InvalidTaxNumberSuffixText()).Append(StringTable.CachedString745());
							checked
							{
								this.errorCount++;
							}
							valid = false;
						}
					}
					if (valid)
					{
						BankContactCollection contacts = new BankContactCollection();
						BankContactCollection.ContactRow contact = AddressRepository.NewAddressRow(contacts);
						contact.KindId = kindId;
						// The name is collapsed and split on spaces again; a blank Name or
						// FirstName part turns the row into an error here, after the duplicate
						// checks have already passed.
						if (kindId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
						{
							for (; name.IndexOf(StringTable.RepeatedSeparatorText()) != -1; name = name.Replace(StringTable.RepeatedSeparatorText(), StringTable.SeparatorText()))
							{
							}
							string[] nameParts = name.Split(new char[] { ' ' });
							contact.Name = nameParts[0];
							if (nameParts.Length > 1)
							{
								contact.FirstName = nameParts[1];
							}
							if (nameParts.Length > 2 && Operators.CompareString(nameParts[2].Trim(), string.Empty, false) != 0)
							{
								contact.MiddleName = nameParts[2];
							}
							if (Operators.CompareString(contact.Name.Trim(), string.Empty, false) == 0 | Operators.CompareString(contact.FirstName.Trim(), string.Empty, false) == 0)
							{
								this.Progress.SetStatus(StringTable.ManagerWarningPrefixText() + name + StringTable.NameSplitErrorSuffixText());
								this.errorLog.Append(StringTable.ManagerWarningPrefixText() + name + StringTable.NameSplitErrorSuffixText()).Append(StringTable.CachedString745());
								checked
								{
									this.errorCount++;
								}
								valid = false;
							}
						}
						else
						{
							contact.Name = name;
						}
						// A missing tax number does not block the import; the warning goes to the
						// imported log and is not counted.
						if (valid & Operators.CompareString(taxNumber, StringTable.EmptyText(), false) == 0)
						{
							this.Progress.SetStatus(StringTable.ManagerWarningPrefixText() + name + StringTable.MissingTaxNumberSuffixText());
							this.importedLog.Append(StringTable.ManagerWarningPrefixText() + name + StringTable.MissingTaxNumberSuffixText()).Append(StringTable.CachedString745());
						}
						contact.AddressPart1 = AddressSplitter.GetPart1(address);
						contact.AddressPart4 = AddressSplitter.GetPart4(address);
						// Managers store an empty fourth address part as null.
						if (Operators.CompareString(contact.AddressPart4, StringTable.EmptyText(), false) == 0)
						{
							contact.AddressPart4 = null;
						}
						contact.AddressPart2 = AddressSplitter.GetPart2(address);
						contact.AddressPart3 = AddressSplitter.GetPart3(address);
						Regex officePattern = new Regex(StringTable.OfficeSuffixPattern());
						if (officePattern.Match(office).Success)
						{
							contact.OfficeSuffix = officePattern.Match(office).Groups[StringTable.OfficeSuffixGroupName()].Value;
							office = officePattern.Replace(office, StringTable.EmptyText()).Trim();
						}
						// The parent value is copied only when the organization Ratio is exactly
						// 1. The office text, tax number and tag are also copied only when the
						// linked office record has a Ratio of exactly 1. The values are read
						// through late-bound property access.
						if (organization.Ratio() == 1d)
						{
							contact.LinkedValue = Conversions.ToString(NewLateBinding.LateGet(organization.Label(StringTable.ParentColumnName()), null, StringTable.ValuePropertyName(), new object[0], null, null, null));
							ITextSettings officeRecord = new ObjectHandle(this.source);
							((IValueConverter2)officeRecord).Convert(RuntimeHelpers.GetObjectValue(organization.Label(StringTable.OfficeLinkColumnName())));
							if (officeRecord.Ratio() == 1d)
							{
								contact.OfficeText = officeRecord.Text().Trim();
								contact.OfficeValue = Conversions.ToString(NewLateBinding.LateGet(officeRecord.Label(StringTable.TaxNumberColumnName()), null, StringTable.ValuePropertyName(), new object[0], null, null, null));
								contact.OfficeTag = officeRecord.Tag().Trim();
							}
						}
						// Number and suffix are always written, possibly as empty strings.
						contact.TaxNumber = taxNumber.Trim();
						contact.TaxSuffix = taxSuffix.Trim();
						if (Operators.CompareString(office.Trim(), string.Empty, false) != 0)
						{
							contact.Office = office.Trim();
						}
						// valid is checked again because the name split above can clear it.
						if (valid)
						{
							try
							{
								contacts.Contacts.Add(contact);
								AddressRepository.InsertAddresses(contacts, null);
								this.Progress.SetStatus(StringTable.ManagerPrefixText() + name);
								this.importedLog.Append(StringTable.ManagerPrefixText() + name + StringTable.ImportedSuffixText()).Append(StringTable.CachedString745());
								checked
								{
									this.importedCount++;
								}
							}
							catch (Exception ex)
							{
								ProjectData.SetProjectError(ex);
								Exception error = ex;
								this.log.Error(StringTable.ManagerSaveErrorText(), error);
								this.Progress.SetStatus(StringTable.ManagerPrefixText() + name);
								this.errorLog.Append(StringTable.ManagerPrefixText() + name + StringTable.SaveErrorSuffixText()).Append(StringTable.CachedString745());
								checked
								{
									this.errorCount++;
								}
								ProjectData.ClearProjectError();
							}
						}
					}
					((ComWrapperBase)organization).Dispose();
					((ComWrapperBase)association).Dispose();
				}
			}
		}

		/// <summary>
		/// Runs on the work thread. It resets the counters and both logs so a repeated run starts
		/// empty, imports creditors and then managers, and sets Level4 only if both finish. Any
		/// exception stops the remaining rows and goes to Fail, and the finally block writes the
		/// report in both cases.
		/// </summary>
		private void RunImport()
		{
			this.Progress.ShowCancel = true;
			this.Progress.ShowLog = true;
			// The range is set to 20 and the position to 0; the import loops in this class only
			// update the status text.
			this.Progress.SetMaximum(20);
			this.Progress.SetPosition(0);
			this.importedLog = new StringBuilder();
			this.errorLog = new StringBuilder();
			this.totalCount = 0;
			this.errorCount = 0;
			this.importedCount = 0;
			try
			{
				this.ImportCreditors();
				this.ImportManagers();
				this.Progress.SetResult(Priority.Level4);
				return;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				this.Fail(error);
				ProjectData.ClearProjectError();
				return;
			}
			finally
			{
				this.WriteResults(this.importedLog, this.importedCount, this.errorLog, this.errorCount);
				// A run in which neither range had a non-bold row gets an explicit
				// nothing-to-import line.
				if (this.totalCount == 0)
				{
					this.logWriter.AppendLine(StringTable.NothingToImportText());
				}
				this.logWriter.AppendLine(StringTable.EmptyText());
				// A Level1 result writes the message from the base GetProcessedCount and then the
				// failed marker; any other result is written as completed.
				if (this.Progress.GetResult() == Priority.Level1)
				{
					this.logWriter.AppendLine(base.GetProcessedCount().Message);
					this.logWriter.AppendLine(StringTable.FailedText());
				}
				else
				{
					this.logWriter.AppendLine(StringTable.CompletedText());
				}
			}
		}

		/// <summary>
		/// Writes the errors section before the imported section, each only when its builder has
		/// text: a blank line, a header, a blank line, the collected lines and a count line. The
		/// imported count can be lower than the number of lines, because missing-tax-number
		/// warnings add lines without adding to the count.
		/// </summary>
		private void WriteResults(StringBuilder imported, int importedTotal, StringBuilder errors, int errorTotal)
		{
			if (errors.Length > 0)
			{
				this.logWriter.AppendLine(StringTable.EmptyText());
				this.logWriter.AppendLine(StringTable.ErrorsHeaderText());
				this.logWriter.AppendLine(StringTable.EmptyText());
				this.logWriter.AppendLine(errors.ToString());
				this.logWriter.AppendLine(StringTable.ErrorCountPrefixText() + errorTotal.ToString());
			}
			if (imported.Length > 0)
			{
				this.logWriter.AppendLine(StringTable.EmptyText());
				this.logWriter.AppendLine(StringTable.ImportedHeaderText());
				this.logWriter.AppendLine(StringTable.EmptyText());
				this.logWriter.AppendLine(imported.ToString());
				this.logWriter.AppendLine(StringTable.ImportedCountPrefixText() + importedTotal.ToString());
			}
		}
	}
}
