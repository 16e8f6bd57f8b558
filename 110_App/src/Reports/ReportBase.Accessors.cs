/*
 * Builds the shared state and data accessors behind every report. It also classifies report types
 * by numeric code. The constructor looks up the report type's page record and picks the template
 * path (footerText) from the type's title suffix. For some suffixes it creates a ReportDataSource
 * in abjw. For all other suffixes it prepares an output folder (ImageSubfolder) and an optional
 * owner template (notes). Later calls depend on that state: BuildPdfName renders through Export
 * and archives the bytes into ImageSubfolder, TransformToStream applies the footerText stylesheet,
 * and CopyTemporaryFile copies notes. The protected accessors each load one dataset on first use
 * and reuse it for the rest of the instance's life.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Xsl;
using AmaCore;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.DebtorFamily;

namespace Reports
{
	public abstract partial class ReportBase
	{
		/// <summary>
		/// Static and shared by every report instance; it must be assigned before BuildReportText
		/// or FormatAmounts run, because both call GetTimestamp on it.
		/// </summary>
		public static ITimestamped TimeSource;

		/// <summary>
		/// Converts the type Guid to its numeric code and looks it up in a fixed list. For example,
		/// a code of 10509 returns true and 10512 returns false.
		/// </summary>
		public static bool IsKnownProduct(Guid PT)
		{
			return Array.IndexOf(new long[]
			{
				47L, 50L, 51L, 54L, 76L, 82L, 107L, 108L, 109L, 163L,
				188L, 190L, 186L, 187L, 207L, 221L, 444L, 208L, 353L, 413L,
				423L, 424L, 425L, 428L, 429L, 430L, 431L, 432L, 433L, 434L,
				435L, 436L, 453L, 454L, 457L, 458L, 459L, 460L, 461L, 464L,
				470L, 471L, 475L, 476L, 478L, 479L, 480L, 10443L, 10444L, 10508L,
				10509L, 10510L, 10511L, 10540L, 10541L, 10542L, 10543L
			}, CommonHelpers.GuidToLong(PT)) != -1;
		}

		/// <summary>
		/// Two separate conditions set result, and a third gate decides whether result is returned
		/// at all. If the gate fails (ShortValue1 differs from ShortValue2, DateValue1 differs from
		/// DateValue3, or am differs from aN), the answer is false even when result is true.
		/// </summary>
		public static bool IsSettled(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure)
		{
			bool result = false;
			// Both optional columns missing counts as settled.
			if (procedure.IsColumn36Null() && procedure.IsColumn37Null())
			{
				result = true;
			}
			// Both columns present also counts as settled, but only when their two dates are
			// exactly equal. One present and one missing leaves result false.
			if (!procedure.IsColumn36Null() && !procedure.IsColumn37Null() && DateTime.Compare(procedure.DateValue13, procedure.DateValue14) == 0)
			{
				result = true;
			}
			// CompareString with false compares ordinally, so text differing only in case fails
			// the gate.
			if (procedure.ShortValue1 == procedure.ShortValue2 && DateTime.Compare(procedure.DateValue1, procedure.DateValue3) == 0 && Operators.CompareString(procedure.am, procedure.aN, false) == 0)
			{
				return result;
			}
			return false;
		}

		/// <summary>
		/// Unlike IsKnownProduct, this converts each listed number into a Guid and compares Guids
		/// directly. A Guid matches only if it equals GuidFromLong of one of these codes.
		/// </summary>
		private bool IsGroupOneProduct(Guid guid)
		{
			return Array.IndexOf(new Guid[]
			{
				CommonHelpers.GuidFromLong(10005L),
				CommonHelpers.GuidFromLong(10460L),
				CommonHelpers.GuidFromLong(10468L),
				CommonHelpers.GuidFromLong(10517L),
				CommonHelpers.GuidFromLong(10518L),
				CommonHelpers.GuidFromLong(10054L),
				CommonHelpers.GuidFromLong(10515L),
				CommonHelpers.GuidFromLong(10516L)
			}, guid) > -1;
		}

		private bool IsGroupTwoProduct(Guid guid)
		{
			return Array.IndexOf(new Guid[]
			{
				CommonHelpers.GuidFromLong(427L),
				CommonHelpers.GuidFromLong(10523L),
				CommonHelpers.GuidFromLong(10524L),
				CommonHelpers.GuidFromLong(426L),
				CommonHelpers.GuidFromLong(10401L),
				CommonHelpers.GuidFromLong(10413L),
				CommonHelpers.GuidFromLong(10414L),
				CommonHelpers.GuidFromLong(10415L),
				CommonHelpers.GuidFromLong(10437L)
			}, guid) > -1;
		}

		/// <summary>
		/// Any failure while filling the object is logged and swallowed, so callers always get an
		/// object back, possibly partly filled. The object is never null.
		/// </summary>
		protected OBVEVO.Domain.ItemList.ItemListSoldInfo CreateItemListSoldInfo(string NamelItem, string DateSold, string ContractNumber, string Summ, [Optional][DefaultParameterValue(false)] bool OwnedByMortgagee, [Optional][DefaultParameterValue("")] string MortgageeName)
		{
			OBVEVO.Domain.ItemList.ItemListSoldInfo itemListSoldInfo = new OBVEVO.Domain.ItemList.ItemListSoldInfo();
			try
			{
				itemListSoldInfo.NameItem = NamelItem;
				// DateSold stays at its default when the string is null or empty.
				if (!Information.IsNothing(DateSold) && !string.IsNullOrEmpty(DateSold.ToString()))
				{
					itemListSoldInfo.DateSold = Conversions.ToDate(DateSold);
				}
				itemListSoldInfo.ContractNumber = ContractNumber;
				// A null Summ throws on Equals here. The catch then returns the object without
				// Summ, OwnedByMortgagee or MortgageeName set.
				if (!Summ.Equals(string.Empty))
				{
					itemListSoldInfo.Summ = Conversions.ToDouble(Summ.Replace(StringTable.BJ(), StringTable.Pf()));
				}
				itemListSoldInfo.OwnedByMortgagee = OwnedByMortgagee;
				itemListSoldInfo.MortgageeName = MortgageeName;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				abjk.ErrorFormat(StringTable.CaD(), ex2);
				ProjectData.ClearProjectError();
			}
			return itemListSoldInfo;
		}

		/// <summary>
		/// Order matters here. The primary Guid and abks must be set before any lazy accessor runs,
		/// because Owners, Loans and Items read them. The constructor throws if the type has no
		/// page record, if the footerText template file is missing, or if the notes file is
		/// missing.
		/// </summary>
		public ReportBase(Guid type, Guid pledgedOrgID, Guid creditorOrgID, Guid reportID, Guid pledgeCaseID, [Optional][DefaultParameterValue(false)] bool isView, [Optional][DateTimeConstant(0L)] DateTime testDateTimeNow, bool isDefaultDir = false)
		{
			SetDeadline(null);
			// Scale factor relative to a 1080-pixel screen. For example, a primary screen 720
			// pixels high gives 1080 / 720 = 1.5.
			abke = (float)(1080.0 / System.Windows.SystemParameters.PrimaryScreenHeight);
			parentId = Guid.Empty;
			lastSavedId = Guid.Empty;
			abks = Guid.Empty;
			reportId = Guid.Empty;
			ImageFiles = new ArrayList();
			abjx = pledgedOrgID;
			abju = type;
			RecordId = creditorOrgID;
			abks = reportID;
			SetPrimaryGuid(pledgeCaseID);
			SaveImageToDisk = isView;
			abky = isDefaultDir;
			// Only the first page row for the type is used. If j is not positive, the final else
			// throws.
			global::CreditorRegistry.DocumentDataSet dataSet = global::DataAccess.PageGateway.LoadPagesById(abju);
			if (dataSet.DocumentTable.j > 0)
			{
				global::CreditorRegistry.DocumentDataSet.DocumentRow pattern = dataSet.DocumentTable[0];
				displayOrder = pattern.Position;
				fileName = pattern.Title;
				isEditable = pattern.Locked;
				title = pattern.Path;
				// The first two suffixes take the template from the custom directory when Locked
				// is set, and from the shared folder otherwise. The third suffix always uses the
				// shared folder. Any other suffix uses the binary folder.
				if (title.EndsWith(StringTable.bkI()) | title.EndsWith(StringTable.bkh()))
				{
					if (isEditable)
					{
						footerText = Path.Combine(global::App.Appointments.AppSettings2.Instance.CustomTemplateDirectory(), pattern.Summary);
					}
					else
					{
						footerText = Path.Combine(AppConfig.k().SharedFolder(), pattern.Summary);
					}
				}
				else if (title.EndsWith(StringTable.Cad()))
				{
					footerText = Path.Combine(AppConfig.k().SharedFolder(), pattern.Summary);
				}
				else
				{
					footerText = Path.Combine(AppConfig.k().BinaryFolder(), pattern.Summary);
				}
				isPrinted = pattern.Active;
				isLoaded = pattern.Hidden;
				totalCount = pattern.Size;
				if (!pattern.IsParentIdNull())
				{
					accountId = pattern.ParentId;
				}
				if (!pattern.IsFolderIdNull())
				{
					ownerId = pattern.FolderId;
				}
				// The user sees the warning before the exception propagates, so construction
				// aborts with a visible message.
				if (!File.Exists(footerText))
				{
					MessageDisplay.ShowWarning((IWin32Window)null, StringTable.CaE() + footerText + Environment.NewLine + StringTable.Cae());
					throw new ProgressException(StringTable.CaE() + footerText);
				}
				if (title.EndsWith(StringTable.bkI()) || title.EndsWith(StringTable.bkh()))
				{
					try
					{
						if (title.EndsWith(StringTable.bkI()))
						{
							abjw = new global::App.Rendering.ReportDataSource(pattern, this, StringTable.CaF());
						}
						else
						{
							abjw = new global::App.Rendering.ReportDataSource(pattern, this, StringTable.Caf());
						}
					}
					catch (ApplicationException ex)
					{
						ProjectData.SetProjectError(ex);
						ApplicationException ex2 = ex;
						abjk.Error(ex2);
						MessageDisplay.ShowWarning((IWin32Window)null, ex2.Message);
						ProjectData.ClearProjectError();
					}
					// The path returned by b() must exist. Otherwise construction fails.
					if (!File.Exists(abjw.b()))
					{
						throw new Exception(StringTable.CaG() + abjw.b());
					}
				}
				else if (title.EndsWith(StringTable.Cad()))
				{
					try
					{
						abjw = new global::App.Rendering.ReportDataSource(pattern, this, StringTable.Cag());
						if (!File.Exists(abjw.b()))
						{
							throw new Exception(StringTable.CaG() + abjw.b());
						}
					}
					catch (ApplicationException ex3)
					{
						ProjectData.SetProjectError(ex3);
						ApplicationException ex4 = ex3;
						abjk.Error(ex4);
						MessageDisplay.ShowWarning((IWin32Window)null, ex4.Message);
						ProjectData.ClearProjectError();
					}
				}
				else
				{
					string text = fileName;
					// These four types get a date suffix in the folder name, which separates
					// output made on different days.
					if (type == AppConfig.ComponentGuid06 || type == AppConfig.ComponentGuid05 || type == AppConfig.ComponentGuid04 || type == CommonHelpers.GuidFromLong(206L))
					{
						DateTime dateTime = testDateTimeNow;
						// testDateTimeNow defaults to DateTime.MinValue (zero ticks), so the
						// current date is used unless a test supplies a date.
						if (DateTime.Compare(dateTime, DateTime.MinValue) == 0)
						{
							dateTime = DateTime.Now;
						}
						text += StringTable.Vi() + dateTime.ToShortDateString();
					}
					ImageSubfolder = DocumentExporter.BuildStampedPath(text, true);
					// View mode discards the stamped folder and writes into a fixed subfolder of
					// the temp folder.
					if (isView)
					{
						ImageSubfolder = Path.Combine(AppConfig.k().TempFolder(), StringTable.bzR());
					}
					if (!Directory.Exists(ImageSubfolder))
					{
						Directory.CreateDirectory(ImageSubfolder);
					}
					// When the owner dataset has rows, the first row's id becomes parentId and its
					// page gives the notes template. With no rows, both are cleared, and
					// CopyTemporaryFile then does nothing.
					if (Owners().A.e > 0)
					{
						parentId = Owners().A[0].a;
						dataSet = global::DataAccess.PageGateway.LoadPagesById(parentId);
						if (dataSet.DocumentTable.j > 0)
						{
							notes = Path.Combine(AppConfig.k().BinaryFolder(), dataSet.DocumentTable[0].Summary);
							if (!File.Exists(notes))
							{
								throw new Exception(StringTable.CaH() + notes);
							}
						}
					}
					else
					{
						parentId = Guid.Empty;
						notes = string.Empty;
					}
				}
			}
			else
			{
				throw new Exception(StringTable.Cah());
			}
		}

		/// <summary>
		/// Renders the report into memory and then passes the bytes, the output folder, the record
		/// id and the type to the exporter for archiving.
		/// </summary>
		public string BuildPdfName()
		{
			Guid pledgeCaseID = RecordId;
			Guid type = abju;
			string instanceDirFolder = ImageSubfolder;
			string instanceFileName = null;
			return DocumentExporter.BuildAndArchive(pledgeCaseID, type, instanceDirFolder, RenderToBytes(ref instanceFileName), false, true);
		}

		public byte[] RenderToBytes(ref string instanceFileName)
		{
			// Export is given no stream. The cast requires it to return a MemoryStream, otherwise
			// an InvalidCastException is thrown.
			MemoryStream memoryStream = (MemoryStream)Export(null, ref instanceFileName);
			return memoryStream.ToArray();
		}

		public string CopyTemporaryFile()
		{
			string result = string.Empty;
			// Nothing is copied and an empty path is returned when there is no parent template.
			if (parentId != Guid.Empty)
			{
				result = Path.Combine(AppConfig.k().TempFolder(), StringTable.CaI());
				// Clears attributes first so an existing read-only copy can be overwritten.
				if (File.Exists(result))
				{
					File.SetAttributes(result, FileAttributes.Normal);
				}
				File.Copy(notes, result, true);
				// Resetting attributes after the copy keeps the temp file writable even if the
				// source file was read-only.
				File.SetAttributes(result, FileAttributes.Normal);
			}
			return result;
		}

		public void DeleteTemporaryFile(string filename)
		{
			// Deletes only under the same parentId condition as CopyTemporaryFile. Call it with
			// that method's result.
			if (parentId != Guid.Empty)
			{
				File.Delete(filename);
			}
		}

		/// <summary>
		/// Reloads and compiles the footerText stylesheet on every call. Resources are resolved
		/// through LocalFileResolver.
		/// </summary>
		public Stream TransformToStream(Stream stream, XmlDocument xmlDoc)
		{
			XslCompiledTransform xslCompiledTransform = new XslCompiledTransform();
			xslCompiledTransform.Load(footerText, null, new LocalFileResolver());
			// A null stream is replaced by a new MemoryStream, which is also the return value.
			if (stream == null)
			{
				stream = new MemoryStream();
			}
			// Output is written in the system's default ANSI encoding, not UTF-8.
			XmlTextWriter xmlTextWriter = new XmlTextWriter(new StreamWriter(stream, Encoding.Default));
			xmlTextWriter.Formatting = Formatting.Indented;
			xslCompiledTransform.Transform(xmlDoc, null, xmlTextWriter);
			return stream;
		}

		/// <summary>
		/// Lock-free subscription. The updated delegate is stored only if the field still holds the
		/// value read. If another thread changed it in between, the loop retries with the new
		/// value, so neither handler is lost.
		/// </summary>
		public void AddGenerated(ProgressHandler handler)
		{
			ProgressHandler s;
			ProgressHandler s2 = generated;
			do
			{
				s = s2;
				ProgressHandler value = (ProgressHandler)Delegate.Combine(s, handler);
				s2 = Interlocked.CompareExchange(ref generated, value, s);
			}
			while ((object)s2 != s);
		}

		public void RemoveGenerated(ProgressHandler handler)
		{
			ProgressHandler s;
			ProgressHandler s2 = generated;
			do
			{
				s = s2;
				ProgressHandler value = (ProgressHandler)Delegate.Remove(s, handler);
				s2 = Interlocked.CompareExchange(ref generated, value, s);
			}
			while ((object)s2 != s);
		}

		/// <summary>
		/// Same compare-and-swap retry pattern as AddGenerated, applied to abjm.
		/// </summary>
		public void AddSaved(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler eventHandler2 = abjm;
			do
			{
				eventHandler = eventHandler2;
				EventHandler value = (EventHandler)Delegate.Combine(eventHandler, handler);
				eventHandler2 = Interlocked.CompareExchange(ref abjm, value, eventHandler);
			}
			while ((object)eventHandler2 != eventHandler);
		}

		public void RemoveSaved(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler eventHandler2 = abjm;
			do
			{
				eventHandler = eventHandler2;
				EventHandler value = (EventHandler)Delegate.Remove(eventHandler, handler);
				eventHandler2 = Interlocked.CompareExchange(ref abjm, value, eventHandler);
			}
			while ((object)eventHandler2 != eventHandler);
		}

		/// <summary>
		/// Same compare-and-swap retry pattern, applied to abjn. RemoveClosed mirrors it with
		/// Delegate.Remove.
		/// </summary>
		public void AddClosed(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler eventHandler2 = abjn;
			do
			{
				eventHandler = eventHandler2;
				EventHandler value = (EventHandler)Delegate.Combine(eventHandler, handler);
				eventHandler2 = Interlocked.CompareExchange(ref abjn, value, eventHandler);
			}
			while ((object)eventHandler2 != eventHandler);
		}

		public void RemoveClosed(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler eventHandler2 = abjn;
			do
			{
				eventHandler = eventHandler2;
				EventHandler value = (EventHandler)Delegate.Remove(eventHandler, handler);
				eventHandler2 = Interlocked.CompareExchange(ref abjn, value, eventHandler);
			}
			while ((object)eventHandler2 != eventHandler);
		}

		/// <summary>
		/// Same compare-and-swap retry pattern, applied to abjo.
		/// </summary>
		public void AddPrinted(StatusHandler handler)
		{
			StatusHandler s;
			StatusHandler s2 = abjo;
			do
			{
				s = s2;
				StatusHandler value = (StatusHandler)Delegate.Combine(s, handler);
				s2 = Interlocked.CompareExchange(ref abjo, value, s);
			}
			while ((object)s2 != s);
		}

		public void RemovePrinted(StatusHandler handler)
		{
			StatusHandler s;
			StatusHandler s2 = abjo;
			do
			{
				s = s2;
				StatusHandler value = (StatusHandler)Delegate.Remove(s, handler);
				s2 = Interlocked.CompareExchange(ref abjo, value, s);
			}
			while ((object)s2 != s);
		}

		public DateTime? GetDeadline()
		{
			return reportDate;
		}

		/// <summary>
		/// The constructor calls this with null, so the deadline starts unset until a caller
		/// assigns one.
		/// </summary>
		public void SetDeadline(DateTime? value)
		{
			reportDate = value;
		}

		/// <summary>
		/// Normalises a null title to an empty string so callers can call string methods on the
		/// result safely.
		/// </summary>
		public string GetNote()
		{
			if (string.IsNullOrEmpty(title))
			{
				return string.Empty;
			}
			return title;
		}

		/// <summary>
		/// Holds the pledgeCaseID passed to the constructor. Loans and Contracts query by it.
		/// </summary>
		public Guid GetPrimaryGuid()
		{
			return lastSavedId;
		}

		protected void SetPrimaryGuid(Guid value)
		{
			lastSavedId = value;
		}

		public string GetOutputFolder()
		{
			return ImageSubfolder;
		}

		public void SetOutputFolder(string value)
		{
			ImageSubfolder = value;
		}

		public global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow GetPrimaryRecord()
		{
			// Queries by the pledged organisation id on every call, with no caching, and takes the
			// first row.
			return global::DataSync.ProcedureService.LoadByIdentifier(abjx).A[0];
		}

		public global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow FirstLoan()
		{
			// Returns null when no dataset was loaded, and otherwise the first row or null if
			// there are none.
			global::CreditorRegistry.ManagerProcedureDataSet d = Loans();
			if (d == null)
			{
				return null;
			}
			return d.A.FirstOrDefault();
		}

		/// <summary>
		/// Loaded once and cached in abiv. Later changes to the underlying data are not seen by
		/// this instance. A null result is queried again on the next call.
		/// </summary>
		protected global::CreditorRegistry.ManagerProcedureDataSet Loans()
		{
			if (abiv == null)
			{
				abiv = global::DataSync.ProcedureService.LoadBooking(RecordId, GetPrimaryGuid(), abks);
			}
			return abiv;
		}

		/// <summary>
		/// Cached after the first load like Loans. Contract getters below read its first row only.
		/// </summary>
		protected global::CreditorRegistry.RecordSet2 Contracts()
		{
			if (contractSet == null)
			{
				contractSet = global::DataSync.RecordQueries.LoadByIdInTransaction(GetPrimaryGuid(), null, null);
			}
			return contractSet;
		}

		protected internal global::DataSync.DebtorTable Items()
		{
			if (abix == null)
			{
				abix = global::DataAccess.DebtorRepository.LoadDebtorDefault(abks);
			}
			return abix;
		}

		/// <summary>
		/// Cached after the first load. Both filter methods below share this cached list but create
		/// a new repository on each call.
		/// </summary>
		protected internal IList<DebtorFamilyModel> DebtorFamilies()
		{
			if (abiy == null)
			{
				global::Reporting2.DebtorFamilyRepository repository = new global::Reporting2.DebtorFamilyRepository(global::App.Data4.DbConnectionManager.Connection);
				abiy = repository.GetByDebtor(abks, null);
			}
			return abiy;
		}

		protected internal IList<DebtorFamilyModel> FilterDebtorFamilies()
		{
			IList<DebtorFamilyModel> list = DebtorFamilies();
			global::Reporting2.DebtorFamilyRepository repository = new global::Reporting2.DebtorFamilyRepository(global::App.Data4.DbConnectionManager.Connection);
			return repository.FilterDependents(list);
		}

		protected internal IList<DebtorFamilyModel> ExcludeDebtorFamilies()
		{
			IList<DebtorFamilyModel> list = DebtorFamilies();
			global::Reporting2.DebtorFamilyRepository repository = new global::Reporting2.DebtorFamilyRepository(global::App.Data4.DbConnectionManager.Connection);
			return repository.FilterSpouses(list);
		}

		/// <summary>
		/// The accessors from here to SixthPlan use the same lazy pattern, each keyed by abjx, abks
		/// or RecordId. SecondaryPlan, TertiaryPlan and SixthPlan differ only in the code passed
		/// (2, 3, 6).
		/// </summary>
		protected global::CreditorRegistry.ManagerDataSet Taxes()
		{
			if (abiz == null)
			{
				abiz = global::DataAccess.DebtorRepository2.B(RecordId);
			}
			return abiz;
		}

		protected global::CreditorRegistry.DebtAccount Payments()
		{
			if (abja == null)
			{
				abja = global::DataAccess.RecordRepository2.LoadByKey(abjx);
			}
			return abja;
		}

		protected global::CreditorRegistry.DebtAccount Refunds()
		{
			if (secondaryAssets == null)
			{
				secondaryAssets = global::DataAccess.RecordRepository2.LoadExtended(abjx);
			}
			return secondaryAssets;
		}

		protected global::CreditorRegistry.ItemGroup Fees()
		{
			if (abjc == null)
			{
				abjc = global::DataAccess.BalanceRepository.LoadById(abjx, null);
			}
			return abjc;
		}

		protected global::CreditorRegistry.DebtorsDataSet Adjustments()
		{
			if (abjd == null)
			{
				abjd = global::DataAccess.OrderDataAccess.FetchByIdWithFlag(abjx, false);
			}
			return abjd;
		}

		protected global::DataSync.ItemCollection2 Schedule()
		{
			if (abje == null)
			{
				abje = global::AppointmentSync.BulletinRepository.FetchByOwner(abjx);
			}
			return abje;
		}

		/// <summary>
		/// Delegates to SelectItemRecord on first use and caches the row.
		/// </summary>
		protected global::DataSync.ItemCollection2.CreditorMeetingRow Summary()
		{
			if (abjf == null)
			{
				abjf = SelectItemRecord();
			}
			return abjf;
		}

		protected global::CreditorRegistry.DocumentRecord Owners()
		{
			if (abjg == null)
			{
				abjg = global::DataAccess.ReportBuilder.LoadDataSetById(RecordId);
			}
			return abjg;
		}

		private global::CreditorRegistry.AccountSet SecondaryPlan()
		{
			if (debtorTotals == null)
			{
				debtorTotals = global::DataAccess.EntryRepository.LoadByIdAndCode(abks, 2);
			}
			return debtorTotals;
		}

		private global::CreditorRegistry.AccountSet TertiaryPlan()
		{
			if (creditorTotals == null)
			{
				creditorTotals = global::DataAccess.EntryRepository.LoadByIdAndCode(abks, 3);
			}
			return creditorTotals;
		}

		private global::CreditorRegistry.AccountSet SixthPlan()
		{
			if (otherTotals == null)
			{
				otherTotals = global::DataAccess.EntryRepository.LoadByIdAndCode(abks, 6);
			}
			return otherTotals;
		}

		protected Guid GetLoanId()
		{
			// Returns Guid.Empty in two cases: no loan rows, or the first row's Bm() is true.
			// Otherwise it returns the first row's IdentifierValue1.
			Guid guid = (Loans().A.au > 0) ? (Loans().A[0].Bm() ? Guid.Empty : Loans().A[0].IdentifierValue1) : Guid.Empty;
			return guid;
		}

		protected string BuildReportText()
		{
			global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow r = null;
			if (Loans().A.au > 0)
			{
				r = Loans().A[0];
			}
			double num = 0.0;
			string result;
			// Only type codes 223, 224 and 225 produce XML. Any other type returns an empty
			// string.
			if (abju == CommonHelpers.GuidFromLong(223L))
			{
				if (r != null)
				{
					// Only the 223 branch computes num, and only when a loan row exists.
					num = global::DataAccess.RecordRepository2.ComputeLatestValue(r.IdentifierValue4);
				}
				result = BenefitCalculator.GetInstance().BuildXmlReport(new BenefitCalculator.BenefitRequest(num, global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.C), r)
				{
					abet = TimeSource.GetTimestamp()
				});
			}
			else if (abju == CommonHelpers.GuidFromLong(224L))
			{
				result = BenefitCalculator.GetInstance().BuildXmlReport(new BenefitCalculator.BenefitRequest(0.0, global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Primary), BankruptcyOutcome.Terminated, r)
				{
					abet = TimeSource.GetTimestamp()
				});
			}
			else if (abju == CommonHelpers.GuidFromLong(225L))
			{
				// num is still 0.0 here, because only the 223 branch assigns it.
				result = BenefitCalculator.GetInstance().BuildXmlReport(new BenefitCalculator.BenefitRequest(num, global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.D), BankruptcyOutcome.Terminated, r)
				{
					abet = TimeSource.GetTimestamp()
				});
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Sums four batch codes (1, 2, 3, 10) into the same accumulators for today's date, then
		/// returns one of the totals as text.
		/// </summary>
		protected string FormatAmounts(bool isDolgObj = false)
		{
			global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow eqr = null;
			if (Loans().A.au > 0)
			{
				eqr = Loans().A[0];
			}
			DateTime dateTime = TimeSource.GetTimestamp();
			DateTime now = dateTime.Date;
			decimal result = 0m;
			decimal result2 = default(decimal);
			int result3 = 0;
			// The ref totals carry over between calls. Each call adds its batch to what the
			// earlier calls accumulated.
			BenefitCalculator.GetInstance().AccumulateBatchTotals(1, 0, eqr, now, ref result, ref result2, ref result3);
			BenefitCalculator.GetInstance().AccumulateBatchTotals(2, 0, eqr, now, ref result, ref result2, ref result3);
			BenefitCalculator.GetInstance().AccumulateBatchTotals(3, 0, eqr, now, ref result, ref result2, ref result3);
			BenefitCalculator.GetInstance().AccumulateBatchTotals(10, 0, eqr, now, ref result, ref result2, ref result3);
			string result4;
			if (isDolgObj)
			{
				// The decimal is formatted with the current culture, so the decimal separator
				// follows the machine settings.
				result4 = result.ToString();
			}
			else
			{
				result4 = result2.ToString();
			}
			return result4;
		}

		protected Guid GetOwnerId()
		{
			// Same pattern as GetLoanId. It returns Empty when Items has no rows or the first
			// row's Bw() is true, and otherwise returns that row's r.
			Guid result = (Items().A.ao > 0) ? ((!Items().A[0].Bw()) ? Items().A[0].r : Guid.Empty) : Guid.Empty;
			return result;
		}

		/// <summary>
		/// The contract getters share one shape: they return a field of the first contract row, or
		/// an empty string when there are none.
		/// </summary>
		protected string GetContractNumber()
		{
			string result;
			if (Contracts().A.f > 0)
			{
				result = Contracts().A[0].a;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		protected string GetContractName()
		{
			string result;
			if (Contracts().A.f > 0)
			{
				result = Contracts().A[0].b;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		protected string GetContractStatus()
		{
			string result;
			if (Contracts().A.f > 0)
			{
				result = Contracts().A[0].C;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		protected string GetContractType()
		{
			string result;
			if (Contracts().A.f > 0)
			{
				result = Contracts().A[0].D;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		protected string GetContractCode()
		{
			string result;
			if (Contracts().A.f > 0)
			{
				result = Contracts().A[0].c;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Virtual, so a derived report can override the code list. The other predicates below are
		/// not virtual.
		/// </summary>
		protected virtual bool RequiresSignature()
		{
			switch (CommonHelpers.GuidToLong(abju))
			{
			case 54L:
			case 108L:
			case 208L:
			case 429L:
			case 430L:
			case 433L:
			case 434L:
				return true;
			default:
				return false;
			}
		}

		protected bool RequiresWitness()
		{
			switch (CommonHelpers.GuidToLong(abju))
			{
			case 47L:
			case 51L:
			case 82L:
			case 219L:
			case 220L:
			case 353L:
			case 413L:
			case 423L:
			case 424L:
			case 425L:
			case 428L:
			case 431L:
			case 432L:
			case 10444L:
				return true;
			default:
				return false;
			}
		}

		protected bool IsFixedRate()
		{
			long num = CommonHelpers.GuidToLong(abju);
			return num == 50L || num == 435L;
		}

		/// <summary>
		/// Two inclusive ranges. For example, 10510 is true, 10512 is false, and 10540 is true.
		/// </summary>
		protected bool IsBalloonLoan()
		{
			long num = CommonHelpers.GuidToLong(abju);
			return (num >= 10508L && num <= 10511L) || (num >= 10540L && num <= 10543L);
		}

		protected bool IsInterestOnly()
		{
			long num = CommonHelpers.GuidToLong(abju);
			return num == 464L || num == 10443L;
		}

		protected bool HasEscrow()
		{
			switch (CommonHelpers.GuidToLong(abju))
			{
			case 167L:
			case 168L:
			case 169L:
			case 170L:
			case 210L:
			case 415L:
			case 421L:
			case 422L:
			case 466L:
			case 467L:
			case 468L:
			case 469L:
				return true;
			default:
				return false;
			}
		}

		protected bool IsReverseMortgage()
		{
			switch (CommonHelpers.GuidToLong(abju))
			{
			case 427L:
			case 464L:
			case 465L:
			case 466L:
			case 467L:
			case 468L:
			case 469L:
			case 472L:
			case 473L:
			case 474L:
			case 477L:
			case 478L:
			case 479L:
			case 484L:
			case 10443L:
			case 10504L:
			case 10506L:
			case 10509L:
			case 10511L:
			case 10516L:
			case 10518L:
			case 10520L:
			case 10522L:
			case 10524L:
			case 10526L:
			case 10528L:
			case 10530L:
			case 10532L:
			case 10534L:
			case 10536L:
			case 10538L:
			case 10541L:
			case 10543L:
			case 10561L:
			case 10562L:
			case 10563L:
			case 10564L:
			case 10574L:
			case 10575L:
			case 10581L:
			case 10623L:
				return true;
			default:
				return false;
			}
		}

		/// <summary>
		/// Like the other predicates, this decides only from the numeric code of the report type
		/// Guid.
		/// </summary>
		protected bool IsSpecialProduct()
		{
			switch (CommonHelpers.GuidToLong(abju))
			{
			case 10621L:
			case 10622L:
			case 10624L:
			case 10625L:
			case 10631L:
			case 10632L:
			case 10633L:
				return true;
			default:
				return false;
			}
		}
	}
}
