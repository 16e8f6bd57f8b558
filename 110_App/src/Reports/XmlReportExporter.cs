/*
 * Builds XML reports from data rows, tables and database lookups, runs each one through an XSLT
 * template and hands the result to DocumentExporter for saving. The public Write methods share one
 * shape: create a document with DocumentExporter.CreateMetadataDocument, get its root, add one
 * element per record through AppendCData, then call SaveTransformed or SaveTransformedToFolder.
 * Both save helpers go through TransformWithTemplate, which loads the template from the
 * application folder; when the template is missing it returns null and nothing is saved. Most
 * writers show a wait cursor and restore it in a finally block, and many catch errors and show
 * them in a dialog instead of rethrowing.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Web;
using System.IO;
using log4net;
using System.Text;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerProcedure;
using System.Xml.Xsl;
using System.Resources;
using System.Globalization;
using Slepov.Russian.СуммаПрописью;
using App.Resources;
namespace Reports
{
	/// <summary>
	/// The class keeps no per-report instance state. Apart from the nested comparer, every member
	/// is static, so each call builds and saves its own document from scratch, and the shared
	/// logger is the only state that outlives a call.
	/// </summary>
	[ComVisible(true)]
	public class XmlReportExporter
	{
        /// <summary>
        /// One logger serves the whole class. Only the two inner catch blocks of
        /// WriteProcedureReport write to it. Those blocks log the failure and carry on with the
        /// next part of the item, instead of showing the exception dialog the other writers use.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(XmlReportExporter));

        /// <summary>
        /// Writes a numbered list of eqb items. The root first gets a fixed heading element (asQ
        /// holding aKh), then one bLb element per item. The number element is always written. Each
        /// other element is added only when its guard call returns false. Any exception is shown in
        /// a dialog and is not rethrown.
        /// </summary>
        public static void WriteCaseEntries(IList items)
		{
			// The wait cursor is set before the try, and the finally block restores it whether the
			// export succeeds or the exception dialog is shown.
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				AppendCData(ref doc, ref root, StringTable.asQ(), StringTable.aKh());
				// The foreach casts every entry of the untyped IList to eqb. An entry of another
				// type throws InvalidCastException, and the outer catch then abandons the whole
				// export.
				foreach (CreditorRegistry.ProcedureHelper.eqb item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLb()));
					// The number is IndexOf plus one, so a list of three items is numbered 1, 2
					// and 3. IndexOf searches from the start for each item, so an item equal to an
					// earlier one repeats that earlier number.
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.i())
					{
						// The text goes through this Replace before the call and through the same
						// Replace again inside AppendCData, so the substitution is applied twice.
						AppendCData(ref doc, ref node, StringTable.bLc(), item.b.Replace(StringTable.bLA(), StringTable.bLa()));
					}
					if (!item.h())
					{
						AppendCData(ref doc, ref node, StringTable.abA(), item.B);
					}
					if (!item.j())
					{
						// ToShortDateString follows the current culture, so the date text in the
						// report changes with the user's regional settings.
						AppendCData(ref doc, ref node, StringTable.abB(), item.C.ToShortDateString());
					}
				}
				// The last argument is the document name. SaveTransformed uses the template name
				// instead when that argument equals string.Empty.
				SaveTransformed(doc, StringTable.bLD(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				// SetProjectError records the exception in the Visual Basic Err object for the
				// dialog call, and ClearProjectError resets it afterwards. Every catch block in
				// the class uses the same pair.
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLd(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Same layout as WriteCaseEntries, but for ewj rows, with bLE as the heading text and bLe
		/// as the template. The element names and guard order match, so a change to the output
		/// shape must be made in both methods.
		/// </summary>
		public static void WriteProcessEntries(IList items)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				AppendCData(ref doc, ref root, StringTable.asQ(), StringTable.bLE());
				foreach (CreditorRegistry.V.ewj item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLb()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.i())
					{
						AppendCData(ref doc, ref node, StringTable.bLc(), item.b.Replace(StringTable.bLA(), StringTable.bLa()));
					}
					if (!item.h())
					{
						AppendCData(ref doc, ref node, StringTable.abA(), item.B);
					}
					if (!item.j())
					{
						AppendCData(ref doc, ref node, StringTable.abB(), item.C.ToShortDateString());
					}
				}
				SaveTransformed(doc, StringTable.bLe(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLF(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes RecordRow items under a caller-supplied title, which goes into a bLf element in
		/// place of a fixed heading. The title must not be null, because Replace is called on it
		/// directly. Each row can add up to four optional elements after its number.
		/// </summary>
		public static void WriteNamedEntries(IList items, string title)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				System.Xml.XmlNode titleNode = doc.CreateElement(StringTable.bLf());
				// The CDATA section is turned into markup with OuterXml and set as the node's
				// InnerXml, so the title ends up as a CDATA child, just as AppendCData builds one.
				titleNode.InnerXml = doc.CreateCDataSection(title.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
				root.AppendChild(titleNode);
				foreach (CreditorRegistry.RecordSet4.RecordRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLb()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.m())
					{
						AppendCData(ref doc, ref node, StringTable.bLG(), item.E.Replace(StringTable.bLA(), StringTable.bLa()));
					}
					if (!item.h())
					{
						AppendCData(ref doc, ref node, StringTable.bLc(), item.b.Replace(StringTable.bLA(), StringTable.bLa()));
					}
					if (!item.g())
					{
						AppendCData(ref doc, ref node, StringTable.bLg(), item.B);
					}
					if (!item.i())
					{
						AppendCData(ref doc, ref node, StringTable.abB(), item.C.ToShortDateString());
					}
				}
				SaveTransformed(doc, StringTable.bLH(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLh(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes loosely typed DataRows whose tables can have different column sets. Before each
		/// read it checks Columns.Contains, so one method serves several table shapes. It saves
		/// with template bLl and passes bLM as the document name, where the other list writers pass
		/// ao().
		/// </summary>
		public static void WriteDataRows(IList rows)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (DataRow row in rows)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLb()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((rows.IndexOf(row) + 1)));
					// The bLI element is always written: with the column value when the read
					// succeeds, and empty when the column is missing or the read fails.
					if (row.Table.Columns.Contains(StringTable.bLI()))
					{
						try
						{
							// Trace for a DBNull cell: Field<string> returns null, Replace inside
							// AppendCData throws before anything is attached, and the catch then
							// writes an empty bLI element in its place.
							AppendCData(ref doc, ref node, StringTable.bLI(), row.Field<System.String>(StringTable.bLI()));
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							AppendCData(ref doc, ref node, StringTable.bLI(), string.Empty);
							ProjectData.ClearProjectError();
						}
					}
					else
					{
						AppendCData(ref doc, ref node, StringTable.bLI(), string.Empty);
					}
					// The bLi column is preferred and is written under the bLc element name. If
					// bLi is missing, bLc is read directly. When neither column exists, Field
					// throws and the outer catch aborts the whole export; a null value aborts it
					// too, because AppendCData calls Replace on it.
					if (row.Table.Columns.Contains(StringTable.bLi()))
					{
						AppendCData(ref doc, ref node, StringTable.bLc(), row.Field<System.String>(StringTable.bLi()));
					}
					else
					{
						AppendCData(ref doc, ref node, StringTable.bLc(), row.Field<System.String>(StringTable.bLc()));
					}
					// Same fallback as above: the bLJ column is stored under the abA element name,
					// and the abA column is read only when bLJ is absent.
					if (row.Table.Columns.Contains(StringTable.bLJ()))
					{
						AppendCData(ref doc, ref node, StringTable.abA(), row.Field<System.String>(StringTable.bLJ()));
					}
					else
					{
						AppendCData(ref doc, ref node, StringTable.abA(), row.Field<System.String>(StringTable.abA()));
					}
					// A missing date column adds no element at all. A present column with DBNull
					// makes Field<DateTime> throw InvalidCastException, and the catch writes an
					// empty element instead.
					if (row.Table.Columns.Contains(StringTable.abB()))
					{
						System.DateTime date = System.DateTime.MinValue;
						try
						{
							date = row.Field<System.DateTime>(StringTable.abB());
							AppendCData(ref doc, ref node, StringTable.abB(), date.ToShortDateString());
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							AppendCData(ref doc, ref node, StringTable.abB(), string.Empty);
							ProjectData.ClearProjectError();
						}
					}
					// Second date column, handled exactly like the first: no element when the
					// column is absent, an empty element when the cell cannot be read as a
					// DateTime.
					if (row.Table.Columns.Contains(StringTable.LocalText701()))
					{
						System.DateTime secondDate = System.DateTime.MinValue;
						try
						{
							secondDate = row.Field<System.DateTime>(StringTable.LocalText701());
							AppendCData(ref doc, ref node, StringTable.LocalText701(), secondDate.ToShortDateString());
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							AppendCData(ref doc, ref node, StringTable.LocalText701(), string.Empty);
							ProjectData.ClearProjectError();
						}
					}
					// Only whether the Guid cell can be read matters, and the value itself is
					// discarded. A readable Guid writes bLk under bLK, an unreadable cell writes
					// bLL, and a missing column writes no bLK element.
					if (row.Table.Columns.Contains(StringTable.bLj()))
					{
						try
						{
							row.Field<System.Guid>(StringTable.bLj());
							AppendCData(ref doc, ref node, StringTable.bLK(), StringTable.bLk());
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							AppendCData(ref doc, ref node, StringTable.bLK(), StringTable.bLL());
							ProjectData.ClearProjectError();
						}
					}
				}
				SaveTransformed(doc, StringTable.bLl(), StringTable.ao(), StringTable.bLM());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLm(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes IncomingMailRow items, with no heading element. Each row gets a number and up to
		/// five optional elements, including two separate short dates (c and D).
		/// </summary>
		public static void WriteDebtEntries(IList items)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				// Rows are numbered by position through IndexOf, and each optional field is
				// written only when its guard call returns false.
				foreach (CreditorRegistry.IncomingMailDataSet.IncomingMailRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLb()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.O())
					{
						AppendCData(ref doc, ref node, StringTable.bLI(), item.b);
					}
					if (!item.P())
					{
						AppendCData(ref doc, ref node, StringTable.bLc(), item.C);
					}
					if (!item.N())
					{
						AppendCData(ref doc, ref node, StringTable.abA(), item.B);
					}
					if (!item.Q())
					{
						AppendCData(ref doc, ref node, StringTable.abB(), item.c.ToShortDateString());
					}
					if (!item.R())
					{
						AppendCData(ref doc, ref node, StringTable.LocalText701(), item.D.ToShortDateString());
					}
				}
				SaveTransformed(doc, StringTable.bLN(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLn(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes DebtorsRow items as bLO elements. There is no IndexOf numbering; the row's own
		/// Sequence value is written instead. The typed IsXNull checks keep null columns out of the
		/// output rather than letting the property getters fail.
		/// </summary>
		public static void WriteStatusEntries(IList items)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (CreditorRegistry.DebtorsDataSet.DebtorsRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLO()));
					if (!item.IsSequenceNull())
					{
						AppendCData(ref doc, ref node, StringTable.bLo(), item.Sequence.ToString());
					}
					if (!item.IsCodeNull())
					{
						AppendCData(ref doc, ref node, StringTable.bLP(), item.Code);
					}
					if (!item.IsNameNull())
					{
						AppendCData(ref doc, ref node, StringTable.bLp(), item.Name);
					}
					if (!item.IsBalanceNull())
					{
						// Balance is formatted with the bLq pattern, which WriteContactEntries and
						// WriteAmountEntries also use for their numeric fields.
						AppendCData(ref doc, ref node, StringTable.bLQ(), item.Balance.ToString(StringTable.bLq()));
					}
					if (!item.IsCreatedDateNull())
					{
						AppendCData(ref doc, ref node, StringTable.bLR(), item.CreatedDate.ToShortDateString());
					}
					if (!item.IsStatusNull())
					{
						// Status 0, 1 and 2 map to bLS, bLs and bLT under the bLr element. Any
						// other value falls through the switch, so no bLr element is written for
						// that row.
						switch (item.Status)
						{
                            case 0: 
                                {
                                    AppendCData(ref doc, ref node, StringTable.bLr(), StringTable.bLS());
                                    break;
                                }
                            case 1: 
                                {
                                    AppendCData(ref doc, ref node, StringTable.bLr(), StringTable.bLs());
                                    break;
                                }
                            case 2: 
                                {
                                    AppendCData(ref doc, ref node, StringTable.bLr(), StringTable.bLT());
                                    break;
                                }
						}
					}
				}
				SaveTransformed(doc, StringTable.bLt(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLU(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes DebtorPropertyRow items with the same bLO element name as WriteStatusEntries and
		/// no running number. Each of the five fields is written only when its guard call returns
		/// false.
		/// </summary>
		public static void WriteContactEntries(IList items)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (CreditorRegistry.o.DebtorPropertyRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLO()));
					if (!item.G())
					{
						AppendCData(ref doc, ref node, StringTable.bLu(), item.B.ToString());
					}
					if (!item.H())
					{
						AppendCData(ref doc, ref node, StringTable.bLV(), item.b);
					}
					if (!item.L())
					{
						AppendCData(ref doc, ref node, StringTable.bLv(), item.d);
					}
					if (!item.K())
					{
						AppendCData(ref doc, ref node, StringTable.bLW(), item.D.ToString(StringTable.bLq()));
					}
					if (!item.M())
					{
						AppendCData(ref doc, ref node, StringTable.bLw(), item.E);
					}
				}
				SaveTransformed(doc, StringTable.bLX(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLx(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes ContactRow items as numbered bLG elements with up to three fields. This method
		/// sets no wait cursor itself, yet its finally block still sets the default cursor.
		/// </summary>
		public static void WriteInvoiceEntries(IList items)
		{
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (CreditorRegistry.BankContactCollection.ContactRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLG()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.ap())
					{
						AppendCData(ref doc, ref node, StringTable.LocalText704(), item.h);
					}
					if (!item.ag())
					{
						AppendCData(ref doc, ref node, StringTable.aiR(), item.D);
					}
					if (!item.aq())
					{
						AppendCData(ref doc, ref node, StringTable.vw(), item.I);
					}
				}
				SaveTransformed(doc, StringTable.bLY(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bLy(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes ItemListRow items as numbered bLZ elements. The amount and notes elements are
		/// written only for rows whose A is not Guid.Empty; other rows carry just the number and
		/// the optional C element.
		/// </summary>
		public static void WriteAmountEntries(IList items)
		{
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (CreditorRegistry.DebtAccount.ItemListRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bLZ()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.af())
					{
						AppendCData(ref doc, ref node, StringTable.Ks(), item.C);
					}
					if (!(item.A == System.Guid.Empty))
					{
						// A d of zero, or a guard returning true, skips akz. Because aky sits
						// inside this branch, aky can appear only when akz does.
						if (!item.ai() && !(item.d == 0))
						{
							AppendCData(ref doc, ref node, StringTable.akz(), item.d.ToString());
							if (!item.aw())
							{
								AppendCData(ref doc, ref node, StringTable.aky(), StringTable.d() + item.k);
							}
						}
						if (!item.aj())
						{
							// Both amounts are formatted with bLq and prefixed with
							// StringTable.d().
							AppendCData(ref doc, ref node, StringTable.bLz(), StringTable.d() + item.E.ToString(StringTable.bLq()));
						}
						if (!item.al())
						{
							AppendCData(ref doc, ref node, StringTable.blA(), StringTable.d() + item.F.ToString(StringTable.bLq()));
						}
						// Each note present is appended with the separator in front, which leaves
						// one extra separator at the start. Example: with a two-character
						// separator and notes X and Y, notes is sep+X+sep+Y, and Mid from position
						// 3 (1-based) gives X+sep+Y.
						string notes = string.Empty;
						string separator = StringTable.Vj();
						if (!item.aq())
						{
							notes = notes + separator + item.h;
						}
						// The three flags add a fixed text only when their guard returns false and
						// the flag is true, so a null flag adds nothing.
						if (!item.an() && item.G)
						{
							notes = notes + separator + StringTable.bla();
						}
						if (!item.ao() && item.g)
						{
							notes = notes + separator + StringTable.blB();
						}
						if (!item.ap() && item.H)
						{
							notes = notes + separator + StringTable.BRQ();
						}
						// CompareString with false compares in binary mode. When no note was
						// added, the aGJ element is skipped entirely rather than written empty.
						if (Operators.CompareString(notes, string.Empty, false) != 0)
						{
							AppendCData(ref doc, ref node, StringTable.aGJ(), Strings.Mid(notes, separator.Length + 1));
						}
					}
				}
				SaveTransformed(doc, StringTable.blb(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.blC(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Builds a two-part summary for one procedure: per-category sums, then per-category
		/// amounts, each part followed by a total row. There is no try/catch and no wait cursor, so
		/// exceptions reach the caller. The A[0] lookups throw when the procedure or its debtor has
		/// no rows.
		/// </summary>
		public static void WriteBalanceSummary(System.Guid procedureId)
		{
			System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
			System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
			System.Xml.XmlNode titleNode = doc.CreateElement(StringTable.bLf());
			int totalCount = 0;
			double totalFirst = 0;
			double totalSecond = 0;
			double totalThird = 0;
			double totalFourth = 0;
			double totalAmount = 0;
			// The debtor id is the B field of the procedure's first row. The title is that
			// debtor's name, taken from the first debtor row.
			System.Guid debtorId = DataSync.ProcedureService.LoadByIdentifier(procedureId).A[0].B;
			titleNode.InnerXml = doc.CreateCDataSection(DataAccess.DebtorRepository.LoadDebtorDefault(debtorId).A[0].a.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
			root.AppendChild(titleNode);
			CreditorRegistry.ItemGroup.evw categories = DataAccess.BalanceRepository.LoadById(procedureId, null).A;
			// When no categories exist, a warning is shown and the method returns before saving,
			// and the title already built is discarded.
			if (categories.G == 0)
			{
				AmaCore.MessageDisplay.ShowWarning(null, StringTable.blc());
				return;
			}
			foreach (CreditorRegistry.ItemGroup.AssetCategoryRow category in categories.Rows)
			{
				// Part one skips the three category ids produced by GuidFromLong from the
				// FontSizeSmall, FontSizeNormal and FontSizeLarge settings. The non-short-circuit
				// & evaluates all three comparisons for every category.
				if (category.A != AmaCore.CommonHelpers.GuidFromLong((long)AmaCore.AppConfig.k().FontSizeSmall) & category.A != AmaCore.CommonHelpers.GuidFromLong((long)AmaCore.AppConfig.k().FontSizeNormal) & category.A != AmaCore.CommonHelpers.GuidFromLong((long)AmaCore.AppConfig.k().FontSizeLarge))
				{
					// The rows of each category come from a separate query per category, keyed by
					// procedure id and category id.
					CreditorRegistry.DebtAccount.ewa items = DataAccess.RecordRepository2.LoadMatching(procedureId, category.A).A;
					int count = 0;
					double sumFirst = 0;
					double sumSecond = 0;
					double sumThird = 0;
					double sumFourth = 0;
					// The count comes from items.ae, not from the loop below. Rows whose values
					// are skipped by their guards still count.
					count = items.ae;
					foreach (CreditorRegistry.DebtAccount.ItemListRow item in items.Rows)
					{
						// Each of the four sums skips a row's value when that value's guard
						// returns true, so a missing value counts as nothing rather than failing.
						if (!item.aj())
						{
							sumFirst = sumFirst + item.E;
						}
						if (!item.al())
						{
							sumSecond = sumSecond + item.F;
						}
						if (!item.ak())
						{
							sumThird = sumThird + item.e;
						}
						if (!item.am())
						{
							sumFourth = sumFourth + item.f;
						}
					}
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.blD()));
					AppendCData(ref doc, ref node, StringTable.bld(), category.a);
					AppendCData(ref doc, ref node, StringTable.blE(), Conversions.ToString(count));
					AppendCData(ref doc, ref node, StringTable.ble(), Strings.Format(sumFirst, StringTable.blF()));
					AppendCData(ref doc, ref node, StringTable.blf(), Strings.Format(sumSecond, StringTable.blF()));
					AppendCData(ref doc, ref node, StringTable.blG(), Strings.Format(sumThird, StringTable.blF()));
					AppendCData(ref doc, ref node, StringTable.blg(), Strings.Format(sumFourth, StringTable.blF()));
					// Example: categories with counts 3 and 2 and first sums 100.5 and 20 give a
					// total row with count 5 and first sum 120.5, formatted with the same blF
					// pattern.
					totalCount = totalCount + count;
					totalFirst = totalFirst + sumFirst;
					totalSecond = totalSecond + sumSecond;
					totalThird = totalThird + sumThird;
					totalFourth = totalFourth + sumFourth;
				}
			}
			System.Xml.XmlNode totalNode = root.AppendChild(doc.CreateElement(StringTable.blH()));
			// The total row reuses the category element names, with azg as its name. The template
			// can therefore read a total row the same way as a category row.
			AppendCData(ref doc, ref totalNode, StringTable.bld(), StringTable.azg());
			AppendCData(ref doc, ref totalNode, StringTable.blE(), Conversions.ToString(totalCount));
			AppendCData(ref doc, ref totalNode, StringTable.ble(), Strings.Format(totalFirst, StringTable.blF()));
			AppendCData(ref doc, ref totalNode, StringTable.blf(), Strings.Format(totalSecond, StringTable.blF()));
			AppendCData(ref doc, ref totalNode, StringTable.blG(), Strings.Format(totalThird, StringTable.blF()));
			AppendCData(ref doc, ref totalNode, StringTable.blg(), Strings.Format(totalFourth, StringTable.blF()));
			// totalCount is reset for part two because part one's totals are already written.
			// totalAmount was never used in part one, so it starts at zero.
			totalCount = 0;
			foreach (CreditorRegistry.ItemGroup.AssetCategoryRow category in categories.Rows)
			{
				// Part two includes only the FontSizeSmall and FontSizeNormal ids. A category with
				// the FontSizeLarge id therefore appears in neither part.
				if (category.A == AmaCore.CommonHelpers.GuidFromLong((long)AmaCore.AppConfig.k().FontSizeSmall) | category.A == AmaCore.CommonHelpers.GuidFromLong((long)AmaCore.AppConfig.k().FontSizeNormal))
				{
					CreditorRegistry.DebtAccount.ewa items = DataAccess.RecordRepository2.LoadMatching(procedureId, category.A).A;
					int count = 0;
					double amount = 0;
					count = items.ae;
					foreach (CreditorRegistry.DebtAccount.ItemListRow item in items.Rows)
					{
						// Only K is summed here. A row whose guard returns true adds nothing,
						// while items.ae still counts it.
						if (!item.av())
						{
							amount = amount + item.K;
						}
					}
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.blh()));
					// Here the category name goes through Replace before AppendCData. In part one
					// the raw name is passed.
					AppendCData(ref doc, ref node, StringTable.bld(), category.a.Replace(StringTable.bLA(), StringTable.bLa()));
					AppendCData(ref doc, ref node, StringTable.blE(), Conversions.ToString(count));
					AppendCData(ref doc, ref node, StringTable.bLQ(), Strings.Format(amount, StringTable.blF()));
					totalCount = totalCount + count;
					totalAmount = totalAmount + amount;
				}
			}
			// The variable is reused, and the first total node stays in the document. The second
			// total row gets the blI element name, the name azg, and the combined count and
			// amount.
			totalNode = root.AppendChild(doc.CreateElement(StringTable.blI()));
			AppendCData(ref doc, ref totalNode, StringTable.bld(), StringTable.azg());
			AppendCData(ref doc, ref totalNode, StringTable.blE(), Conversions.ToString(totalCount));
			AppendCData(ref doc, ref totalNode, StringTable.bLQ(), Strings.Format(totalAmount, StringTable.blF()));
			SaveTransformed(doc, StringTable.bli(), StringTable.ao(), StringTable.ao());
		}

		/// <summary>
		/// Writes ContactRow items as numbered bjn elements: an address composed by
		/// AddressRepository.FormatWithParts, plus the D and G fields, each written only when its
		/// guard call returns false.
		/// </summary>
		public static void WriteServiceEntries(IList items)
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (CreditorRegistry.BankContactCollection.ContactRow item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bjn()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.ad())
					{
						AppendCData(ref doc, ref node, StringTable.blJ(), DataAccess.AddressRepository.FormatWithParts(item));
					}
					if (!item.ag())
					{
						AppendCData(ref doc, ref node, StringTable.aiR(), item.D);
					}
					if (!item.am())
					{
						AppendCData(ref doc, ref node, StringTable.blj(), item.G);
					}
				}
				SaveTransformed(doc, StringTable.blK(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.blk(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}
		/// <summary>
		/// Типовая надпись на конверте
		/// </summary>
		/// <param name="items"></param>
		public static void WriteProcedureReport(List<CreditorRegistry.z.ext> items)
		{
			// An empty list or a null first element shows a warning. Note that
			// this check is outside the try block.
			if (items.Count == 0 || Information.IsNothing(items[0]))
			{
				AmaCore.MessageDisplay.ShowWarning(null, StringTable.blL());
				return;
			}
			// The wait cursor is set only after the empty check, so the early return never changes
			// the cursor.
			Cursor.Current = Cursors.WaitCursor;
			// All lookups are loaded once before the loop: contacts keyed by A (used for both the
			// court and the bank), managers keyed by Column01, all accounts and all meetings.
			// ToDictionary throws on duplicate keys, and these loads run before the try, so such
			// errors reach the caller without the dialog.
			Dictionary<System.Guid, CreditorRegistry.BankContactCollection.ContactRow> contacts = DataAccess.AddressRepository.LoadByFilter(StringTable.ao(), (IDbTransaction)null).A.ToDictionary(contact => contact.A, contact => contact);
			Dictionary<System.Guid, CreditorRegistry.ManagerDataSet.ManagerRow> managers = DataAccess.DebtorRepository2.A((IDbTransaction)null).A.ToDictionary(manager => manager.Column01, manager => manager);
			CreditorRegistry.AccountSet accounts = DataAccess.EntryRepository.LoadAll();
			DataSync.t meetings = AppointmentSync.BulletinRepository.FetchAllBulletins();
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (var item in items)
				{
					// Each item becomes a numbered bll element, the same element name
					// AppendProcedureSchedule uses for its procedure nodes.
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bll()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.z())
					{
						AppendCData(ref doc, ref node, StringTable.aOi(), item.h);
					}
					if (!item.n())
					{
						AppendCData(ref doc, ref node, StringTable.blM(), item.i);
					}
					// The debtor is queried per item. FirstOrDefault tolerates a missing debtor,
					// and the address is written only when the joined parts are not blank.
					DataSync.DebtorTable.DebtorRow debtor = DataAccess.DebtorRepository.LoadDebtorDefault(item.A).A.FirstOrDefault();
					if (debtor != null)
					{
						string address = AmaCore.TextUtils.JoinParts(debtor.h, debtor.I, debtor.i, debtor.J, AmaCore.TextUtils.JoinMode.Standard);
						if (!string.IsNullOrWhiteSpace(address))
						{
							AppendCData(ref doc, ref node, StringTable.WD(), address);
						}
					}
					if (!item.o())
					{
						AppendCData(ref doc, ref node, StringTable.LocalText702(), item.C);
					}
					if (!item.q())
					{
						AppendCData(ref doc, ref node, StringTable.aiJ(), item.D);
					}
					if (!item.p())
					{
						AppendCData(ref doc, ref node, StringTable.LocalText703(), item.c);
					}
					if (!item.u())
					{
						AppendCData(ref doc, ref node, StringTable.blm(), item.F);
					}
					if (!item.w())
					{
						AppendCData(ref doc, ref node, StringTable.vm(), item.G.ToString(StringTable.zI()));
					}
					if (!item.x())
					{
						AppendCData(ref doc, ref node, StringTable.vo(), item.g.ToString(StringTable.zI()));
					}
					if (!item.y())
					{
						AppendCData(ref doc, ref node, StringTable.aoj(), item.H.ToString(StringTable.zI()));
					}
					// A new finish repository is created for each item, and the finish model is
					// looked up by item.a.
					App.Browser.ManagerProcedureFinishRepository finishRepository = new App.Browser.ManagerProcedureFinishRepository();
					var ProcedureResult = finishRepository.GetFinishModel(item.a);
					// A finish model that exists with a status other than notexist writes a date
					// under blN. An unset ResolutionDate (DateTime.MinValue) falls back to
					// CourtDate, so only one of the two dates is ever written.
					if (ProcedureResult != null && (enumProcedureFinishStatus?)ProcedureResult.ProcedureFinishStatus != enumProcedureFinishStatus.notexist)
					{
						var ProcedureDate = (ProcedureResult.ResolutionDate == System.DateTime.MinValue)
							? ProcedureResult.CourtDate
							: ProcedureResult.ResolutionDate;
						AppendCData(ref doc, ref node, StringTable.blN(), ProcedureDate.ToString(StringTable.ci()));
					}
					else if (!item.t())
					{
						AppendCData(ref doc, ref node, StringTable.blN(), Conversions.ToString(Interaction.IIf(item.e, StringTable.lf(), StringTable.le())));
					}
					if (!item.aa())
					{
						CreditorRegistry.BankContactCollection.ContactRow court = null;
						// TryGetValue leaves court null when item.I is not a loaded contact, and
						// the court element is then skipped.
						contacts.TryGetValue(item.I, out court);
						if (court != null)
						{
							// The x field is used when it is not empty, otherwise h. IIf evaluates
							// both arguments, so both fields are read either way.
							string courtName = Conversions.ToString(Interaction.IIf(!string.IsNullOrEmpty(court.x), court.x, court.h));
							AppendCData(ref doc, ref node, StringTable.BBS(), courtName);
						}
					}
					if (!item.v()) {
						CreditorRegistry.ManagerDataSet.ManagerRow manager = null;
						managers.TryGetValue(item.f, out manager);
						if (manager != null) {
							string lastName = string.Empty;
							string firstName = string.Empty;
							string middleName = string.Empty;
							// A missing name part becomes an empty string. FormatNameInitials
							// receives the parts as last, middle and first, in that order.
							if (!manager.IsColumn02Null()) {
								lastName = manager.Column02;
							}
							if (!manager.IsColumn03Null()) {
								firstName = manager.Column03;
							}
							if (!manager.IsColumn04Null()) {
								middleName = manager.Column04;
							}
							string managerName = AmaCore.TextUtils.FormatNameInitials(lastName, middleName, firstName);
							AppendCData(ref doc, ref node, StringTable.bln(), managerName);
						}
					}
					// Failures in the account block are logged with blQ and do not stop the item.
					// The meeting block below still runs, and the loop moves on to the next item.
					try
					{
						// Picks the first account whose a matches item.A and whose C flag is true.
						// The & operator evaluates both sides for every entry.
						CreditorRegistry.AccountSet.AccountEntry account = accounts.A.FirstOrDefault(entry => entry.a == item.A & entry.C);
						if (account != null)
						{
							CreditorRegistry.BankContactCollection.ContactRow bank = null;
							contacts.TryGetValue(account.b, out bank);
							if (bank != null)
							{
								// The bank name is x when the Bv() guard returns false, otherwise
								// b.
								if (!bank.Bv())
								{
									AppendCData(ref doc, ref node, StringTable.blO(), bank.x);
								}
								else
								{
									AppendCData(ref doc, ref node, StringTable.blO(), bank.b);
								}
							}

							if (!account.O())
							{
								AppendCData(ref doc, ref node, StringTable.blo(), account.B);
							}

							// History is loaded per item. Every event whose lowercased A equals
							// blP and whose E() is false adds its own blp element, so an item can
							// carry several.
							var historyEvents = AppointmentSync.AccountRepository2.LoadSummary(item.a);
							foreach (var historyEvent in historyEvents.A)
							{
								if (historyEvent.A.ToLower() == StringTable.blP() & !historyEvent.E())
								{
									AppendCData(ref doc, ref node, StringTable.blp(), historyEvent.a.ToString(StringTable.CachedString1033()));
								}
							}
						}
					}
					catch (Exception ex)
					{
						ProjectData.SetProjectError(ex);
						_log.ErrorFormat(StringTable.blQ(), ex);
						ProjectData.ClearProjectError();
					}
					try
					{
						// Keeps meetings of this item where n() is false and B is now or later,
						// then takes the earliest by B. Example: meetings yesterday, in 3 days and
						// in 10 days select the one in 3 days.
						var ExBankrot = from HismodelTable in meetings.A where HismodelTable.n() == false && HismodelTable.a == item.a && System.DateTime.Compare(HismodelTable.B, System.DateTime.Now) >= 0 select HismodelTable;
						var ExBankrotOne = ExBankrot.OrderBy(HismodelTable => HismodelTable.B).ToList().FirstOrDefault();
						if (ExBankrotOne != null)
						{
							System.Text.StringBuilder ExBR = new System.Text.StringBuilder();
							ExBR.Append(ExBankrotOne.B.ToString(StringTable.BT()));
							// The text is the date in BT() format, then a type text chosen by H (2
							// gives blq, 3 gives blS, 1 or 4 gives bls, 0 gives blT), then blR or
							// blr chosen by J. Any other H leaves the date alone.
							switch (ExBankrotOne.H)
							{
								case 2:
									ExBR.Append(StringTable.blq());
									if (ExBankrotOne.J)
									{
										ExBR.Append(StringTable.blR());
									}
									else
									{
										ExBR.Append(StringTable.blr());
									}
									break;
								case 3:
									ExBR.Append(StringTable.blS());
									if (ExBankrotOne.J)
									{
										ExBR.Append(StringTable.blR());
									}
									else
									{
										ExBR.Append(StringTable.blr());
									}
									break;
								case 1:
								case 4:
									ExBR.Append(StringTable.bls());
									if (ExBankrotOne.J)
									{
										ExBR.Append(StringTable.blR());
									}
									else
									{
										ExBR.Append(StringTable.blr());
									}
									break;
								case 0:
									ExBR.Append(StringTable.blT());
									if (ExBankrotOne.J)
									{
										ExBR.Append(StringTable.blR());
									}
									else
									{
										ExBR.Append(StringTable.blr());
									}
									break;
							}
							AppendCData(ref doc, ref node, StringTable.blt(), ExBR.ToString());
						}
					}
					catch (Exception ex)
					{
						ProjectData.SetProjectError(ex);
						_log.ErrorFormat(StringTable.blU(), ex);
						ProjectData.ClearProjectError();
					}
				}
				// The batch is written through SaveTransformedToFolder, which builds a
				// time-stamped name, not through SaveTransformed.
				SaveTransformedToFolder(doc, StringTable.blu(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.blV(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Builds a calendar plus a per-procedure meeting schedule. There is no catch block, so
		/// exceptions propagate after the finally block restores the cursor. The cursor is back to
		/// default before SaveTransformed runs.
		/// </summary>
		public static void WriteSummaryDocument(System.Guid procedureId, bool filter)
		{
			Cursor.Current = Cursors.WaitCursor;
			System.Xml.XmlDocument doc;
			try
			{
				doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				DocumentExporter.GetDocumentRoot(ref doc);
				// The XmlDocument indexer returns the first child element of the document node
				// with that name. It therefore finds the document element only when its name
				// matches blv.
				System.Xml.XmlElement element = doc[StringTable.blv()];
				// BuildCalendar(28) covers 29 days, today through 28 days ahead, because its loop
				// bound is inclusive.
				XmlHelper.AppendElement(doc, element, StringTable.blW(), BuildCalendar(28), true);
				// The schedule is prepended, so it comes before the calendar element in the output
				// even though it is added later.
				AppendProcedureSchedule(procedureId, doc, filter);
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
			SaveTransformed(doc, StringTable.blw(), StringTable.ao(), StringTable.ao());
		}

		/// <summary>
		/// Adds one bll element per procedure, labelled by the Ks attribute (e, LocalText487 and E
		/// concatenated), and one blx child per meeting. Meetings are queried separately for each
		/// procedure, by IdentifierValue4 at Stage0.
		/// </summary>
		private static void AppendProcedureSchedule(System.Guid procedureId, System.Xml.XmlDocument doc, bool filter)
		{
			CreditorRegistry.ManagerProcedureDataSet procedures = DataSync.ProcedureService.LoadFiltered(procedureId, filter, null);
			System.Xml.XmlElement scheduleElement = doc.CreateElement(StringTable.blX());
			foreach (CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
			{
				System.Xml.XmlElement procedureElement = doc.CreateElement(StringTable.bll());
				procedureElement.SetAttribute(StringTable.Ks(), procedure.e + StringTable.LocalText487() + procedure.E);
				DataSync.t meetings = AppointmentSync.BulletinRepository.FetchByMeetingType(procedure.IdentifierValue4, AppointmentSync.ProcedureStage.Stage0);
				foreach (DataSync.t.CreditorMeetingRow meeting in meetings.A)
				{
					System.Xml.XmlElement meetingElement = doc.CreateElement(StringTable.blx());
					// The time and date attributes use current-culture short formats, so their
					// text depends on the user's regional settings.
					meetingElement.SetAttribute(StringTable.blY(), meeting.B.ToShortTimeString());
					meetingElement.SetAttribute(StringTable.bly(), meeting.B.ToShortDateString());
					procedureElement.AppendChild(meetingElement);
				}
				scheduleElement.AppendChild(procedureElement);
			}
			// PrependChild puts the finished schedule first under the document element.
			doc.DocumentElement.PrependChild(scheduleElement);
		}

		/// <summary>
		/// Returns a text fragment covering days + 1 consecutive dates from today. The fragment
		/// opens a month header, marks each date as weekend (bMa) or weekday (bMB) followed by bMb,
		/// and closes and reopens the header at each month change.
		/// </summary>
		private static string BuildCalendar(int days)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();

			System.DateTime current = System.DateTime.Today;
			System.DateTime previous = System.DateTime.Today;
			builder.Append(StringTable.blZ());
			builder.Append(current.ToString(StringTable.BNI()));
			builder.Append(StringTable.blz());

			// previous starts equal to current, so the first pass does not emit a second header
			// for the month already opened.
			previous = current;

			// Both ends are inclusive: with days = 28, index runs 0 to 28. Example: starting on 20
			// January gives 20 January to 17 February, with a bMA plus a new header emitted before
			// 1 February.
			for (int last = days, index = 0; index <= last; index ++)
			{
				if (current.Month != previous.Month)
				{
					builder.Append(StringTable.bMA());
					builder.Append(StringTable.blZ());
					builder.Append(current.ToString(StringTable.BNI()));
					builder.Append(StringTable.blz());
				}
				// The non-short-circuit | tests both conditions. Saturday and Sunday get the bMa
				// prefix.
				if (current.DayOfWeek == System.DayOfWeek.Saturday | current.DayOfWeek == System.DayOfWeek.Sunday)
				{
					builder.Append(StringTable.bMa());
				}
				else
				{
					builder.Append(StringTable.bMB());
				}
				builder.Append(current.ToShortDateString());
				builder.Append(StringTable.bMb());

				// previous must be updated before current advances, so the next pass compares each
				// date with the one before it.
				previous = current;
				current = current.AddDays(1);
			}

			// Closes the last open month, so every header has a matching bMA.
			builder.Append(StringTable.bMA());
			return builder.ToString();
		}

		/// <summary>
		/// Writes eth rows as numbered bMC elements with several optional fields and a count of
		/// qualifying documents. Errors are shown in the bMf dialog.
		/// </summary>
		public static void WriteRecordDetails(IList items)
		{
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (CreditorRegistry.M.eth item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bMC()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					if (!item.Z())
					{
						AppendCData(ref doc, ref node, StringTable.blM(), item.d);
					}
					if (!item.aB())
					{
						AppendCData(ref doc, ref node, StringTable.blm(), item.e);
					}
					if (!item.aC())
					{
						AppendCData(ref doc, ref node, StringTable.bMc(), item.F);
					}
					if (!item.aF())
					{
						// The g value is cast to int, so the number is written rather than a name.
						AppendCData(ref doc, ref node, StringTable.bMD(), Conversions.ToString((int)item.g));
					}
					if (!item.aG())
					{
						AppendCData(ref doc, ref node, StringTable.bMd(), Conversions.ToString(Interaction.IIf(item.H, StringTable.lf(), StringTable.le())));
					}
					if (!item.aE())
					{
						AppendCData(ref doc, ref node, StringTable.bME(), item.G.ToString());
					}
					// Documents are loaded only when both guard calls return false. The & operator
					// evaluates both calls, and one query runs per row.
					if (!item.U() & !item.V())
					{
						CreditorRegistry.DocumentDataSet documents = DataAccess.PageGateway.LoadPagesByTwoIds(item.B, item.b);
						int documentCount = 0;
						foreach (CreditorRegistry.DocumentDataSet.DocumentRow document in documents.DocumentTable)
						{
							// Rows with a null Position are skipped even when Locked. Example:
							// positions 1, 3 (locked), null (locked) and 2 give a count of 3.
							if (!document.IsPositionNull())
							{
								if (document.Position == 1 || document.Position == 2 || document.Locked)
								{
									documentCount = documentCount + 1;
								}
							}
						}
						AppendCData(ref doc, ref node, StringTable.bMe(), documentCount.ToString());
					}
				}
				SaveTransformed(doc, StringTable.bMF(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bMf(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes a deadline list plus one summary node, all keyed from the table's first row. An
		/// empty table still saves an empty document. Any other rows are not read, and errors share
		/// the bMf dialog with WriteRecordDetails.
		/// </summary>
		public static void WriteFamilySection(System.Data.DataTable table)
		{
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				if (table.Rows.Count > 0)
				{
					// The first row must be an eth row. Any other row type throws
					// InvalidCastException, and the export ends in the dialog.
					CreditorRegistry.M.eth first = ((CreditorRegistry.M.eth)table.Rows[0]);
					App.Data4.A schedule = DataSync.ScheduleRepository.LoadByKeys(first.A, first.B, first.a);
					// A[0] throws when no booking matches the first row's keys, which aborts the
					// whole export.
					CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = DataSync.ProcedureService.LoadBooking(first.A, first.B, first.a).A[0];
					int number = 1;
					// Deadlines are numbered from 1 in schedule order. Each one triggers its own
					// process query, which also uses A[0].
					foreach (var deadline in schedule.amdn)
					{
						var process = AppointmentSync.ProcessRepository.GetById(deadline.b).A[0];
						System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bMC()));
						AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString(number));
						AppendCData(ref doc, ref node, StringTable.bMc(), AmaCore.TextUtils.NormalizeSeparator(process.C));

						string deadlineText = string.Empty;
						deadlineText += DataSync.ScheduleRepository.FormatDeadlineWithName(deadline, procedure, ref deadlineText);

						AppendCData(ref doc, ref node, StringTable.bMG(), deadlineText);
						DataSync.ReportDataSet actions = AppointmentSync.ActionRepository.FindAction(procedure.IdentifierValue4, deadline.b, null);
						// The action date is written only when at least one action exists and the
						// first one's G() returns false.
						if (actions.A.E > 0 && actions.A[0].G() == false)
						{
							AppendCData(ref doc, ref node, StringTable.bMg(), actions.A[0].C.ToShortDateString());
						}
						if (!process.o())
						{
							AppendCData(ref doc, ref node, StringTable.bMH(), process.d);
						}
						number = number + 1;
					}

					// The summary node is appended after every deadline node, so templates find it
					// last under the root.
					System.Xml.XmlNode summaryNode = root.AppendChild(doc.CreateElement(StringTable.bMh()));
					DataSync.DebtorTable.DebtorRow debtor = DataAccess.DebtorRepository.LoadDebtorDefault(procedure.B).A[0];
					AppendCData(ref doc, ref summaryNode, StringTable.blM(), debtor.B);
					string debtorAddress = AmaCore.TextUtils.JoinParts(debtor.h, debtor.I, debtor.i, debtor.J, AmaCore.TextUtils.JoinMode.Standard);
					CreditorRegistry.RecordSet2.ProcedureTypeRecord procedureType = DataSync.RecordQueries.LoadByIdInTransaction(procedure.a, null, null).A[0];
					AppendCData(ref doc, ref summaryNode, StringTable.bMI(), procedureType.c);
					// Matches when either the active id or procedure.a equals the Secondary or b
					// ownership guid. FindActiveId runs a separate lookup for each of its two
					// comparisons.
					if (DataSync.ProcedureService.FindActiveId(procedure.a) == App.Data4.RecordHelper.GetEnumGuid(App.Data4.RecordHelper.OwnershipType2.Secondary) || procedure.a == App.Data4.RecordHelper.GetEnumGuid(App.Data4.RecordHelper.OwnershipType2.Secondary) || DataSync.ProcedureService.FindActiveId(procedure.a) == App.Data4.RecordHelper.GetEnumGuid(App.Data4.RecordHelper.OwnershipType2.b) || procedure.a == App.Data4.RecordHelper.GetEnumGuid(App.Data4.RecordHelper.OwnershipType2.b))
					{
						AppendCData(ref doc, ref summaryNode, StringTable.bMi(), StringTable.bMJ());
					}
					else
					{
						AppendCData(ref doc, ref summaryNode, StringTable.bMi(), StringTable.LocalText545());
					}
					AppendCData(ref doc, ref summaryNode, StringTable.bMj(), debtorAddress);
					AppendCData(ref doc, ref summaryNode, StringTable.blm(), procedure.D);
					// The court comes from a direct key lookup, and A[0] throws when
					// IdentifierValue2 matches no contact.
					CreditorRegistry.BankContactCollection.ContactRow court = DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0];
					AppendCData(ref doc, ref summaryNode, StringTable.bMK(), court.b);
					if (!procedure.Bj())
					{
						AppendCData(ref doc, ref summaryNode, StringTable.BPR(), Conversions.ToString(procedure.DateValue1));
					}
					if (!procedure.Bf())
					{
						AppendCData(ref doc, ref summaryNode, StringTable.bMk(), procedure.f);
					}
					if (!procedure.IsColumn14Null())
					{
						AppendCData(ref doc, ref summaryNode, StringTable.bML(), procedure.TextValue5);
					}
					// DateValue2 is written without any guard, while DateValue1 above is guarded
					// by Bj(). Both go through Conversions.ToString.
					AppendCData(ref doc, ref summaryNode, StringTable.vo(), Conversions.ToString(procedure.DateValue2));
					AppendCData(ref doc, ref summaryNode, StringTable.co(), AmaCore.TextUtils.FormatPersonName(procedure.b, procedure.c, procedure.C));
				}
				SaveTransformed(doc, StringTable.bMl(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bMf(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes one debtor's details through AppendDebtorDetails. There is no catch block, so
		/// lookup errors reach the caller after the finally block restores the cursor.
		/// </summary>
		public static void WriteDebtorSummary(System.Guid debtorId)
		{
			Cursor.Current = Cursors.WaitCursor;
			System.Xml.XmlDocument doc;
			try
			{
				doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				AppendDebtorDetails(ref doc, ref root, debtorId);
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
			SaveTransformed(doc, StringTable.arJ(), StringTable.ao(), StringTable.ao());
		}

		/// <summary>
		/// Writes debtors sorted by name and numbered 1, 2, 3 in sorted order, with B and i as
		/// optional fields. The result is saved through SaveTransformedToFolder.
		/// </summary>
		public static void WriteSortedItems(DataSync.DebtorTable debtors)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				// Sorting a list copy leaves the table's own row order untouched.
				List<DataSync.DebtorTable.DebtorRow> sorted = debtors.A.ToList();
				sorted.Sort(new NameComparer());
				int number = 1;
				foreach (DataSync.DebtorTable.DebtorRow debtor in sorted)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bMM()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString(number));
					if (!debtor.ap())
					{
						AppendCData(ref doc, ref node, StringTable.bMm(), debtor.B);
					}
					if (!debtor.Be())
					{
						AppendCData(ref doc, ref node, StringTable.blj(), debtor.i);
					}
					number = number + 1;
				}
				SaveTransformedToFolder(doc, StringTable.bMN(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bMn(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Writes one contact's fields directly under the root, with no per-record element, and
		/// saves with template tH. A missing contact still saves a document holding only the
		/// metadata root. There is no catch block.
		/// </summary>
		public static void WriteDebtDetails(System.Guid contactId)
		{
			Cursor.Current = Cursors.WaitCursor;
			System.Xml.XmlDocument doc;
			try
			{
				CreditorRegistry.BankContactCollection contacts = DataAccess.AddressRepository.LoadByKey(contactId, null, null);
				doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				if (contacts.A.ab > 0)
				{
					CreditorRegistry.BankContactCollection.ContactRow contact = contacts.A[0];
					if (!contact.ad())
					{
						AppendCData(ref doc, ref root, StringTable.blJ(), DataAccess.AddressRepository.FormatWithParts(contact));
					}
					if (!contact.Bt())
					{
						AppendCData(ref doc, ref root, StringTable.bMO(), contact.w);
					}
					// Contacts whose a equals the Person2 group guid get bMo under vy; every other
					// contact gets bMP.
					if (contact.a == App.Data4.RecordHelper.GetEnumGuid(App.Data4.RecordHelper.CreditorGroup.Person2))
					{
						AppendCData(ref doc, ref root, StringTable.vy(), StringTable.bMo());
					}
					else
					{
                        AppendCData(ref doc, ref root, StringTable.vy(), StringTable.bMP());
					}
					if (!contact.ar())
					{
						AppendCData(ref doc, ref root, StringTable.LocalText702(), contact.i);
					}
					if (!contact.ak())
					{
						AppendCData(ref doc, ref root, StringTable.bMp(), contact.F);
					}
					if (!contact.al())
					{
						AppendCData(ref doc, ref root, StringTable.bMQ(), contact.f);
					}
					if (!contact.am())
					{
						AppendCData(ref doc, ref root, StringTable.blj(), contact.G);
					}
					if (!contact.an())
					{
						AppendCData(ref doc, ref root, StringTable.acJ(), contact.g);
					}

                    if (!contact.ag())
					{
						AppendCData(ref doc, ref root, StringTable.aiR(), contact.D);
					}
					if (!contact.ai())
					{
						AppendCData(ref doc, ref root, StringTable.aiQ(), contact.E);
					}
					if (!contact.ah())
					{
						AppendCData(ref doc, ref root, StringTable.aiq(), contact.d);
					}
					// The combined element is written only when all three guard calls return
					// false. It joins u, V and v with three fixed texts between them.
					if (!contact.Br() && !contact.Bq() && !contact.Bp())
					{
						AppendCData(ref doc, ref root, StringTable.Bwy(), StringTable.aFk() + contact.u + StringTable.bMq() + contact.V + StringTable.bMR() + contact.v);
					}
					if (!contact.aj())
					{
						AppendCData(ref doc, ref root, StringTable.bMH(), contact.e);
					}

					if (!contact.Bk())
					{
						AppendCData(ref doc, ref root, StringTable.bMr(), contact.S);
					}
					if (!contact.Bl())
					{
						AppendCData(ref doc, ref root, StringTable.bMS(), contact.s);
					}
					if (!contact.Bm())
					{
						AppendCData(ref doc, ref root, StringTable.bMs(), contact.T);
					}
					if (!contact.Bu())
					{
						AppendCData(ref doc, ref root, StringTable.acL(), contact.X);
					}
					// The bank is a second contact found through W. Its h name, and the contact's
					// L field under bMT, are written only when that lookup returns a row.
					if (!contact.Bs())
					{
						CreditorRegistry.BankContactCollection banks = DataAccess.AddressRepository.LoadByKey(contact.W, null, null);
						if (banks.A.ab > 0)
						{
							CreditorRegistry.BankContactCollection.ContactRow bank = banks.A[0];
							AppendCData(ref doc, ref root, StringTable.Bwt(), bank.h);
							if (!contact.aw())
							{
								AppendCData(ref doc, ref root, StringTable.bMT(), contact.L);
							}
						}
					}
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
			SaveTransformed(doc, StringTable.tH(), StringTable.ao(), StringTable.ao());
		}

		/// <summary>
		/// Writes one contact's case fields directly under the root, saved with template tg. Like
		/// WriteDebtDetails, it has no catch block and saves a bare document when the contact is
		/// missing.
		/// </summary>
		public static void WriteCaseDetails(System.Guid contactId)
		{
			Cursor.Current = Cursors.WaitCursor;
			System.Xml.XmlDocument doc;
			try
			{
				CreditorRegistry.BankContactCollection contacts = DataAccess.AddressRepository.LoadByKey(contactId, null, null);
				doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				if (contacts.A.ab > 0)
				{
					CreditorRegistry.BankContactCollection.ContactRow contact = contacts.A[0];
					CreditorRegistry.ControlDataSet controlPersons = AppointmentSync.ControlPersonLoader.LoadByPerson(contact.a, null);
					if (!contact.ap())
					{
						AppendCData(ref doc, ref root, StringTable.Bnq(), contact.h);
					}
					if (!contact.aq())
					{
						AppendCData(ref doc, ref root, StringTable.bMt(), contact.I);
					}
					// The Bwt element is written only when control persons exist. The d flag with
					// both guards false gives bMU+B+bMu+C, the E flag with one guard false gives
					// bMV+B, and any other case gives the StringTable.ao() text.
					if (controlPersons.A.f > 0)
					{
						if (controlPersons.A[0].d && !contact.ac() && !contact.ae())
						{
							AppendCData(ref doc, ref root, StringTable.Bwt(), StringTable.bMU() + contact.B + StringTable.bMu() + contact.C);
						}
						else if (controlPersons.A[0].E && !contact.ac())
						{
							AppendCData(ref doc, ref root, StringTable.Bwt(), StringTable.bMV() + contact.B);
						}
						else
						{
							AppendCData(ref doc, ref root, StringTable.Bwt(), StringTable.ao());
						}
					}
					if (!contact.au())
					{
						AppendCData(ref doc, ref root, StringTable.bMv(), contact.K);
					}
					if (!contact.av())
					{
						AppendCData(ref doc, ref root, StringTable.bMW(), contact.k);
					}
					if (!contact.at())
					{
						AppendCData(ref doc, ref root, StringTable.bMw(), contact.j);
					}
					if (!contact.aw())
					{
						AppendCData(ref doc, ref root, StringTable.bMX(), contact.L);
					}
					if (!contact.Bg())
					{
						AppendCData(ref doc, ref root, StringTable.bMx(), contact.Q);
					}
					if (!contact.ar())
					{
						AppendCData(ref doc, ref root, StringTable.LocalText702(), contact.i);
					}
					if (!contact.@as())
					{
						AppendCData(ref doc, ref root, StringTable.ain(), contact.J);
					}
					if (!contact.ak())
					{
						AppendCData(ref doc, ref root, StringTable.bMp(), contact.F);
					}
					if (!contact.al())
					{
						AppendCData(ref doc, ref root, StringTable.bMQ(), contact.f);
					}
					if (!contact.am())
					{
						AppendCData(ref doc, ref root, StringTable.blj(), contact.G);
					}
					if (!contact.an())
					{
						AppendCData(ref doc, ref root, StringTable.acJ(), contact.g);
					}
					if (!contact.ao())
					{
						AppendCData(ref doc, ref root, StringTable.bMY(), contact.H);
					}
					if (!contact.ag())
					{
						AppendCData(ref doc, ref root, StringTable.aiR(), contact.D);
					}
					if (!contact.ai())
					{
						AppendCData(ref doc, ref root, StringTable.aiQ(), contact.E);
					}
					if (!contact.ah())
					{
						AppendCData(ref doc, ref root, StringTable.aiq(), contact.d);
					}
					if (!contact.aj())
					{
						AppendCData(ref doc, ref root, StringTable.vw(), contact.e);
					}
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
			SaveTransformed(doc, StringTable.tg(), StringTable.ao(), StringTable.ao());
		}

		/// <summary>
		/// Writes elx rows as numbered bMy elements. Enum-backed fields are turned into display
		/// descriptions before writing.
		/// </summary>
		public static void WriteParticipants(IList items)
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				foreach (DataSync.s.elx item in items)
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bMy()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString((items.IndexOf(item) + 1)));
					// B is passed as an enum member name to GetDescriptionByName against
					// RegistryKind. vy is written for every row, with no guard.
					AppendCData(ref doc, ref node, StringTable.vy(), App.Core2.EnumTitles.GetDescriptionByName(item.B, typeof(DataSync.RegistryKind)));
					if (!item.o())
					{
						AppendCData(ref doc, ref node, StringTable.Ks(), item.e);
					}
					if (!item.i())
					{
						AppendCData(ref doc, ref node, StringTable.LocalText702(), item.b);
					}
					if (!item.j())
					{
						AppendCData(ref doc, ref node, StringTable.LocalText703(), item.C);
					}
					if (!item.k())
					{
						// c is converted to a string first, then looked up in ReportState the same
						// way.
						AppendCData(ref doc, ref node, StringTable.CachedString773(), App.Core2.EnumTitles.GetDescriptionByName(Conversions.ToString(item.c), typeof(DataSync.ReportState)));
					}
					if (!item.l())
					{
						AppendCData(ref doc, ref node, StringTable.bMZ(), item.D.ToString());
					}
					if (!item.m())
					{
						AppendCData(ref doc, ref node, StringTable.bMz(), item.d.ToString());
					}
				}
				SaveTransformed(doc, StringTable.bmA(), StringTable.ao(), StringTable.ao());
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				AmaCore.MessageDisplay.ShowExceptionDialog(StringTable.bma(), ex, null);
				ProjectData.ClearProjectError();
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Builds a numbered letter list with a header for one procedure and change row, then saves
		/// it through the given template. When promptForPath is set, the user picks the file name,
		/// and a cancel returns without saving.
		/// </summary>
		public static void WritePaymentSchedule(System.Guid procedureId, CreditorRegistry.ChangeSet.ChangeRow changeRow, string sortExpression, string templateName, string fileName, bool promptForPath, System.Guid documentTypeId, string extension)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				string managerName = string.Empty;
				string procedureTypeName = string.Empty;
				string debtorNameGenitive = string.Empty;
				string debtorName = string.Empty;
				string period = string.Empty;

				int number = 1;
				// A[0] throws when the procedure is unknown.
				var procedure = DataSync.ProcedureService.LoadByIdentifier(procedureId).A[0];
				CreditorRegistry.MailOutDataSet letters = DataAccess.RecordRepository3.LoadByGuidAndRelated(procedureId, changeRow.A);
				// With no letters, the method warns and returns inside the try, so the finally
				// block still restores the cursor.
				if (letters.MailOutTable.aB == 0)
				{
					AmaCore.MessageDisplay.ShowWarning(null, StringTable.bmB());
					return;
				}

                DataSync.DebtorTable debtors = DataAccess.DebtorRepository.LoadDebtorDefault(procedure.B);
				CreditorRegistry.ManagerDataSet managers = DataAccess.DebtorRepository2.B(procedure.A);
				CreditorRegistry.RecordSet2 procedureTypes = DataSync.RecordQueries.LoadByIdInTransaction(procedure.a, null, null);
				if (procedureTypes.A.f > 0)
				{
					procedureTypeName = procedureTypes.A[0].c;
				}
				if (debtors.A.ao > 0)
				{
					var PrincipalData = debtors.A[0];
					// Individual debtors get a full name declined into the genitive case. Other
					// debtors use the trimmed name unchanged.
					if (DataAccess.DebtorRepository.IsIndividualDebtor(PrincipalData))
					{
						debtorNameGenitive = PersonalPropertyReports.DeclensionExtensions.DeclineFullName(DataAccess.FioDeclensionFormatter.DeclineFioInfo(PrincipalData, null, null), OBVEVO.Domain.Declension.Padezh.Genitive);
					}
					else
					{
						debtorNameGenitive = PrincipalData.B.Trim();
					}
					debtorName = PrincipalData.B.Trim();
				}
				if (managers.Managers.RowCount > 0)
				{
					// The manager name joins Column03, Column02 and Column04 in that order with
					// StringTable.d(), and the result is trimmed.
					managerName = Strings.Trim(managers.Managers[0].Column03 + StringTable.d() + managers.Managers[0].Column02 + StringTable.d() + managers.Managers[0].Column04);
				}

				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				// The period text starts with anB and the change date when that date is present.
				// The rest is appended after the letters are scanned.
				if (!changeRow.q())
				{
					period += StringTable.anB() + changeRow.d.ToShortDateString();
					AppendCData(ref doc, ref root, StringTable.bmb(), changeRow.d.ToShortDateString());
				}
				AppendCData(ref doc, ref root, StringTable.bmC(), changeRow.B);
				AppendCData(ref doc, ref root, StringTable.bmc(), debtorName);
				AppendCData(ref doc, ref root, StringTable.bmD(), procedureTypeName);
				AppendCData(ref doc, ref root, StringTable.bmd(), debtorNameGenitive);
				AppendCData(ref doc, ref root, StringTable.bmE(), managerName);
				long minSize = long.MaxValue;
				long maxSize = long.MinValue;
				string maxSubject = StringTable.ao();
                string minSubject = StringTable.ao();
				// Sizes are parsed from the leading number of each Subject before sorting and
				// written into the rows. A sort expression on Size therefore sees the parsed
				// values.
				foreach (CreditorRegistry.MailOutDataSet.MailOutRow letter in letters.MailOutTable)
				{
					if (!letter.IsSubjectNull())
					{
						letter.Size = App.Permissions.ConversionHelper.ParseLeadingLong(letter.Subject);
					}
				}
				// An empty sort expression is replaced by aba before Select is called.
				if (Operators.CompareString(sortExpression, string.Empty, false) == 0)
				{
					sortExpression = StringTable.aba();
				}
				foreach (CreditorRegistry.MailOutDataSet.MailOutRow letter in letters.MailOutTable.Select(StringTable.ao(), sortExpression))
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bme()));
					AppendCData(ref doc, ref node, StringTable.bLC(), Conversions.ToString(number));
					AppendCData(ref doc, ref node, StringTable.bmF(), letter.Sender);
					AppendCData(ref doc, ref node, StringTable.bmf(), letter.Status);
					if (!letter.IsBodyNull())
					{
						AppendCData(ref doc, ref node, StringTable.bLI(), letter.Body);
					}
					if (!letter.IsSubjectNull())
					{
						AppendCData(ref doc, ref node, StringTable.abA(), letter.Subject);
					}
					if (!letter.IsRecipientNull())
					{
						AppendCData(ref doc, ref node, StringTable.bmG(), letter.Recipient);
					}
					if (!letter.IsPriorityNull())
					{
						// Priority is divided by 1000 and written in invariant culture. Example:
						// 2500 becomes 2.5, with a dot whatever the user's locale.
						AppendCData(ref doc, ref node, StringTable.bmg(), (letter.Priority / 1000d).ToString(CultureInfo.InvariantCulture));
					}
					if (!letter.IsDomainNull())
					{
						AppendCData(ref doc, ref node, StringTable.bmH(), letter.Domain);
					}
					// The comparisons are strict, so on equal sizes the first letter in sort order
					// keeps the minimum or maximum.
					if (!letter.IsSizeNull() && minSize > letter.Size)
					{
						minSize = letter.Size;
						minSubject = letter.Subject;
					}
					if (!(letter.IsSizeNull()) && (maxSize < letter.Size))
					{
						maxSize = letter.Size;
						maxSubject = letter.Subject;
					}
					number += 1;
				}
                period += StringTable.bmh();
                // Example: sizes 3, 7 and 5 give bmh, then the subject of size 3, then bmI and the
                // subject of size 7. Equal sizes give only the minimum subject, and no parsed
                // sizes leave bmh alone.
                if (maxSize > long.MinValue && minSize < long.MaxValue)
                {
					period += minSubject;
					if (minSize < maxSize)
					{
						period += StringTable.bmI() + maxSubject;
					}
				}
				AppendCData(ref doc, ref root, StringTable.bmi(), period);


				System.Text.StringBuilder sbNumPages = new System.Text.StringBuilder();
				// number ends one past the last letter, so number - 1 is the letter count. Three
				// letters give 3, and Пропись spells it out in words with feminine gender.
				sbNumPages = Число.Пропись(new decimal(number - 1), РодЧисло.Женский, sbNumPages);
				AppendCData(ref doc, ref root, StringTable.bmJ(), string.Format(StringTable.aLU(), number - 1, sbNumPages.ToString()));

				// This reads the first debtor only when the row-count check used above finds
				// one.
				if (debtors.A.ao > 0)
				{
					AppendCData(ref doc, ref root, StringTable.bmj(), debtors.A[0].h);
				}
				string FileName = AmaCore.CommonHelpers.SanitizeFileName(fileName);
				// When no path is prompted for, the file name is emptied and the save helpers
				// receive an empty name.
				if (promptForPath)
				{
					if (App.Storage.PathHelper2.PromptSavePath(procedure.A, procedure.a, procedure.B, System.Guid.Empty, FileName, ref FileName, StringTable.aKf(), extension) == false)
					{
						return;
					}
					// Only FileName is lowercased before the suffix test, and the BJ() separator
					// plus the extension is appended when missing.
					if (!(FileName.ToLower().EndsWith(StringTable.BJ() + extension)))
					{
						FileName = FileName + StringTable.BJ() + extension;
					}
				}
				else
				{
					FileName = string.Empty;
				}
				// An extension equal to bkJ goes through SaveTransformedToFolder. Every other
				// extension goes through SaveTransformed, which passes ao() as the document name.
				if (Operators.CompareString(extension, StringTable.bkJ(), false) == 0)
				{
					SaveTransformedToFolder(doc, templateName, FileName);
				}
				else
				{
					SaveTransformed(doc, templateName, FileName, StringTable.ao());
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Same letter list as WritePaymentSchedule, but driven by a record id. It takes its title
		/// from a parameter, writes the plain debtor name for both name elements, and omits the
		/// status, priority and domain fields.
		/// </summary>
		public static void WriteCourtOrderSchedule(System.Guid procedureId, System.Guid recordId, string sortExpression, string title, string templateName, string fileName, bool promptForPath, System.Guid documentTypeId, string extension)
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				var procedure = DataSync.ProcedureService.LoadByIdentifier(procedureId).A[0];
				string managerName = string.Empty;
				string procedureTypeName = string.Empty;
				string debtorName = string.Empty;
				string period = string.Empty;
				CreditorRegistry.ChangeSet changes = AppointmentSync.RecordRepository2.SelectByIds(procedureId, recordId);
				if (changes.A.k == 0)
				{
					// The cursor is reset before the warning; the finally block resets it again on
					// return.
					Cursor.Current = Cursors.Default;
					AmaCore.MessageDisplay.ShowWarning(null, StringTable.bmB());
					return;
				}
				CreditorRegistry.RecordSet2 procedureTypes = DataSync.RecordQueries.LoadByIdInTransaction(procedure.a, null, null);
				if (procedureTypes.A.f > 0)
				{
					procedureTypeName = procedureTypes.A[0].c;
				}
                DataSync.DebtorTable debtors = DataAccess.DebtorRepository.LoadDebtorDefault(procedure.B);
				if (debtors.A.ao > 0)
				{
					debtorName = debtors.A[0].B.Trim();
				}
				CreditorRegistry.ManagerDataSet managers = DataAccess.DebtorRepository2.B(procedure.A);
				if (managers.Managers.RowCount > 0)
				{
					managerName = Strings.Trim(managers.Managers[0].Column03 + StringTable.d() + managers.Managers[0].Column02 + StringTable.d() + managers.Managers[0].Column04);
				}
				System.Xml.XmlDocument doc = DocumentExporter.CreateMetadataDocument(StringTable.ao(), default(System.Guid));
				System.Xml.XmlNode root = DocumentExporter.GetDocumentRoot(ref doc);
				CreditorRegistry.ChangeSet.ChangeRow change = changes.A[0];
				if (!change.q()) {
					period += StringTable.anB() + change.d.ToShortDateString();
					AppendCData(ref doc, ref root, StringTable.bmb(), change.d.ToShortDateString());
				}
				AppendCData(ref doc, ref root, StringTable.bmC(), title);
				AppendCData(ref doc, ref root, StringTable.bmc(), debtorName);
				AppendCData(ref doc, ref root, StringTable.bmD(), procedureTypeName);
				AppendCData(ref doc, ref root, StringTable.bmd(), debtorName);
				AppendCData(ref doc, ref root, StringTable.bmE(), managerName);
				long minSize = long.MaxValue;
				long maxSize = long.MinValue;
                string maxSubject = StringTable.ao();
				string minSubject = StringTable.ao();
				// Letters are loaded by the procedure's IdentifierValue4 and the record id,
				// whereas WritePaymentSchedule passes the procedure id itself.
				CreditorRegistry.MailOutDataSet letters = DataAccess.RecordRepository3.LoadByGuidAndRelated(procedure.IdentifierValue4, recordId);
                foreach (CreditorRegistry.MailOutDataSet.MailOutRow letter in letters.MailOutTable)
				{
					if (!letter.IsSubjectNull())
					{
						letter.Size = App.Permissions.ConversionHelper.ParseLeadingLong(letter.Subject);
					}
				}
				int number = 1;
				// Unlike WritePaymentSchedule, the sort expression is passed to Select exactly as
				// given, with no default.
				foreach (CreditorRegistry.MailOutDataSet.MailOutRow letter in letters.MailOutTable.Select(StringTable.ao(), sortExpression))
				{
					System.Xml.XmlNode node = root.AppendChild(doc.CreateElement(StringTable.bme()));
					AppendCData(ref doc, ref node, StringTable.bLC(), number.ToString());
					AppendCData(ref doc, ref node, StringTable.bmF(), letter.Sender);
					if (!letter.IsBodyNull())
					{
						AppendCData(ref doc, ref node, StringTable.bLI(), letter.Body);
					}
					if (!letter.IsSubjectNull())
					{
						AppendCData(ref doc, ref node, StringTable.abA(), letter.Subject);
					}
					if (!letter.IsRecipientNull())
					{
						AppendCData(ref doc, ref node, StringTable.bmG(), letter.Recipient);
					}
					if (!letter.IsSizeNull() && minSize > letter.Size)
					{
						minSize = letter.Size;
						minSubject = letter.Subject;
					}
					if (!letter.IsSizeNull() && maxSize < letter.Size)
					{
						maxSize = letter.Size;
						maxSubject = letter.Subject;
					}
					number = number + 1;
				}
				period += StringTable.bmh();
				if (maxSize > long.MinValue && minSize < long.MaxValue)
				{
					period += minSubject;
					if (minSize < maxSize)
					{
						period += StringTable.bmI() + maxSubject;
					}
				}
				AppendCData(ref doc, ref root, StringTable.bmi(), period);

				System.Text.StringBuilder sbNumPages = new System.Text.StringBuilder();
				sbNumPages = Число.Пропись(new decimal(number - 1), РодЧисло.Женский, sbNumPages);
				AppendCData(ref doc, ref root, StringTable.bmJ(), string.Format(StringTable.aLU(), number - 1, sbNumPages.ToString()));
				// This reads the first debtor only when the row-count check used above finds
				// one.
				if (debtors.A.ao > 0)
				{
					AppendCData(ref doc, ref root, StringTable.bmj(), debtors.A[0].h);
				}

				string FileName = AmaCore.CommonHelpers.SanitizeFileName(fileName);
				if (promptForPath)
				{
					if (App.Storage.PathHelper2.PromptSavePath(procedure.A, procedure.a, procedure.B, System.Guid.Empty, FileName, ref FileName, StringTable.aKf(), extension) == false)
					{
						return;
					}
					if (!(FileName.ToLower().EndsWith(StringTable.BJ() + extension)))
					{
						FileName = FileName + StringTable.BJ() + extension;
					}
				}
				else
				{
					FileName = string.Empty;
				}
				if (Operators.CompareString(extension, StringTable.bkJ(), false) == 0)
				{
					SaveTransformedToFolder(doc, templateName, FileName);
				}
				else
				{
					SaveTransformed(doc, templateName, FileName, StringTable.ao());
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Loads the XSLT file named after the template and transforms the document into a new
		/// memory stream. A missing file shows a warning with its full path and returns null, which
		/// the save helpers treat as nothing to save.
		/// </summary>
		private static MemoryStream TransformWithTemplate(System.Xml.XmlDocument doc, string templateName, string fileName = "")
		{
			System.Xml.Xsl.XslCompiledTransform transform = new System.Xml.Xsl.XslCompiledTransform();
			MemoryStream output = new MemoryStream();
			// The template path is the binary folder, then the bmK subfolder, then the template
			// name with the bmk suffix appended.
			string templatePath = System.IO.Path.Combine(AmaCore.AppConfig.k().BinaryFolder(), System.IO.Path.Combine(StringTable.bmK(), templateName + StringTable.bmk()));
			MemoryStream result;
			if (!File.Exists(templatePath))
			{
				AmaCore.MessageDisplay.ShowWarning(null, StringTable.bmL() + templatePath);
				result = null;
			}
			else
			{
				transform.Load(templatePath);
				// The transform leaves the stream positioned at its end. The callers read it with
				// ToArray, which ignores the position.
				transform.Transform(doc, null, output);
				result = output;
			}
			return result;
		}

		/// <summary>
		/// Transforms the document and passes the bytes to GenerateDocumentFile. The document name
		/// falls back to the template name when documentName equals string.Empty.
		/// </summary>
		private static void SaveTransformed(System.Xml.XmlDocument doc, string templateName, string fileName = "", string documentName = "")
		{
			MemoryStream output = TransformWithTemplate(doc, templateName, fileName);
			if (output != null)
			{
				string name = Operators.CompareString(documentName, string.Empty, false) == 0 ? templateName : documentName;
				DocumentExporter.GenerateDocumentFile(System.Guid.Empty, System.Guid.Empty, name, output.ToArray(), false, fileName, true, false, false, false, StringTable.ao());
			}
		}

		/// <summary>
		/// Transforms the document and passes the bytes to SaveToDestination under a name built by
		/// formatting the current time with two patterns.
		/// </summary>
		private static void SaveTransformedToFolder(System.Xml.XmlDocument doc, string templateName, string fileName = "")
		{
			MemoryStream output = TransformWithTemplate(doc, templateName, fileName);
			if (output != null)
			{
				DocumentExporter.SaveToDestination(string.Format(StringTable.bml(), System.DateTime.Now.ToString(StringTable.bmM()), System.DateTime.Now.ToString(StringTable.bmm())), output.ToArray(), false, fileName, false);
			}
		}

		/// <summary>
		/// Adds a child element holding the value as a single CDATA section, after the bLA to bLa
		/// substitution. The value must not be null, because Replace is called on it before
		/// anything is attached to the parent.
		/// </summary>
		private static void AppendCData(ref System.Xml.XmlDocument doc, ref System.Xml.XmlNode parent, string name, string value)
		{
			System.Xml.XmlNode element = doc.CreateElement(name);
			element.AppendChild(doc.CreateCDataSection(value.Replace(StringTable.bLA(), StringTable.bLa())));
			parent.AppendChild(element);
		}

		/// <summary>
		/// Appends one bmN element per execution proceeding, then the first debtor's identity,
		/// address and family data directly under the root. The family part is skipped in demo mode
		/// and when the debtor has no spouses or dependents.
		/// </summary>
		private static void AppendDebtorDetails(ref System.Xml.XmlDocument doc, ref System.Xml.XmlNode root, System.Guid debtorId)
		{
			var debtorsModel = DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);
			var executionProceedingsModel = DataAccess.EntryRepository.LoadById(debtorId, null);
			foreach (var proceeding in executionProceedingsModel.A)
			{
				// The element is attached before the P() check, so a proceeding whose P() returns
				// true leaves an empty bmN element.
				System.Xml.XmlNode node = doc.CreateElement(StringTable.bmN());
				root.AppendChild(node);
				if (!proceeding.P())
				{
					if (!proceeding.R())
					{
						AppendCData(ref doc, ref node, StringTable.Ks(), proceeding.c);
					}
					if (!proceeding.O())
					{
						AppendCData(ref doc, ref node, StringTable.aFK(), proceeding.B);
					}
					if (!proceeding.Q() && proceeding.C)
					{
						AppendCData(ref doc, ref node, StringTable.bmn(), StringTable.BBV());
					}
					// The F branch takes precedence. The L text is used only when F is false, so
					// at most one aIh element is written per proceeding.
					if (proceeding.F)
					{
						string ExtOrder = StringTable.bmO();
						if (!proceeding.X())
						{
							ExtOrder += StringTable.d() + proceeding.f.ToShortDateString();
						}
						AppendCData(ref doc, ref node, StringTable.aIh(), ExtOrder);
					}
					else if (proceeding.L)
					{
						string Order = StringTable.bmo();
						if (!proceeding.aJ())
						{
							Order += StringTable.d() + proceeding.l.ToShortDateString();
						}
						AppendCData(ref doc, ref node, StringTable.aIh(), Order);
					}
				}
			}
			if (debtorsModel.A.ao > 0)
			{
                var principlalDebtor = debtorsModel.A[0];
				var familyRepository = new Reporting2.DebtorFamilyRepository(App.Data4.DbConnectionManager.Connection);
				var familyMembers = familyRepository.GetByDebtor(principlalDebtor.A, null);
				var spouses = familyRepository.FilterSpouses(familyMembers);
				// Where is deferred, so the dependents query is enumerated again by each Any()
				// call and by the foreach below.
				var dependents = familyRepository.FilterDependents(familyMembers).Where(member => member.IsDependent);
                if (!principlalDebtor.ar())
				{
					AppendCData(ref doc, ref root, StringTable.LocalText702(), principlalDebtor.C);
					// A 12-character C value selects aGo() for bmP. Any other length, or a missing
					// value, selects LocalText511().
					if (principlalDebtor.C.ToString().Length == 12)
					{
						AppendCData(ref doc, ref root, StringTable.bmP(), StringTable.aGo());
					}
					else
					{
						AppendCData(ref doc, ref root, StringTable.bmP(), StringTable.LocalText511());
					}
				}
				else
				{
					AppendCData(ref doc, ref root, StringTable.bmP(), StringTable.LocalText511());
				}
				// From here, several fields write a fixed fallback text when their guard returns
				// true, so those elements are present for every debtor.
				if (!principlalDebtor.bp())
				{
					AppendCData(ref doc, ref root, StringTable.acH(), principlalDebtor.aB.TrimEnd());
				}
				else
				{
					AppendCData(ref doc, ref root, StringTable.acH(), StringTable.bmp());
				}
				if (!principlalDebtor.bm())
				{
					AppendCData(ref doc, ref root, StringTable.acg(), principlalDebtor.z);
				}
				else
				{
					AppendCData(ref doc, ref root, StringTable.acg(), StringTable.anr());
				}
				if (!principlalDebtor.bl())
				{
					AppendCData(ref doc, ref root, StringTable.acG(), principlalDebtor.Z);
				}
				else
				{
					AppendCData(ref doc, ref root, StringTable.acG(), StringTable.anr());
				}
				if (!principlalDebtor.bn())
				{
					AppendCData(ref doc, ref root, StringTable.bmQ(), Conversions.ToString(principlalDebtor.aA));
				}
				else
				{
					AppendCData(ref doc, ref root, StringTable.bmQ(), StringTable.aOy());
				}
				if (!principlalDebtor.bo())
				{
					AppendCData(ref doc, ref root, StringTable.aip(), principlalDebtor.aa);
				}
				else
				{
					AppendCData(ref doc, ref root, StringTable.aip(), StringTable.bmq());
				}
				if (!principlalDebtor.bq())
				{
					AppendCData(ref doc, ref root, StringTable.aMH(), Conversions.ToString(principlalDebtor.ab));
				}
				if (!principlalDebtor.br())
				{
					AppendCData(ref doc, ref root, StringTable.aiN(), principlalDebtor.aC);
				}
				if (!principlalDebtor.Bn())
				{
					AppendCData(ref doc, ref root, StringTable.aiq(), principlalDebtor.N);
				}
				if (!principlalDebtor.Bl())
				{
					AppendCData(ref doc, ref root, StringTable.aiR(), principlalDebtor.M);
				}
				if (!principlalDebtor.Bm())
				{
					AppendCData(ref doc, ref root, StringTable.aiQ(), principlalDebtor.m);
				}
				if (!principlalDebtor.bs())
				{
					AppendCData(ref doc, ref root, StringTable.aiS(), principlalDebtor.ac);
				}
				if (!principlalDebtor.@as())
				{
					AppendCData(ref doc, ref root, StringTable.ain(), principlalDebtor.c);
				}
				if (!principlalDebtor.bk())
				{
					AppendCData(ref doc, ref root, StringTable.aiJ(), principlalDebtor.y);
				}
				if (!principlalDebtor.Bo())
				{
					AppendCData(ref doc, ref root, StringTable.bmR(), principlalDebtor.n.ToString());
				}
				if (!principlalDebtor.Bp())
				{
					AppendCData(ref doc, ref root, StringTable.bmr(), principlalDebtor.O);
				}
				if (!principlalDebtor.Bk())
				{
					AppendCData(ref doc, ref root, StringTable.bMY(), principlalDebtor.l);
				}
				if (!principlalDebtor.at())
				{
					AppendCData(ref doc, ref root, StringTable.LocalText703(), principlalDebtor.D);
				}
				if (!principlalDebtor.au())
				{
					AppendCData(ref doc, ref root, StringTable.bmS(), principlalDebtor.d);
				}
				if (!principlalDebtor.av())
				{
					AppendCData(ref doc, ref root, StringTable.Bew(), principlalDebtor.E);
				}
				// Each of the four parts is both written as its own element and kept for the
				// combined bmu element. A missing part joins as an empty string.
				string bmS = string.Empty;
				if (!principlalDebtor.Bg())
				{
					AppendCData(ref doc, ref root, StringTable.bms(), principlalDebtor.j);
					bmS = principlalDebtor.j;
				}
				string bmT = string.Empty;
				if (!principlalDebtor.Bh())
				{
					AppendCData(ref doc, ref root, StringTable.bmT(), principlalDebtor.K);
					bmT = principlalDebtor.K;
				}
                string bmt = string.Empty;
				if (!principlalDebtor.Bi())
				{
					AppendCData(ref doc, ref root, StringTable.bmt(), principlalDebtor.k);
					bmt = principlalDebtor.k;
				}
				string bmU = string.Empty;
				if (!principlalDebtor.Bj())
				{
					AppendCData(ref doc, ref root, StringTable.bmU(), principlalDebtor.L);
					bmU = principlalDebtor.L;
				}
				AppendCData(ref doc, ref root, StringTable.bmu(), AmaCore.TextUtils.JoinWithSeparators(bmS, bmT, bmt, bmU));
				// Second composite: h, I, i and J are each written, then joined into bmV the same
				// way.
				string bMp = string.Empty;
				if (!principlalDebtor.Bc())
				{
					AppendCData(ref doc, ref root, StringTable.bMp(), principlalDebtor.h);
					bMp = principlalDebtor.h;
				}
				string bMQ = string.Empty;
				if (!principlalDebtor.Bd())
				{
					AppendCData(ref doc, ref root, StringTable.bMQ(), principlalDebtor.I);
					bMQ = principlalDebtor.I;
				}
				string bml = string.Empty;
				if (!principlalDebtor.Be())
				{
					AppendCData(ref doc, ref root, StringTable.blj(), principlalDebtor.i);
					bml = principlalDebtor.i;
				}
				string acJ = string.Empty;
				if (!principlalDebtor.Bf())
				{
					AppendCData(ref doc, ref root, StringTable.acJ(), principlalDebtor.J);
					acJ = principlalDebtor.J;
				}
				AppendCData(ref doc, ref root, StringTable.bmV(), AmaCore.TextUtils.JoinWithSeparators(bMp, bMQ, bml, acJ));
				if (!principlalDebtor.ap())
				{
					AppendCData(ref doc, ref root, StringTable.bMm(), principlalDebtor.B);
				}
				AppendCData(ref doc, ref root, StringTable.bmv(), DataAccess.DebtorRepository.FormatDebtorFullName(debtorId, null, true));

				// In demo mode the warning replaces the whole family section, and none of its
				// elements are written.
				if (AmaCore.FeatureFlags.IsDemoMode)
				{
					AmaCore.MessageDisplay.ShowWarning(null, StringTable.bmW());
				}
				else if (spouses.Count != 0 || dependents.Any())
				{
					AppendCData(ref doc, ref root, StringTable.bmw(), spouses.Count > 0 ? StringTable.aGo() : StringTable.LocalText511());
					foreach (var ExBankrot in spouses)
					{
						var ExBFiz = root.AppendChild(doc.CreateElement(StringTable.bmX()));
						var depFIO = AmaCore.TextUtils.FormatPersonName(ExBankrot.Firstname, ExBankrot.Middlename, ExBankrot.Lastname);
						AppendCData(ref doc, ref ExBFiz, StringTable.bmx(), depFIO);
						var depFIOPrev = new System.Text.StringBuilder();
						// Each previous name is written on its own line with AppendLine. With no
						// previous names, the element is written empty.
						foreach (var prevFIO in ExBankrot.PreviousData)
						{
							depFIOPrev.AppendLine(AmaCore.TextUtils.FormatPersonName(prevFIO.FirstName, prevFIO.MiddleName, prevFIO.LastName));
						}
						AppendCData(ref doc, ref ExBFiz, StringTable.bmY(), depFIOPrev.ToString());
						if (!string.IsNullOrEmpty(ExBankrot.INN))
						{
							AppendCData(ref doc, ref ExBFiz, StringTable.bmy(), ExBankrot.INN);
						}
						if (!string.IsNullOrEmpty(ExBankrot.SNILS))
						{
							AppendCData(ref doc, ref ExBFiz, StringTable.bmZ(), ExBankrot.SNILS);
						}
						// When a passport exists, every passport element is written, using
						// fallback texts for empty values. Without a passport, all of them are
						// omitted.
						if (ExBankrot.Passport != null)
						{
							if (!string.IsNullOrEmpty(ExBankrot.Passport.Number))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bmz(), ExBankrot.Passport.Number);
							}
							else
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bmz(), StringTable.bNA());
							}
							if (!string.IsNullOrEmpty(ExBankrot.Passport.Serial))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNa(), ExBankrot.Passport.Serial);
							}
							else
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNa(), StringTable.anK());
							}
							if (ExBankrot.Passport.GivenDate != null)
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNB(), ExBankrot.Passport.GivenDate.Value.ToString(StringTable.ci()));
							}
							else
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNB(), StringTable.aOy());
							}
							if (!string.IsNullOrEmpty(ExBankrot.Passport.GivenBy))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNb(), ExBankrot.Passport.GivenBy.TrimEnd());
							}
							else
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNb(), StringTable.bmp());
							}
							if (!string.IsNullOrEmpty(ExBankrot.Passport.GivenCode))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNC(), ExBankrot.Passport.GivenCode);
							}
							else
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNC(), StringTable.bmq());
							}
						}
						if (ExBankrot.Passport != null && ExBankrot.Passport.BirthDate != null)
						{
							AppendCData(ref doc, ref ExBFiz, StringTable.bNc(), ExBankrot.Passport.BirthDate.Value.ToString(StringTable.ci()));
						}
						if (ExBankrot.Passport != null && !string.IsNullOrEmpty(ExBankrot.Passport.BirthPlace))
						{
							AppendCData(ref doc, ref ExBFiz, StringTable.bND(), ExBankrot.Passport.BirthPlace);
						}
						var PlaseOfRes = AmaCore.TextUtils.JoinParts(ExBankrot.PostIndex, ExBankrot.Region, ExBankrot.City, ExBankrot.AAddress, AmaCore.TextUtils.JoinMode.Standard);
						if (!string.IsNullOrWhiteSpace(PlaseOfRes))
						{
							AppendCData(ref doc, ref ExBFiz, StringTable.bNd(), PlaseOfRes);
						}
						CertificateInfo NewPass = null;
						// TryGetValue leaves a certificate null when the type is absent. A missing
						// old passport is replaced by an empty certificate, so the Serial and
						// Number reads below never meet a null.
						ExBankrot.Certificates.TryGetValue(CertificateType.NewPassport, out NewPass);
						CertificateInfo OldPass = null;
						ExBankrot.Certificates.TryGetValue(CertificateType.RussianPassport, out OldPass);
						if (OldPass == null)
						{
							OldPass = new CertificateInfo(CertificateType.RussianPassport);
						}
						// A new passport counts only when it has a date. In that case bNe gets
						// LocalText511(); otherwise the old passport's date, or aOy(), is written
						// and bNe gets aGo().
						bool hasNewPassport = NewPass != null && NewPass.Date != null;
						if (hasNewPassport)
						{
							AppendCData(ref doc, ref ExBFiz, StringTable.bNE(), NewPass.Date.Value.ToString(StringTable.ci()));
							AppendCData(ref doc, ref ExBFiz, StringTable.bNe(), StringTable.LocalText511());
						}
						else
						{
							if (OldPass != null && OldPass.Date != null)
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNE(), OldPass.Date.Value.ToString(StringTable.ci()));
							}
							else
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNE(), StringTable.aOy());
							}
							AppendCData(ref doc, ref ExBFiz, StringTable.bNe(), StringTable.aGo());
						}
						if (hasNewPassport)
						{
							if (!string.IsNullOrEmpty(NewPass.Serial))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNF(), NewPass.Serial);
							}
							if (!string.IsNullOrEmpty(NewPass.Number))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNf(), NewPass.Number);
							}
							if (!string.IsNullOrEmpty(NewPass.GivenBy))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNG(), NewPass.GivenBy);
							}
						}
						else
						{
							if (!string.IsNullOrEmpty(OldPass.Serial))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNF(), OldPass.Serial);
							}
							if (!string.IsNullOrEmpty(OldPass.Number))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNf(), OldPass.Number);
							}
							if (!string.IsNullOrEmpty(OldPass.GivenBy))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNG(), OldPass.GivenBy);
							}
						}
						// Only the first marriage contract is written. Its name, date and number
						// are each optional.
						if (ExBankrot.MarriageContracts != null && ExBankrot.MarriageContracts.Count > 0)
						{
							var marriage = ExBankrot.MarriageContracts[0];
							if (!string.IsNullOrEmpty(marriage.Name))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNg(), marriage.Name);
							}
							if (marriage.Date != null)
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.bNH(), marriage.Date.Value.ToString(StringTable.ci()));
							}
							if (!string.IsNullOrEmpty(marriage.Number))
							{
								AppendCData(ref doc, ref ExBFiz, StringTable.aEK(), marriage.Number);
							}
						}
					}
					// Written whenever the family section is produced, even when the debtor has
					// only spouses.
					AppendCData(ref doc, ref root, StringTable.bNh(), dependents.Any() ? StringTable.aGo() : StringTable.LocalText511());
					foreach (var ExBankrotS in dependents)
					{
						var ExBFiz = root.AppendChild(doc.CreateElement(StringTable.bNI()));
						var depFIO = AmaCore.TextUtils.FormatPersonName(ExBankrotS.Firstname, ExBankrotS.Middlename, ExBankrotS.Lastname);
						AppendCData(ref doc, ref ExBFiz, StringTable.bNi(), depFIO);
						// Like the spouse block, the birth date is written only when the passport
						// and its birth date are present.
						if (ExBankrotS.Passport != null && ExBankrotS.Passport.BirthDate != null)
						{
							// The birth date goes through Conversions.ToString, not the ci()
							// format used for spouse dates, so the two can be formatted
							// differently.
							AppendCData(ref doc, ref ExBFiz, StringTable.bNJ(), Conversions.ToString(ExBankrotS.Passport.BirthDate.Value));
						}
					}
				}
			}
		}

        /// <summary>
        /// Orders debtor rows by their B text for WriteSortedItems.
        /// </summary>
        private sealed class NameComparer : IComparer<DataSync.DebtorTable.DebtorRow>
        {
            public NameComparer()
			{
			}
			public int Compare(DataSync.DebtorTable.DebtorRow first, DataSync.DebtorTable.DebtorRow second)
			{
				// string.Compare is culture-sensitive and sorts a null name before any other.
				// List.Sort is not stable, so rows with equal names can come out in any order.
				return string.Compare(first.B, second.B);
			}
		}
	}
}
