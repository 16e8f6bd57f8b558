/*
 * Produces a report file for one protocol on a background thread. Start sets up the progress
 * display and launches Run. Run builds an Installment snapshot from the protocol id, the supplied
 * record rows and the report date, and turns it into one text document. It writes that document to
 * a file in a per-account folder, then has a WordSession save it under a second name and deletes
 * the first file. The document comes from static builders that join StringTable fragments in a
 * fixed order, inserting the few values read from the Installment; apart from the constructor,
 * only Run and the two lazy path properties use instance state.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using GARTARO.DBHelpers;
using AmaCore;
using App.Core2;
using App.Data4;
using App.Data5;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using log4net;
using Persistence;

namespace App.Reports
{
    public class ReportExporter : ReportWorker
	{
		/// <summary>
		/// One logger for all instances; Run uses it only to record an exception before the error
		/// dialog is shown.
		/// </summary>
		private static ILog log = LogManager.GetLogger(typeof(ReportExporter));

		private const string NonBreakingSpace = "&nbsp;";
		private const string LineBreak = "<br/>";

		/// <summary>
		/// Filled by Run from SnapshotFactory and read only there; it stays null until Run has
		/// reached that step.
		/// </summary>
		private Installment installment;

		/// <summary>
		/// Used twice: as input to the snapshot and to look up the account folder that OutputFolder
		/// builds on.
		/// </summary>
		private readonly Guid protocolId;

		/// <summary>
		/// Stored as given, without a copy, and passed unchanged to SnapshotFactory.CreateSnapshot
		/// together with reportDate.
		/// </summary>
		private readonly List<InternalDataSet.RecordRow> records;

		private readonly DateTime reportDate;

		/// <summary>
		/// Backing field for FileBaseName; null until first read, after which the cached value is
		/// reused.
		/// </summary>
		private string fileBaseName;

		/// <summary>
		/// Backing field for OutputFolder; computed on first read and cached for the rest of the
		/// instance's life.
		/// </summary>
		private string outputFolder;

		/// <summary>
		/// Builds the base name once from a format string, the current short date and
		/// DateTime.Now.Ticks, then returns the cached value. Caching matters because HtmlFileName
		/// and ResultFileName are read at different moments in Run. Without it, each read would
		/// embed a different tick count and the two files would not share a base name. The tick
		/// count also keeps names from repeated exports on the same day apart.
		/// </summary>
		private string FileBaseName
		{
			get
			{
				if (string.IsNullOrEmpty(fileBaseName))
				{
					fileBaseName = string.Format(StringTable.BhO(), StringTable.EhF(), DateTime.Now.ToShortDateString(), DateTime.Now.Ticks);
				}
				return fileBaseName;
			}
		}

		/// <summary>
		/// Combines the first account path for protocolId with a StringTable segment through a
		/// format string. The result is cached, so DocumentPaths.GetFirstAccountPath runs at most
		/// once even though Run reads this property three times.
		/// </summary>
		private string OutputFolder
		{
			get
			{
				if (string.IsNullOrEmpty(outputFolder))
				{
					outputFolder = string.Format(StringTable.ciO(), DocumentPaths.GetFirstAccountPath(protocolId), StringTable.aKM());
				}
				return outputFolder;
			}
		}

		/// <summary>
		/// Name of the intermediate file that Run writes and later deletes; it shares FileBaseName
		/// with ResultFileName and differs only in the appended suffix.
		/// </summary>
		private string HtmlFileName => FileBaseName + StringTable.mu();

		/// <summary>
		/// Name under which WordSession saves the converted output in the same folder as the
		/// intermediate file.
		/// </summary>
		private string ResultFileName => FileBaseName + StringTable.TS();

		/// <summary>
		/// Only stores the arguments; no snapshot, path or file work happens until Run executes.
		/// The DateTime argument becomes reportDate and the row list becomes records, whatever the
		/// parameter names say.
		/// </summary>
		public ReportExporter(Guid protocolId, List<InternalDataSet.RecordRow> actsForReports, DateTime personalData)
		{
			this.protocolId = protocolId;
			records = actsForReports;
			reportDate = personalData;
		}

		/// <summary>
		/// Sets the numeric progress before the message, using the same 0–100 scale that Start sets
		/// as the maximum.
		/// </summary>
		private void ReportStep(string message, int percent)
		{
			Progress.SetValue(percent);
			Progress.SetText(message);
		}

		/// <summary>
		/// Returns at once; all the work runs on a new thread. The progress state and maximum are
		/// set before thread.Start, so they are in place before Run's first ReportStep.
		/// </summary>
		public void Start()
		{
			// A plain Thread is foreground by default, so the process keeps running until Run has
			// finished.
			var thread = new Thread(new ThreadStart(Run));
			Progress.SetState(Priority.Level0);
			Progress.SetMaximum(100);
			thread.Start();
		}

		/// <summary>
		/// Runs on the worker thread. The steps run in order, and each one needs the one before it:
		/// snapshot, document text, folder creation, file write, conversion, delete. Any exception
		/// from any step lands in the single catch below. Because of that catch, an error does not
		/// escape the thread, where an unhandled exception would end the process.
		/// </summary>
		private void Run()
		{
			try
			{
				ReportStep(StringTable.EHI(), 10);
				// The result is stored in the field as well as used at once, so the instance keeps
				// the last snapshot after Run ends.
				installment = SnapshotFactory.CreateSnapshot(protocolId, records, reportDate);
				ReportStep(StringTable.BLA(), 80);

                // Builds the whole document in memory before any file is touched, so a failure
                // here leaves nothing on disk.
                var document = BuildDocument(installment);

                var htmlPath = Path.Combine(OutputFolder, HtmlFileName);
				// Has no effect if the folder already exists; it must come before the FileStream
				// is opened, which fails when the folder is missing.
				Directory.CreateDirectory(OutputFolder);

				ReportStep(StringTable.Ehf(), 90);

                // FileMode.Create overwrites a file of the same name. The nested usings flush and
                // close the file before WordSession opens it. StreamWriter with Encoding.UTF8
                // writes a byte-order mark at the start.
                using (var stream = new FileStream(htmlPath, FileMode.Create))
				{
					using (var writer = new StreamWriter(stream, Encoding.UTF8))
					{
						writer.Write(document.ToString());
					}
				}

				ReportStep(StringTable.EHH(), 100);

                // The conversion reads htmlPath and writes ResultFileName in the same folder; the
                // third argument is a StringTable value passed through unchanged.
                var wordSession = new WordSession();
				wordSession.SaveAsAndReopen(htmlPath, Path.Combine(OutputFolder, ResultFileName), StringTable.EhG());
				// Reached only when SaveAsAndReopen returns normally; if it throws, the
				// intermediate file stays in the folder and the catch runs instead.
				File.Delete(htmlPath);
				// Level4 marks success here and Level1 in the catch, so the final progress state
				// tells the two outcomes apart.
				Progress.SetState(Priority.Level4);

			}
			catch (Exception ex)
			{
                // The same StringTable message goes to both the log and the dialog, together with
                // the exception.
                log.Error(StringTable.Ehg(), ex);
				MessageDisplay.ShowExceptionDialog(StringTable.Ehg(), ex, null);
				Progress.SetState(Priority.Level1);
			}
		}

		/// <summary>
		/// Returns the StringBuilder itself, and Run calls ToString on it. The order is leading
		/// fragments, the styles block, more fragments, the body, then the closing fragments. Each
		/// AppendLine adds a line terminator after its piece.
		/// </summary>
		private static StringBuilder BuildDocument(Installment actsReports)
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.NA());

			result.AppendLine(StringTable.ciQ());
			result.AppendLine(StringTable.ciR());
			result.AppendLine(StringTable.EhH());

			// The styles block has no data in it; it is identical for every installment.
			result.AppendLine(BuildStyles());

			result.AppendLine(StringTable.cir());
			result.AppendLine(StringTable.Ehh());

			result.AppendLine(StringTable.EhI());
			// The only part of the document that depends on the installment.
			result.AppendLine(BuildBody(actsReports));

			result.AppendLine(StringTable.cCd());

			result.AppendLine(StringTable.ciT());

			result.AppendLine(StringTable.Cbm());

			return result;
		}

		/// <summary>
		/// Fixed sequence of fifteen fragments, joined line by line; it takes no input, so every
		/// report gets the same block.
		/// </summary>
		private static string BuildStyles()
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.CBj());
			result.AppendLine(StringTable.Ehi());
			result.AppendLine(StringTable.EhJ());
			result.AppendLine(StringTable.Ehj());
			result.AppendLine(StringTable.EhK());
			result.AppendLine(StringTable.Ehk());
			result.AppendLine(StringTable.EhL());
			result.AppendLine(StringTable.Ehl());
			result.AppendLine(StringTable.EhM());
			result.AppendLine(StringTable.Ehm());
			result.AppendLine(StringTable.EhN());
			result.AppendLine(StringTable.Ehn());
			result.AppendLine(StringTable.EhO());
			result.AppendLine(StringTable.Eho());
			result.AppendLine(StringTable.cix());
			return result.ToString();
		}

		/// <summary>
		/// Joins the sections in the order they appear in the output. The header, first table,
		/// amount and reference sections use installment data; the separator, the three fixed
		/// fragments, BuildTable and BuildFooter do not. Moving a call here moves that section in
		/// the document.
		/// </summary>
		private static string BuildBody(Installment installment)
		{
			var result = new StringBuilder();

			result.AppendLine(BuildHeader(installment));
			result.AppendLine(BuildFirstTable(installment));
			result.AppendLine(BuildAmountSection(installment));
			result.AppendLine(BuildSeparator());
			result.AppendLine(BuildReferenceSection(installment));

			result.AppendLine(StringTable.EhP());
			result.AppendLine(StringTable.Ehp());
            result.AppendLine(StringTable.Vj());

			// Fixed grid with no installment data; see BuildTable for its row count.
			result.AppendLine(BuildTable());
			result.AppendLine(BuildFooter());

			return result.ToString();
		}

		/// <summary>
		/// Longest builder. BoU and BoY bracket each group of fragments, and BoZ follows some
		/// groups. Installment values are inserted through AppendFormat, which adds no line
		/// terminator. So each formatted value shares a line with whatever the next AppendLine
		/// writes.
		/// </summary>
		private static string BuildHeader(Installment actsReports)
		{
			var text = new StringBuilder();
			text.AppendLine(StringTable.EhQ());
			text.AppendLine(StringTable.Ehq());
			text.AppendLine(StringTable.EhR());
			text.AppendLine(StringTable.Ehr());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EhS());
			text.AppendLine(StringTable.Ehs());
			text.AppendLine(StringTable.EhT());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.Eht());
			text.AppendLine(StringTable.EhU());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			// Description passes through TextUtils.HyphenateLongWords with 50 as its second
			// argument before it is inserted, which affects only the Description text.
			text.AppendFormat(StringTable.bQx(), TextUtils.HyphenateLongWords(actsReports.Description, 50));
			text.AppendLine(StringTable.Ehu());
			text.AppendFormat(StringTable.EhV(), actsReports.Note);
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			// Picks one of two fragments by IsClosed: true inserts Ehw, false inserts EhW.
			text.AppendFormat(StringTable.Ehv(), actsReports.IsClosed() ? StringTable.Ehw() : StringTable.EhW());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoZ());
			text.AppendLine(StringTable.Ehr());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EhX());
			text.AppendLine(StringTable.Ehx());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EhY());
			text.AppendLine(StringTable.Ehy());
			text.AppendLine(StringTable.EhZ());
			text.AppendLine(StringTable.Ehz());
			text.AppendLine(StringTable.EIA());
			text.AppendLine(StringTable.EIa());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EIB());
			text.AppendLine(StringTable.EIb());
			text.AppendLine(StringTable.brX());
			// Whole and cent parts come from separate Installment methods and fill the format's
			// two placeholders in that order.
			text.AppendFormat(StringTable.EIC(), actsReports.WholeAmount(), actsReports.CentAmount());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EIc());
			// The date text uses a format string from StringTable.ci() and the current thread
			// culture, because ToString is given no culture.
			text.AppendFormat(StringTable.EID(), actsReports.Date.ToString(StringTable.ci()));
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EId());

			// Status is turned into a Guid and then into a display name; the same two-call chain
			// is used again near the end of this method.
			text.AppendFormat(StringTable.EIE(), RecordHelper.GetOwnershipName(RecordHelper.GetEnumGuid(actsReports.Status)));
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EIe());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EIF());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EhX());
			text.AppendLine(StringTable.EIf());
			text.AppendLine(StringTable.EIG());
			// Reuses the bQx format string that inserted the Description above, this time with
			// Reference.
			text.AppendFormat(StringTable.bQx(), actsReports.Reference);
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EhX());
			text.AppendLine(StringTable.EIg());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EIH());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EhX());
			// Spells the date as day, month name and year using the genitive month names of the
			// culture named by StringTable.Pe(). Month runs from 1 to 12, so Month-1 gives indexes
			// 0 to 11. For example, a date in March gives Month 3, and index 2 picks the genitive
			// form of March.
			text.AppendFormat(StringTable.EIh(), actsReports.Date.Day,
				System.Globalization.CultureInfo.GetCultureInfo(StringTable.Pe()).DateTimeFormat.MonthGenitiveNames[actsReports.Date.Month-1],
				actsReports.Date.Year);
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoZ());
			text.AppendLine(StringTable.EII());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EIi());
			text.AppendLine(StringTable.EIJ());
			text.AppendLine(StringTable.EIj());
			text.AppendLine(StringTable.EIi());
			text.AppendLine(StringTable.EIG());
			text.AppendLine(StringTable.EIK());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EIk());
			text.AppendLine(StringTable.EIL());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EIc());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EIL());
			text.AppendFormat(StringTable.EIl(), StringTable.bqT());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EIM());
			text.AppendFormat(StringTable.EIm(), actsReports.Reference);
			text.AppendLine(StringTable.EIN());
			text.AppendLine(StringTable.EIn());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.brX());
			text.AppendLine(StringTable.EIO());
			text.AppendLine(StringTable.EIo());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoZ());
			text.AppendLine(StringTable.EII());
			text.AppendLine(StringTable.BoU());
			text.AppendLine(StringTable.EIP());
			// Same status-to-name chain as above, inserted here through the EIp format.
			text.AppendFormat(StringTable.EIp(), RecordHelper.GetOwnershipName(RecordHelper.GetEnumGuid(actsReports.Status)));
			text.AppendLine(StringTable.EIQ());
			text.AppendLine(StringTable.EIq());
			text.AppendLine(StringTable.BoY());
			text.AppendLine(StringTable.BoZ());
			return text.ToString();
		}

		/// <summary>
		/// Builds a table from fixed fragments; most rows end with several brX pieces. The only
		/// data inserted is installment.Total, placed twice with the same EiF format. The shared
		/// bqT value fills three format strings.
		/// </summary>
		private static string BuildFirstTable(Installment installment)
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.EIR());
			result.AppendLine(StringTable.BoU());
			// AppendFormat adds no newline, so the formatted bqT text and the EIS fragment below
			// end up on one line.
			result.AppendFormat(StringTable.EIr(), StringTable.bqT());

			result.AppendLine(StringTable.EIS());
			result.AppendLine(StringTable.EIs());
			result.AppendLine(StringTable.EIT());
			result.AppendLine(StringTable.EIt());
			result.AppendLine(StringTable.EIU());
			result.AppendLine(StringTable.EIU());
			result.AppendLine(StringTable.EIU());
			result.AppendLine(StringTable.EIU());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());

			result.AppendLine(StringTable.EIu());
			result.AppendLine(StringTable.EIV());
			result.AppendLine(StringTable.EIv());
			result.AppendLine(StringTable.EIW());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EIw());
			result.AppendLine(StringTable.EIX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIx());
			result.AppendLine(StringTable.EIY());
			result.AppendLine(StringTable.EIy());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EIZ());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.EiA());
			result.AppendLine(StringTable.Eia());
			result.AppendLine(StringTable.EiA());
			result.AppendLine(StringTable.EiB());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eib());
			result.AppendLine(StringTable.EiC());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.Eic());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiD());
			result.AppendLine(StringTable.EIn());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eid());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendFormat(StringTable.EiE(), StringTable.bqT());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eie());
			// Total goes into this row and, with the same format, into the next row as well; both
			// rows show the same value.
			result.AppendFormat(StringTable.EiF(), installment.Total);
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eif());
			result.AppendFormat(StringTable.EiF(), installment.Total);
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiG());
			result.AppendLine(StringTable.Eig());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiH());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIz());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			result.AppendLine(StringTable.Vj());
			return result.ToString();
		}

		/// <summary>
		/// Prints the amount in three forms through one format string, then three fixed blocks, two
		/// of which also take the bqT value. The EiI format receives, in order, the words for the
		/// whole amount, the cents and the whole amount as a number. For example, WholeAmount 1250
		/// gives AmountInWords.ToWords(1250) as {0}, CentAmount() as {1} and 1250 as {2}.
		/// </summary>
		private static string BuildAmountSection(Installment actsReports)
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.Eih());
			result.AppendLine(StringTable.Vj());
			// Only the whole part goes through AmountInWords; cents are inserted as the value
			// CentAmount returns.
			result.AppendFormat(StringTable.EiI(),
				AmountInWords.ToWords(actsReports.WholeAmount()), actsReports.CentAmount(),
				actsReports.WholeAmount());

			result.AppendLine(StringTable.Vj());
			result.AppendLine(StringTable.Vj());
			result.AppendLine(StringTable.Ehr());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eii());
			result.AppendLine(StringTable.EhY());
			result.AppendLine(StringTable.EiJ());
			result.AppendLine(StringTable.Eij());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIg());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIH());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiK());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIg());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIH());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			result.AppendLine(StringTable.Vj());

			result.AppendLine(StringTable.Ehr());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eik());
			result.AppendLine(StringTable.EiL());
			result.AppendLine(StringTable.EhX());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eil());
			result.AppendLine(StringTable.EiM());
			result.AppendLine(StringTable.Eim());
			result.AppendLine(StringTable.EiN());
			result.AppendFormat(StringTable.Ein(), StringTable.bqT());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			result.AppendLine(StringTable.Vj());

			result.AppendLine(StringTable.Ehr());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiO());
			result.AppendLine(StringTable.Eio());
			result.AppendLine(StringTable.EiJ());
			result.AppendLine(StringTable.EiP());
			result.AppendFormat(StringTable.Eip(), StringTable.bqT());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIg());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIH());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			return result.ToString();
		}

		/// <summary>
		/// Two fixed fragments with no data, placed between the amount section and the reference
		/// section.
		/// </summary>
		private static string BuildSeparator()
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.EiQ());
			result.AppendLine(StringTable.Vj());
			return result.ToString();
		}

		/// <summary>
		/// Opens with two formatted lines for reference, date and amount, followed by a fixed block
		/// that takes the bqT value.
		/// </summary>
		private static string BuildReferenceSection(Installment actsReports)
		{
			var result = new StringBuilder();
			// Same genitive month lookup as in BuildHeader: day, month name at index Month-1, then
			// year, with Reference before them as {0}.
			result.AppendFormat(StringTable.Eiq(), actsReports.Reference, actsReports.Date.Day,
				System.Globalization.CultureInfo.GetCultureInfo(StringTable.Pe()).DateTimeFormat.MonthGenitiveNames[actsReports.Date.Month-1],
				actsReports.Date.Year);
			// AppendFormat adds no line break after Eiq, so both formatted strings run together
			// until the Vj line below.
			result.AppendFormat(StringTable.EiR(), actsReports.WholeAmount(), actsReports.CentAmount());
			result.AppendLine(StringTable.Vj());

			result.AppendLine(StringTable.Ehr());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eir());
			result.AppendLine(StringTable.Eio());
			result.AppendLine(StringTable.EiJ());
			result.AppendLine(StringTable.EhY());
			result.AppendFormat(StringTable.EiS(), StringTable.bqT());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIg());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIH());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			return result.ToString();
		}

		/// <summary>
		/// Fixed grid that ignores the installment: heading rows, then a block of identical rows,
		/// then a closing row.
		/// </summary>
		private static string BuildTable()
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.EIR());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.Eis());
			result.AppendLine(StringTable.EiT());
			result.AppendLine(StringTable.Eit());
			result.AppendLine(StringTable.EiU());
			result.AppendLine(StringTable.Eiu());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiV());
			result.AppendLine(StringTable.Eiv());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiW());
			result.AppendLine(StringTable.Eiw());
			result.AppendLine(StringTable.EiX());
			result.AppendLine(StringTable.Eix());
			result.AppendLine(StringTable.EiX());
			result.AppendLine(StringTable.Eix());
			result.AppendLine(StringTable.BoY());

			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EiY());
			result.AppendLine(StringTable.Eiy());
			result.AppendLine(StringTable.EiZ());
			result.AppendLine(StringTable.Eiz());
			result.AppendLine(StringTable.EJA());
			result.AppendLine(StringTable.EJa());
			result.AppendLine(StringTable.EJB());
			result.AppendLine(StringTable.EJb());
			result.AppendLine(StringTable.EJC());
			result.AppendLine(StringTable.BoY());
			// Writes 24 identical rows, each a cJy fragment followed by eight brX pieces; changing
			// the bound changes the number of rows in every report.
			for (var i = 0; i < 24; i++)
			{
				result.AppendLine(StringTable.BoU());
				result.AppendLine(StringTable.cJy());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.brX());
				result.AppendLine(StringTable.BoY());
			}
			// Closing row after the repeated rows, ending with Eic, followed by the BoZ and Vj
			// fragments.
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EJc());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.Eic());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			result.AppendLine(StringTable.Vj());
			return result.ToString();
		}

		/// <summary>
		/// Fixed closing block with no data, appended after BuildTable as the last piece of the
		/// body.
		/// </summary>
		private static string BuildFooter()
		{
			var result = new StringBuilder();
			result.AppendLine(StringTable.Ehr());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.EJD());
			result.AppendLine(StringTable.EJd());
			result.AppendLine(StringTable.EJE());
			result.AppendLine(StringTable.EJe());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoU());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIg());
			result.AppendLine(StringTable.brX());
			result.AppendLine(StringTable.EIH());
			result.AppendLine(StringTable.BoY());
			result.AppendLine(StringTable.BoZ());
			return result.ToString();
		}
	}
}
