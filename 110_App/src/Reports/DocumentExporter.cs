/*
 * Turns stored report markup into files on disk and hands them to WordDocumentHelper to convert,
 * export as PDF or open. BuildAndArchive is the main path. It decodes the bytes and points folder
 * references in the markup at the output folder, then writes the result to a path capped at 244
 * characters. It then writes the first item's file and collected attachments through
 * ExportPageHtml and saves the thumbnail. Finally it writes a manifest naming them, and may swap
 * the file for a PDF. Every member is static and shares no state beyond AppConfig.k() settings and
 * the logger; image-scaling helpers and a metadata XML builder sit alongside.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reports
{
	/// <summary>
	/// A standard module: Visual Basic callers can use its static members without naming the class.
	/// </summary>
	[StandardModule]
	[ComVisible(true)]
	public sealed class DocumentExporter
	{
		/// <summary>
		/// Returns the third child node; in a document built by CreateMetadataDocument the children
		/// are declaration, doctype and root element, so this is the root. The ref parameter is
		/// never reassigned.
		/// </summary>
		public static XmlNode GetDocumentRoot(ref XmlDocument document)
		{
			return document.ChildNodes[2];
		}

		private static void AppendElement(XmlDocument document, XmlNode parent, string name, string value)
		{
			XmlNode xmlNode = document.CreateElement(name);
			xmlNode.InnerText = value;
			parent.AppendChild(xmlNode);
		}

		/// <summary>
		/// Builds the metadata document: declaration, doctype and root element, then one child
		/// element per page-setup value read from AppConfig.k(). Numbers are formatted with a fixed
		/// culture so the output does not depend on the user's locale.
		/// </summary>
		public static XmlDocument CreateMetadataDocument(string fileName = "", Guid typeId = default(Guid))
		{
			XmlDocument xmlDocument = new XmlDocument();
			xmlDocument.AppendChild(xmlDocument.CreateXmlDeclaration(StringTable.nK(), StringTable.CBA(), null));
			XmlDocumentType xmlDocumentType = xmlDocument.CreateDocumentType(StringTable.bJd(), null, null, StringTable.CBa());
			xmlDocument.AppendChild(xmlDocumentType);
			XmlNode xmlNode = xmlDocument.CreateElement(StringTable.blv());
			xmlDocument.AppendChild(xmlNode);
			CultureInfo cultureInfo = new CultureInfo(StringTable.Km());
			AppendElement(xmlDocument, xmlNode, StringTable.CBB(), AppConfig.k().HeaderDistance.ToString(cultureInfo));
			AppendElement(xmlDocument, xmlNode, StringTable.CBb(), AppConfig.k().FooterDistance.ToString(cultureInfo));
			AppendElement(xmlDocument, xmlNode, StringTable.CBC(), AppConfig.k().MarginTop.ToString(cultureInfo));
			AppendElement(xmlDocument, xmlNode, StringTable.CBc(), AppConfig.k().MarginBottom.ToString(cultureInfo));
			AppendElement(xmlDocument, xmlNode, StringTable.CBD(), AppConfig.k().MarginLeft.ToString(cultureInfo));
			AppendElement(xmlDocument, xmlNode, StringTable.CBd(), AppConfig.k().MarginRight.ToString(cultureInfo));
			AppendElement(xmlDocument, xmlNode, StringTable.CBE(), Conversions.ToString(AppConfig.k().ZoomPercent));
			AppendElement(xmlDocument, xmlNode, StringTable.CBe(), AppConfig.k().PreviewFontName);
			AppendElement(xmlDocument, xmlNode, StringTable.CBF(), AppConfig.k().FontSizeIndex.ToString(cultureInfo));
			// Appending the default suffix and then stripping the extension drops any directory
			// part, leaving the bare name used in the link elements below.
			string text = Path.GetFileNameWithoutExtension(fileName + StringTable.mu());
			// Six fixed type ids get an extra flag element and a link element built from the bare
			// name.
			if (new Guid[]
			{
				CommonHelpers.GuidFromLong(166L),
				CommonHelpers.GuidFromLong(410L),
				CommonHelpers.GuidFromLong(448L),
				CommonHelpers.GuidFromLong(450L),
				CommonHelpers.GuidFromLong(481L),
				CommonHelpers.GuidFromLong(483L)
			}.Contains(typeId))
			{
				AppendElement(xmlDocument, xmlNode, StringTable.CBf(), StringTable.lF());
				AppendElement(xmlDocument, xmlNode, StringTable.CBG(), ((StringTable.nz() + text) + StringTable.CBg()));
			}
			// Independent of the check above, so a type id passing both gets both pairs and the
			// link element twice.
			if (ReportBase.IsKnownProduct(typeId))
			{
				AppendElement(xmlDocument, xmlNode, StringTable.CBH(), StringTable.lF());
				AppendElement(xmlDocument, xmlNode, StringTable.CBG(), ((StringTable.nz() + text) + StringTable.CBg()));
			}
			return xmlDocument;
		}

		/// <summary>
		/// Builds a path inside the configured temp folder, with a suffix chosen by kind. With a
		/// timestamp, a separator and the current tick count from ReportBase.TimeSource go before
		/// the suffix, so "invoice" becomes "invoice", separator, ticks, then suffix, and repeated
		/// exports get distinct names.
		/// </summary>
		public static string BuildTypedFilePath(string fileName, bool addTimestamp = true, FileKind kind = FileKind.Default)
		{
			string text = string.Empty;
			switch (kind)
			{
			case FileKind.Default:
				text = StringTable.mu();
				break;
			case FileKind.Temporary:
				text = StringTable.TS();
				break;
			case FileKind.Archive:
				text = StringTable.Ts();
				break;
			case FileKind.Backup:
				text = StringTable.bkd();
				break;
			}
			if (addTimestamp)
			{
				fileName = fileName + StringTable.x() + Conversions.ToString(ReportBase.TimeSource.A().Ticks) + text;
			}
			else
			{
				fileName += text;
			}
			return Path.Combine(AppConfig.k().TempFolder(), fileName);
		}

		/// <summary>
		/// Same as BuildTypedFilePath but adds no suffix.
		/// </summary>
		public static string BuildStampedPath(string fileName, bool addTimestamp = true)
		{
			if (addTimestamp)
			{
				fileName = fileName + StringTable.x() + Conversions.ToString(ReportBase.TimeSource.A().Ticks);
			}
			return Path.Combine(AppConfig.k().TempFolder(), fileName);
		}

		public static string AddDefaultExtension(string fileName)
		{
			return fileName + StringTable.mu();
		}

		/// <summary>
		/// Rewrites markup in place and writes it back to filePath in the encoding DecodeBytes
		/// detected. The folder text substituted into the markup is filePath with one suffix
		/// swapped for the default one. Returns filePath unchanged.
		/// </summary>
		public static string RewriteHtmlContent(string filePath, byte[] content, bool compressed)
		{
			string text = filePath.Replace(StringTable.CBh(), StringTable.mu());
			Encoding encoding = Encoding.Default;
			string text2 = DecodeBytes(content, compressed, ref encoding);
			NormalizeMarkup(ref text2);
			InjectStyleBlock(ref text2, text);
			ReplaceCapturedGroups(ref text2, text);
			WriteTextFile(text2, encoding, filePath);
			return filePath;
		}

		/// <summary>
		/// Like RewriteHtmlContent, but the folder is given separately and a reference to the
		/// thumbnail file that ExtractThumbnail writes is also relinked into that folder.
		/// </summary>
		public static string RewriteEmbeddedContent(string folder, string filePath, byte[] content, bool compressed)
		{
			Encoding encoding = Encoding.Default;
			string text = DecodeBytes(content, compressed, ref encoding);
			NormalizeMarkup(ref text);
			InjectStyleBlock(ref text, folder);
			ReplaceCapturedGroups(ref text, folder);
			RelinkMatchedPath(ref text, folder, StringTable.bSz());
			WriteTextFile(text, encoding, filePath);
			return filePath;
		}

		/// <summary>
		/// Decompresses first if flagged, then picks the encoding by checking the first
		/// non-whitespace character against a marker. It tries the system default encoding first,
		/// then UTF-8. If neither matches, the caller's encoding is kept; every caller here passes
		/// Encoding.Default. The data must decode to at least one non-whitespace character, or
		/// indexing the trimmed string throws.
		/// </summary>
		public static string DecodeBytes(byte[] data, [Optional] [DefaultParameterValue(false)] bool compressed, [Optional] [DefaultParameterValue(null)] ref Encoding encoding)
		{
			if (compressed)
			{
				data = ZipHelper.Decompress(data);
			}
			if (Operators.CompareString(Conversions.ToString(Encoding.Default.GetString(data).Trim()[0]), StringTable.adk(), false) == 0)
			{
				encoding = Encoding.Default;
			}
			else if (Operators.CompareString(Conversions.ToString(Encoding.UTF8.GetString(data).Trim()[0]), StringTable.adk(), false) == 0)
			{
				encoding = Encoding.UTF8;
			}
			return encoding.GetString(data);
		}

		public static void NormalizeMarkup(ref string markup)
		{
			// One regex replacement over the whole markup; the result replaces the caller's string
			// through the ref parameter.
			markup = Regex.Replace(markup, StringTable.CBI(), StringTable.CBi());
		}

		/// <summary>
		/// Runs only when the markup lacks the manifest file name that WriteManifest writes and
		/// contains the anchor. The block is built around folder and inserted before every regex
		/// match of the anchor, not only the first.
		/// </summary>
		public static void InjectStyleBlock(ref string markup, string folder)
		{
			if (!markup.Contains(StringTable.CBJ()) && markup.Contains(StringTable.CBj()))
			{
				string text = StringTable.bzq() + folder + StringTable.bzQ();
				text = text + StringTable.CaK() + folder + StringTable.Cak();
				text += StringTable.CBK();
				markup = Regex.Replace(markup, StringTable.CBj(), text + StringTable.CBj());
			}
		}

		public static void RelinkMatchedPath(ref string markup, string folder, string fileName)
		{
			// fileName is joined into the pattern unescaped, so regex metacharacters in it act as
			// pattern syntax.
			Regex regex = new Regex(StringTable.CBk() + fileName + StringTable.CBL());
			// Only the first match is examined. If it lacks folder, every literal occurrence of
			// that whole matched text, prefix and suffix included, becomes folder joined with
			// fileName.
			if (regex.IsMatch(markup))
			{
				string value = regex.Match(markup).Value;
				if (!value.Contains(folder))
				{
					markup = markup.Replace(value, Path.Combine(folder, fileName));
				}
			}
		}

		public static void WriteTextFile(string text, Encoding encoding, string path)
		{
			WriteAllBytesTo(encoding.GetBytes(text), path);
		}

		/// <summary>
		/// File.Create overwrites any existing file at path; the reassignment of path has no effect
		/// for the caller.
		/// </summary>
		public static void WriteAllBytesTo(byte[] data, string path)
		{
			FileStream fileStream = File.Create(path);
			path = fileStream.Name;
			fileStream.Write(data, 0, data.Length);
			fileStream.Close();
		}

		/// <summary>
		/// Matches come from the markup before any replacement. Each match's named group text is
		/// replaced everywhere with folder, so a value already replaced by an earlier match is no
		/// longer found.
		/// </summary>
		public static void ReplaceCapturedGroups(ref string markup, string folder)
		{
			foreach (Match match in Regex.Matches(markup, StringTable.CBl()))
			{
				markup = markup.Replace(match.Groups[StringTable.Wd()].Value, folder);
			}
		}

		/// <summary>
		/// Converts the id to a number and tests a fixed set: 50, 54, 76, 107 to 109, 163, 208, 429
		/// to 430, 433 to 436, 447 and 461. The result is passed as a flag to
		/// WordDocumentHelper.ConvertDocument.
		/// </summary>
		public static bool IsTrackedType(Guid typeId)
		{
			long num = CommonHelpers.GuidToLong(typeId);
			return num == 50L || num == 54L || num == 76L || (num >= 107L && num <= 109L) || num == 163L || num == 208L || (num >= 429L && num <= 430L) || (num >= 433L && num <= 436L) || num == 447L || num == 461L;
		}

		public static string GenerateDocumentFile(Guid documentId, Guid typeId, string fileName, byte[] content, bool compressed, string targetPath = "", bool addTimestamp = true, bool firstOption = false, bool secondOption = false, bool thirdOption = false, string argument = "")
		{
			log.Debug(StringTable.CBM());
			// Interaction.IIf evaluates both arguments, so BuildTypedFilePath runs and reads the
			// clock even when targetPath is given.
			string location = Conversions.ToString(Interaction.IIf(Operators.CompareString(targetPath, string.Empty, false) == 0, BuildTypedFilePath(fileName, addTimestamp, FileKind.Default), targetPath));
			string text = BuildAndArchive(documentId, typeId, location, content, compressed, true);
			string result;
			// The external viewer is tried only when the ShowLicenseWarning setting is on;
			// otherwise, or if the viewer cannot start, the file goes to ConvertDocument and its
			// result is returned.
			if (AppConfig.k().ShowLicenseWarning && TryOpenWithViewer(text))
			{
				result = text;
			}
			else
			{
				result = WordDocumentHelper.ConvertDocument(text, false, IsTrackedType(typeId), firstOption, secondOption, thirdOption, argument);
			}
			return result;
		}

		/// <summary>
		/// The program path comes from the LastErrorText setting. It starts only when that path and
		/// the target file both exist, and returns true right after starting without waiting for
		/// the process.
		/// </summary>
		public static bool TryOpenWithViewer(string path)
		{
			string viewerPath = AppConfig.k().LastErrorText;
			bool result;
			if (!string.IsNullOrEmpty(viewerPath) && File.Exists(viewerPath) && File.Exists(path))
			{
				Process.Start(AppConfig.k().LastErrorText, string.Format(StringTable.cS(), path));
				result = true;
			}
			else
			{
				result = false;
			}
			return result;
		}

		/// <summary>
		/// With no target path the file goes to a timestamped Backup-kind temp path; either way it
		/// is rewritten and passed to OpenAndClose.
		/// </summary>
		public static void SaveToDestination(string fileName, byte[] content, bool compressed, string targetPath = "", bool addTimestamp = true)
		{
			if (Operators.CompareString(targetPath, string.Empty, false) == 0)
			{
				WordDocumentHelper.OpenAndClose(RewriteHtmlContent(BuildTypedFilePath(fileName, addTimestamp, FileKind.Backup), content, compressed));
				return;
			}
			WordDocumentHelper.OpenAndClose(RewriteHtmlContent(targetPath, content, compressed));
		}

		public static string BuildAndArchive(Guid documentId, Guid typeId, string basePath, byte[] content, bool compressed, bool exportPdf = true)
		{
			string text = AddDefaultExtension(basePath);
			// Caps the path at 244 characters; a 250-character path loses its last 6, which can
			// cut off the suffix.
			if (text.Length > 244)
			{
				text = text.Remove(244, text.Length - 244);
			}
			RewriteHtmlContent(text, content, compressed);
			ArrayList arrayList = new ArrayList();
			// ExportPageHtml fills the list with the page file name, and WriteManifest then reads
			// it. basePath serves as the output folder.
			ExportPageHtml(documentId, basePath, arrayList);
			ExtractThumbnail(documentId, basePath);
			WriteManifest(arrayList, typeId, basePath, text);
			if (!string.IsNullOrEmpty(text))
			{
				string text2 = text;
				if (exportPdf)
				{
					// IIf evaluates both branches, so ExportPdf runs even when UseMailSsl is set;
					// its result is used only when the setting is off.
					text = Conversions.ToString(Interaction.IIf(AppConfig.k().UseMailSsl, text, WordDocumentHelper.ExportPdf(text, false, false)));
				}
				// The intermediate file is deleted only when the PDF path replaced it.
				if (exportPdf && !AppConfig.k().UseMailSsl)
				{
					new FileInfo(text2).Delete();
				}
			}
			return text;
		}

		/// <summary>
		/// Differs from BuildAndArchive in three ways: RewriteEmbeddedContent with basePath as the
		/// folder, WriteManifestLegacy, and PDF export through the supplied Word application
		/// object.
		/// </summary>
		public static string BuildAndArchiveWithArgs(Guid documentId, Guid typeId, string basePath, byte[] content, bool compressed, bool exportPdf = true, object wordApplication = null)
		{
			string text = AddDefaultExtension(basePath);
			if (text.Length > 244)
			{
				text = text.Remove(244, text.Length - 244);
			}
			RewriteEmbeddedContent(basePath, text, content, compressed);
			ArrayList arrayList = new ArrayList();
			ExportPageHtml(documentId, basePath, arrayList);
			ExtractThumbnail(documentId, basePath);
			WriteManifestLegacy(arrayList, typeId, basePath, text);
			if (!string.IsNullOrEmpty(text))
			{
				string text2 = text;
				if (exportPdf)
				{
					text = Conversions.ToString(Interaction.IIf(AppConfig.k().UseMailSsl, text, WordDocumentHelper.ExportPdfWithApp(text, false, false, RuntimeHelpers.GetObjectValue(wordApplication))));
				}
				if (exportPdf && !AppConfig.k().UseMailSsl)
				{
					new FileInfo(text2).Delete();
				}
			}
			return text;
		}

		/// <summary>
		/// Rewrites into a timestamped default-kind temp file and returns the PDF path from
		/// ExportPdf; no attachments, thumbnail or manifest are produced.
		/// </summary>
		public static string BuildEncodedFile(string fileName, byte[] content, bool addTimestamp = true, bool compressed = false)
		{
			return WordDocumentHelper.ExportPdf(RewriteHtmlContent(BuildTypedFilePath(fileName, addTimestamp, FileKind.Default), content, compressed), false, false);
		}

		/// <summary>
		/// Tries the external viewer only when ShowLicenseWarning is on; if that is off or the
		/// viewer cannot start, ConvertDocument runs.
		/// </summary>
		public static void OpenOrExport(string path, Guid typeId = default(Guid), bool firstOption = false, bool secondOption = false)
		{
			if (!AppConfig.k().ShowLicenseWarning || !TryOpenWithViewer(path))
			{
				WordDocumentHelper.ConvertDocument(path, false, IsTrackedType(typeId), firstOption, secondOption, false, StringTable.ao());
			}
		}

		public static void ExportAttachments(Guid documentId, string folder = "", bool flag = true)
		{
			DocumentRecord record = ReportBuilder.LoadDataSetById(documentId);
			// Acts only when record.A has rows and the first row's h() and m() both return false.
			// Its E bytes are written to a file named by its b value.
			if (record.A.e > 0 && !record.A[0].h() && !record.A[0].m())
			{
				// A folder equal to the ao() value sends the file to the user folder instead.
				string text = Path.Combine(Conversions.ToString(Interaction.IIf(Operators.CompareString(folder, StringTable.ao(), false) == 0, AppConfig.k().UserFolder(), folder)), record.A[0].b);
				FileStream fileStream = new FileStream(text, FileMode.Create);
				byte[] array = record.A[0].E;
				fileStream.Write(array, 0, array.Length);
				fileStream.Close();
				// The copy into the exe data folder overwrites, and any failure is swallowed.
				try
				{
					File.Copy(text, Path.Combine(AppConfig.k().ExeDataFolder(), Path.GetFileName(text)), true);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}
			// For a real folder, files matching the pattern in both the exe data folder and the
			// user folder are copied in, skipping names already present. The first failure
			// silently stops the remaining copies.
			if (Operators.CompareString(folder, StringTable.ao(), false) != 0)
			{
				try
				{
					List<string> list = Directory.GetFiles(AppConfig.k().ExeDataFolder(), StringTable.CBm()).ToList<string>();
					list.AddRange(Directory.GetFiles(AppConfig.k().UserFolder(), StringTable.CBm()).ToList<string>());
					foreach (string file in list)
					{
						string destination = Path.Combine(folder, Path.GetFileName(file));
						if (!File.Exists(destination))
						{
							File.Copy(file, destination, true);
						}
					}
				}
				catch (Exception ex2)
				{
					ProjectData.SetProjectError(ex2);
					ProjectData.ClearProjectError();
				}
			}
		}

		public static void ExportAllPages()
		{
			// Each manager row's Column01 id is exported with the ao() folder, so only the first
			// part of ExportAttachments runs, writing to the user folder.
			foreach (ManagerDataSet.ManagerRow row in DebtorRepository2.A(null).Managers)
			{
				ExportAttachments(row.Column01, StringTable.ao(), true);
			}
		}

		/// <summary>
		/// Returns null for an empty id or a null Column61. Otherwise it decodes Column61 into an
		/// image, saves it as PNG in folder under the thumbnail name, and returns it.
		/// </summary>
		public static Image ExtractThumbnail(Guid id, string folder)
		{
			Image result;
			if (id == Guid.Empty)
			{
				result = null;
			}
			else
			{
				// Indexing row 0 sits outside the try, so an id with no manager rows throws
				// instead of returning null.
				ManagerDataSet.ManagerRow row = DebtorRepository2.B(id).Managers[0];
				if (row.IsColumn61Null())
				{
					result = null;
				}
				else
				{
					string text = StringTable.bSz();
					string path = Path.Combine(folder, text);
					if (!Directory.Exists(folder))
					{
						Directory.CreateDirectory(folder);
					}
					try
					{
						Image image = null;
						using (MemoryStream memoryStream = new MemoryStream(row.Column61))
						{
							using (Image loaded = Image.FromStream(memoryStream))
							{
								// The image is copied into a new Bitmap because an image loaded
								// from a stream needs that stream open; the copy outlives both
								// using blocks.
								image = new Bitmap(loaded);
							}
						}
						if (!Information.IsNothing(image))
						{
							image.Save(path, ImageFormat.Png);
						}
						result = image;
					}
					catch (Exception ex)
					{
						ProjectData.SetProjectError(ex);
						log.ErrorFormat(StringTable.CBN(), ex);
						ProjectData.ClearProjectError();
						result = null;
					}
				}
			}
			return result;
		}

		public static string ExportPageHtml(Guid documentId, string folder, ArrayList pages)
		{
			DocumentRecord record = ReportBuilder.LoadDataSetById(documentId);
			string result;
			// Same first-row test as ExportAttachments; otherwise returns an empty string and
			// leaves pages untouched.
			if (record.A.e > 0 && !record.A[0].h() && !record.A[0].m())
			{
				long height = 0L;
				long width = 0L;
				DocumentRecord.ItemImageRecord image = record.A[0];
				// Height and width stay 0 when k() or l() is true.
				if (!image.k())
				{
					height = image.D;
				}
				if (!image.l())
				{
					width = image.d;
				}
				string b = image.b;
				image = null;
				if (!Directory.Exists(folder))
				{
					Directory.CreateDirectory(folder);
				}
				// Writes the item file and copies pattern files into the same folder.
				ExportAttachments(documentId, folder, false);
				// The checked casts throw OverflowException if a stored size exceeds the int
				// range. BuildAndArchive ignores the returned markup and uses only the name added
				// to pages.
				result = checked(BuildPageMarkup(b, (int)height, (int)width, pages, folder));
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		public static string BuildPageMarkup(string fileName, int height, int width, ArrayList pages, string folder)
		{
			// The page id is formatted from the count before fileName is added, so the first page
			// gets index 0.
			string text = string.Format(StringTable.CBn(), pages.Count);
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(StringTable.CBO());
			stringBuilder.Append(StringTable.CBo());
			stringBuilder.Append(((StringTable.CBP() + text) + StringTable.nz()));
			stringBuilder.Append(StringTable.CBp());
			stringBuilder.Append(((StringTable.CBQ() + Conversions.ToString(height)) + StringTable.CBq() + Conversions.ToString(width) + StringTable.CBR()));
			stringBuilder.Append(StringTable.CBr());
			stringBuilder.Append(((StringTable.CBS() + folder) + StringTable.MU() + fileName + StringTable.CBs() + text + StringTable.BPB()));
			stringBuilder.Append(StringTable.CBT());
			stringBuilder.Append(StringTable.CBt());
			stringBuilder.Append(StringTable.CBU());
			stringBuilder.Append(((StringTable.CBu() + folder) + StringTable.MU() + fileName + StringTable.CBV() + text + StringTable.blz()));
			stringBuilder.Append(StringTable.CBv());
			stringBuilder.Append(StringTable.CBW());
			pages.Add(fileName);
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Adds the name first and then uses Count - 1, giving the same numbering as
		/// BuildPageMarkup: 0 for the first page.
		/// </summary>
		public static string RegisterAndBuildMarkup(string fileName, int height, int width, ArrayList pages, string folder)
		{
			pages.Add(fileName);
			return BuildSlideMarkup(fileName, height, width, Conversions.ToString(checked(pages.Count - 1)), folder);
		}

		public static string BuildSlideMarkup(string fileName, int height, int width, string pageId, string folder)
		{
			pageId = string.Format(StringTable.CBn(), pageId);
			// The horizontal offset is minus half the width, rounded to the nearest even integer
			// on ties: width 300 gives -150, width 301 gives -150.5 and then -150.
			int value = checked((int)Math.Round(-((double)width / 2.0)));
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(((StringTable.CBw() + pageId) + StringTable.CBX()));
			stringBuilder.Append(StringTable.CBx());
			stringBuilder.Append(((StringTable.CBY() + pageId) + StringTable.CBX()));
			stringBuilder.Append(((StringTable.CBy() + folder) + StringTable.MU() + fileName + StringTable.CBX()));
			stringBuilder.Append(((((StringTable.CBZ() + Conversions.ToString(height)) + StringTable.CBq() + Conversions.ToString(width)) + StringTable.CBz() + Conversions.ToString(value)) + StringTable.CbA()));
			stringBuilder.Append(StringTable.Cba());
			return stringBuilder.ToString();
		}

		/// <summary>
		/// The stream is disposed after measuring; scale receives the factor applied.
		/// </summary>
		public static Size GetScaledSizeFromBytes(byte[] data, int maxHeight, int maxWidth, [Optional] [DefaultParameterValue(0.0)] ref double scale)
		{
			Size result;
			using (MemoryStream memoryStream = new MemoryStream(data))
			{
				result = GetScaledSizeFromStream(memoryStream, maxHeight, maxWidth, ref scale);
			}
			return result;
		}

		public static Size GetScaledSizeFromStream(Stream stream, int maxHeight, int maxWidth, [Optional] [DefaultParameterValue(0.0)] ref double scale)
		{
			return GetScaledSize(Image.FromStream(stream), maxHeight, maxWidth, ref scale);
		}

		/// <summary>
		/// Images under 110 pixels in both dimensions keep their size with scale 1. Otherwise the
		/// smaller of the two ratios to the limits is applied to both sides, which can enlarge as
		/// well as shrink.
		/// </summary>
		public static Size GetScaledSize(Image image, int maxHeight, int maxWidth, [Optional] [DefaultParameterValue(0.0)] ref double scale)
		{
			Size result;
			if (image.Height < 110 && image.Width < 110)
			{
				scale = 1.0;
				result = new Size(image.Width, image.Height);
			}
			else
			{
				double num = (double)maxHeight / (double)image.Height;
				double num2 = (double)maxWidth / (double)image.Width;
				if (num <= num2)
				{
					// Example: a 400-wide, 200-high image with both limits 100 gives ratios 0.5
					// and 0.25, so scale is 0.25 and the size is 100 by 50.
					scale = num;
				}
				else
				{
					scale = num2;
				}
				int width = checked((int)Math.Round((double)image.Height * scale));
				int height = checked((int)Math.Round((double)image.Width * scale));
				// Despite the local names, the Size gets the image width times scale as its width.
				result = new Size(height, width);
			}
			return result;
		}

		/// <summary>
		/// Adds the thumbnail name when that file exists in the folder and is not listed yet. It
		/// then writes the manifest only if the list is non-empty, the type id is one of two fixed
		/// ids, or the product is known. File.CreateText overwrites an existing manifest.
		/// </summary>
		public static void WriteManifest(ArrayList files, Guid typeId, string folder, string documentPath)
		{
			if (File.Exists(Path.Combine(folder, StringTable.bSz())) && !files.Contains(StringTable.bSz()))
			{
				files.Add(StringTable.bSz());
			}
			if (files.Count > 0 || typeId == CommonHelpers.GuidFromLong(166L) || typeId == CommonHelpers.GuidFromLong(410L) || ReportBase.IsKnownProduct(typeId))
			{
				if (!Directory.Exists(folder))
				{
					Directory.CreateDirectory(folder);
				}
				using (StreamWriter streamWriter = File.CreateText(Path.Combine(folder, StringTable.CBJ())))
				{
					streamWriter.WriteLine(StringTable.CbB());
					// The document entry is the file name with one suffix swapped for the default
					// one.
					streamWriter.WriteLine(StringTable.Cbb() + Path.GetFileName(documentPath.Replace(StringTable.CBh(), StringTable.mu())) + StringTable.CbC());
					foreach (object obj in files)
					{
						string value = Conversions.ToString(obj);
						streamWriter.WriteLine(StringTable.Cbc() + value + StringTable.CbD());
					}
					streamWriter.WriteLine(StringTable.Cbd());
					// An extra line is written when that second file exists in the folder and is
					// not already listed.
					if (File.Exists(Path.Combine(folder, StringTable.CbE())) && !files.Contains(StringTable.CbE()))
					{
						streamWriter.WriteLine(StringTable.Cbe());
					}
					streamWriter.WriteLine(StringTable.CbF());
					streamWriter.Close();
				}
			}
		}

		/// <summary>
		/// Same as WriteManifest, except the document name is written as given and closed with the
		/// same ending as the file entries.
		/// </summary>
		public static void WriteManifestLegacy(ArrayList files, Guid typeId, string folder, string documentPath)
		{
			if (File.Exists(Path.Combine(folder, StringTable.bSz())) && !files.Contains(StringTable.bSz()))
			{
				files.Add(StringTable.bSz());
			}
			if (files.Count > 0 || typeId == CommonHelpers.GuidFromLong(166L) || typeId == CommonHelpers.GuidFromLong(410L) || ReportBase.IsKnownProduct(typeId))
			{
				if (!Directory.Exists(folder))
				{
					Directory.CreateDirectory(folder);
				}
				using (StreamWriter streamWriter = File.CreateText(Path.Combine(folder, StringTable.CBJ())))
				{
					streamWriter.WriteLine(StringTable.CbB());
					streamWriter.WriteLine(StringTable.Cbb() + Path.GetFileName(documentPath) + StringTable.CbD());
					foreach (object obj in files)
					{
						string value = Conversions.ToString(obj);
						streamWriter.WriteLine(StringTable.Cbc() + value + StringTable.CbD());
					}
					streamWriter.WriteLine(StringTable.Cbd());
					if (File.Exists(Path.Combine(folder, StringTable.CbE())) && !files.Contains(StringTable.CbE()))
					{
						streamWriter.WriteLine(StringTable.Cbe());
					}
					streamWriter.WriteLine(StringTable.CbF());
					streamWriter.Close();
				}
			}
		}

		private const int SmallImageHeight = 110;

		private const int SmallImageWidth = 110;

		/// <summary>
		/// Used by GenerateDocumentFile for tracing and by ExtractThumbnail for failures.
		/// </summary>
		private static ILog log = LogManager.GetLogger(typeof(DocumentExporter));

		/// <summary>
		/// Selects the suffix in BuildTypedFilePath; SaveToDestination uses Backup, and the other
		/// callers use Default.
		/// </summary>
		public enum FileKind
		{
			Default,
			Temporary,
			Archive,
			Backup
		}
	}
}
