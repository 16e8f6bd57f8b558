/*
 * Builds a report data source from a document row. It works out a source file and a template file,
 * fingerprints their combined bytes with MD5, and compares the fingerprint with the one stored in
 * the row's Category. On a mismatch it re-reads the field names and filters and writes them, with
 * the new hash, back to the database. On a match it reuses the lists serialized in the row.
 * LoadParts matches the lowercased filters against keys built for every field of every child form.
 * The owners of matching fields become ids in a "SemD…" filter expression. Static helpers append
 * section numbers to field catalog codes, and ToXml extends the base schema with a complexType
 * built from selected ElementType nodes.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Rendering
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ReportDataSource : global::App.Adapters.XmlReport
	{
		protected ArrayList Filters;

		protected global::CreditorRegistry.DocumentDataSet.DocumentRow SourceRecord=null;

		/// <summary>
		/// Format, Data, Parts and Filters are set before the file work because RefreshFromFiles
		/// fills FieldNames and Filters.
		/// </summary>
		public ReportDataSource(global::CreditorRegistry.DocumentDataSet.DocumentRow record, object data, string format)
		{
			Format = format;
			Data = RuntimeHelpers.GetObjectValue(data);
			Parts = new ArrayList();
			Filters = new ArrayList();
			SourceRecord = record;
			global::CreditorRegistry.DocumentDataSet.DocumentRow row = record;
			Title = row.Title;
			string folder = ResolveFolder(record);
			// A shared row takes its template from the owner row, loaded by OwnerId and resolved
			// through that row's Locked flag. The source file still comes from this row's own
			// folder.
			if (row.Shared)
			{
				global::CreditorRegistry.DocumentDataSet.DocumentRow ownerRow = global::DataAccess.PageGateway.LoadPagesById(row.OwnerId).DocumentTable[0];
				string ownerFolder = ResolveFolder(ownerRow);
				TemplatePath = Path.Combine(ownerFolder, ownerRow.Summary);
				SourcePath = Path.Combine(folder, row.Summary);
			}
			else
			{
				// With no owner, both paths are the same. RefreshFromFiles relies on that equality
				// to read the file only once.
				SourcePath = Path.Combine(folder, row.Summary);
				TemplatePath = Path.Combine(folder, row.Summary);
			}
			row = null;
			// Must run after both paths are set. The cast on the next line selects
			// XmlReport.LoadParts rather than the string-returning LoadParts declared in this
			// class.
			RefreshFromFiles();
			((global::App.Adapters.XmlReport)this).LoadParts();
		}

		protected void RefreshFromFiles()
		{
			global::App.Elements.DocumentInfo.Log.DebugFormat("FileFinger for main file: {0}, dop file: {1}", new object[0]);
			byte[] content = null;
			// When the template differs from the source, the buffer holds the source bytes, then
			// the template bytes, then one trailing zero byte. For example, 100 + 50 bytes gives a
			// 151-byte buffer. The checked block throws on length overflow.
			byte[] mainBytes = global::AmaCore.CommonHelpers.ReadAllBytes(SourcePath);
			if (!TemplatePath.Equals(SourcePath))
			{
				byte[] extraBytes = global::AmaCore.CommonHelpers.ReadAllBytes(TemplatePath);
				checked
				{
					byte[] array = new byte[mainBytes.Length + extraBytes.Length + 1];
					mainBytes.CopyTo(array, 0);
					extraBytes.CopyTo(array, mainBytes.Length);
					content = array;
				}
			}
			else
			{
				content = mainBytes;
			}
			// The lowercase hex MD5 of the content is the fingerprint stored in Category.
			string hash = global::AmaCore.CommonHelpers.Md5HexLower(content);
			global::App.Elements.DocumentInfo.Log.DebugFormat("Arr := {0}", hash);
			global::App.Elements.DocumentInfo.Log.DebugFormat("Document: {0} need_produce: {1}", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.GetRowValue(SourceRecord, global::App.Resources.StringTable.DmD(), global::App.Data4.RecordHelper.NullMode.Empty)));
			// The files are reprocessed when no fingerprint is stored, when it is empty, or when
			// the content has changed since the fingerprint was stored.
			if (SourceRecord.IsCategoryNull() || SourceRecord.Category.Equals(string.Empty) || !SourceRecord.Category.Equals(hash))
			{
				global::App.Elements.DocumentInfo.Log.DebugFormat("Processing file...", new object[0]);
				// Filters is passed in and later serialized into Notes, so whatever ReadFieldNames
				// puts into it is cached together with the field names.
				ArrayList arrayList = global::App.Elements.DocumentLoader.ReadFieldNames((global::App.Elements.IComNode)this, Filters);
				checked
				{
					IEnumerator enumerator = default(IEnumerator);
					try
					{
						enumerator = arrayList.GetEnumerator();
						while (enumerator.MoveNext())
						{
							string text = Conversions.ToString(enumerator.Current);
							global::App.Elements.DocumentInfo.Log.DebugFormat(" - {0}: {1}", RuntimeHelpers.GetObjectValue(SourceRecord.Title), RuntimeHelpers.GetObjectValue(text));
							// Names are appended to the existing FieldNames; the list is not
							// cleared first.
							FieldNames.Add(RuntimeHelpers.GetObjectValue(text));
						}
					}
					finally
					{
						if (enumerator is IDisposable)
						{
							(enumerator as IDisposable).Dispose();
						}
					}
					// The row is reloaded by Id into a fresh DataSet and saved through UpdatePage.
					// SourceRecord in memory keeps its old Category, Keywords and Notes.
					global::CreditorRegistry.DocumentDataSet dataSet = global::DataAccess.PageGateway.LoadPagesById(SourceRecord.Id);
					global::CreditorRegistry.DocumentDataSet.DocumentRow row = dataSet.DocumentTable[0];
					row.Category = hash;
					row.Keywords = global::AmaCore.CommonHelpers.SerializeArrayList(FieldNames);
					row.Notes = global::AmaCore.CommonHelpers.SerializeArrayList(Filters);
					global::DataAccess.PageGateway.UpdatePage(dataSet);
				}
			}
			else
			{
				// Cache hit: FieldNames and Filters are replaced from the row's Keywords and Notes
				// without reading the files again.
				FieldNames = global::AmaCore.CommonHelpers.DeserializeArrayList(SourceRecord.Keywords);
				Filters = global::AmaCore.CommonHelpers.DeserializeArrayList(SourceRecord.Notes);
			}
		}

		/// <summary>
		/// A locked row uses the custom template directory; any other row uses the shared folder
		/// from AppConfig.
		/// </summary>
		private string ResolveFolder(global::CreditorRegistry.DocumentDataSet.DocumentRow row)
		{
			string text = global::App.Appointments.AppSettings2.Instance.CustomTemplateDirectory();
			if (!row.Locked)
			{
				text = global::AmaCore.AppConfig.Current().SharedFolder();
			}
			return text;
		}

		/// <summary>
		/// For each value, appends "SemD", then "id=" when withId is true, then the Guid built from
		/// the value converted to long. Entries are joined with " or ". For example, two ids with
		/// withId true give "SemDid=&lt;g1&gt; or SemDid=&lt;g2&gt;", and an empty list gives an
		/// empty string. A value that cannot convert to long throws.
		/// </summary>
		internal static string FormatValueList(IList values, bool withId)
		{
			StringBuilder stringBuilder = new StringBuilder();
			checked
			{
				int num = values.Count - 1;
				for (int i = 0; i <= num; i++)
				{
					stringBuilder.Append("SemD");
					stringBuilder.Append("");
					if (withId)
					{
						stringBuilder.Append("id=");
					}
					stringBuilder.Append(global::AmaCore.CommonHelpers.GuidFromLong(Conversions.ToLong(RuntimeHelpers.GetObjectValue(values[i]))));
					if (withId)
					{
						stringBuilder.Append("");
					}
					stringBuilder.Append("");
					if (i != values.Count - 1)
					{
						stringBuilder.Append(" or ");
					}
				}
				return stringBuilder.ToString();
			}
		}

		[SpecialName]
		public string LoadParts()
		{
			// The id list always starts with the boxed int 161.
			ArrayList arrayList = new ArrayList();
			arrayList.Add(161);
			ArrayList arrayList2 = new ArrayList();
			checked
			{
				IEnumerator enumerator = default(IEnumerator);
				try
				{
					enumerator = Filters.GetEnumerator();
					while (enumerator.MoveNext())
					{
						string text = Conversions.ToString(enumerator.Current);
						// The filters are lowercased because CollectFieldKeys lowercases every key
						// it builds, which makes the comparison case-insensitive.
						arrayList2.Add(text.ToLower());
					}
				}
				finally
				{
					if (enumerator is IDisposable)
					{
						(enumerator as IDisposable).Dispose();
					}
				}
				IEnumerator enumerator2 = default(IEnumerator);
				try
				{
					enumerator2 = GetChildren().GetEnumerator();
					while (enumerator2.MoveNext())
					{
						global::Addresses.BaseForm form = (global::Addresses.BaseForm)enumerator2.Current;
						// Each child form receives the original, not lowercased, Filters list.
						form.KnownFieldNames = Filters;
						IDictionary dictionary = CollectFieldKeys(form);
						IEnumerator enumerator3 = default(IEnumerator);
						try
						{
							enumerator3 = dictionary.Keys.GetEnumerator();
							while (enumerator3.MoveNext())
							{
								global::App.Adapters.XmlFieldElement field = (global::App.Adapters.XmlFieldElement)enumerator3.Current;
								// A field counts only if it has an owner and its lowercased key is
								// among the filters. An array owner adds each element; any other
								// owner adds itself. Values already in the list are skipped.
								if (field.GetOwner() != null && arrayList2.Contains(RuntimeHelpers.GetObjectValue(dictionary[field])))
								{
									if (field.GetOwner() is Array)
									{
										try
										{
											enumerator = ((IEnumerable)field.GetOwner()).GetEnumerator();
											while (enumerator.MoveNext())
											{
												object objectValue = RuntimeHelpers.GetObjectValue(enumerator.Current);
												if (!arrayList.Contains(RuntimeHelpers.GetObjectValue(objectValue)))
												{
													arrayList.Add(RuntimeHelpers.GetObjectValue(objectValue));
												}
											}
											// Skips the single-owner add below once the array
											// elements have been added. The finally block still
											// disposes the enumerator.
											continue;
										}
										finally
										{
											if (enumerator is IDisposable)
											{
												(enumerator as IDisposable).Dispose();
											}
										}
									}
									if (!arrayList.Contains(RuntimeHelpers.GetObjectValue(field.GetOwner())))
									{
										arrayList.Add(RuntimeHelpers.GetObjectValue(field.GetOwner()));
									}
								}
							}
						}
						finally
						{
							if (enumerator3 is IDisposable)
							{
								(enumerator3 as IDisposable).Dispose();
							}
						}
					}
				}
				finally
				{
					if (enumerator2 is IDisposable)
					{
						(enumerator2 as IDisposable).Dispose();
					}
				}
				// Runs after all child forms have been scanned, so it sees the complete id list
				// before the expression is built.
				AddMeetingIfNeeded(arrayList2, arrayList);
				return FormatValueList(arrayList, true);
			}
		}

		/// <summary>
		/// Adds 510L only when the filters match AgendaItem2's default value and 510L is not yet
		/// present. A Meeting2 part is added only when FieldNames lacks the string "510", which
		/// stops the part being added twice.
		/// </summary>
		private void AddMeetingIfNeeded(ArrayList filters, ArrayList ids)
		{
			if (global::App.Calendar.Refresh.AgendaItem2.ContainsDefaultValue(filters) && !ids.Contains(510L))
			{
				ids.Add(510L);
				if (!FieldNames.Contains("510"))
				{
					Parts.Add(new global::App.Calendar.Refresh.Meeting2());
				}
			}
		}

		/// <summary>
		/// Maps each direct field of the form to a lowercase key formatted from the application
		/// directory, the form name and the field key, then adds the nested forms' fields.
		/// Hashtable.Add throws if the same field object is reached twice.
		/// </summary>
		private Hashtable CollectFieldKeys(global::Addresses.BaseForm form, bool recursive = true)
		{
			Hashtable hashtable = new Hashtable();
			checked
			{
				IEnumerator enumerator = default(IEnumerator);
				try
				{
					enumerator = form.GetChildren().GetEnumerator();
					while (enumerator.MoveNext())
					{
						global::App.Adapters.XmlFieldElement field = (global::App.Adapters.XmlFieldElement)enumerator.Current;
						hashtable.Add(field, string.Format(global::App.Resources.StringTable.EZt(), global::App.Appointments.AppSettings2.Instance.AppDirectory(), form.GetName(), field.GetKey()).ToLower());
					}
				}
				finally
				{
					if (enumerator is IDisposable)
					{
						(enumerator as IDisposable).Dispose();
					}
				}
				CollectNestedFieldKeys(form, hashtable);
				return hashtable;
			}
		}

		/// <summary>
		/// Walks the forms returned by GetErrors. A child that has its own nested forms is visited
		/// first, with the prefix extended by the current form name. For example, with form A,
		/// child B and grandchild C, C's fields are keyed with prefix "A", form "B" and child "C";
		/// one level deeper the prefix becomes "A.B".
		/// </summary>
		private void CollectNestedFieldKeys(global::Addresses.BaseForm form, Hashtable keys, string prefix = null)
		{
			ICollection children = form.GetErrors();
			checked
			{
				if (children.Count > 0)
				{
					IEnumerator enumerator = default(IEnumerator);
					try
					{
						enumerator = children.GetEnumerator();
						while (enumerator.MoveNext())
						{
							global::Addresses.BaseForm child = (global::Addresses.BaseForm)enumerator.Current;
							if (child.GetErrors().Count > 0)
							{
								if (prefix == null)
								{
									CollectNestedFieldKeys(child, keys, form.GetName());
								}
								else
								{
									CollectNestedFieldKeys(child, keys, prefix + "." + form.GetName());
								}
							}
							IEnumerator enumerator2 = default(IEnumerator);
							try
							{
								enumerator2 = child.GetChildren().GetEnumerator();
								while (enumerator2.MoveNext())
								{
									global::App.Adapters.XmlFieldElement field = (global::App.Adapters.XmlFieldElement)enumerator2.Current;
									if (prefix == null)
									{
										keys.Add(field, string.Format(global::App.Resources.StringTable.EZU(), global::App.Appointments.AppSettings2.Instance.AppDirectory(), form.GetName(), child.GetName(), field.GetKey()).ToLower());
									}
									else
									{
										keys.Add(field, string.Format(global::App.Resources.StringTable.EZu(), global::App.Appointments.AppSettings2.Instance.AppDirectory(), prefix, form.GetName(), child.GetName(), field.GetKey()).ToLower());
									}
								}
							}
							finally
							{
								if (enumerator2 is IDisposable)
								{
									(enumerator2 as IDisposable).Dispose();
								}
							}
						}
					}
					finally
					{
						if (enumerator is IDisposable)
						{
							(enumerator as IDisposable).Dispose();
						}
					}
				}
			}
		}

		/// <summary>
		/// Selects the FieldTable rows whose ids match the expression built without "id=" and
		/// appends "." plus the section to each Code, so "12" with section 3 becomes "12.3". A
		/// second call appends again, giving "12.3.3".
		/// </summary>
		private static void AssignSectionNumbers(global::CreditorRegistry.FieldCatalog catalog, IList ids, int section)
		{
			checked
			{
				DataRow[] array = catalog.FieldTable.Select(FormatValueList(ids, false));
				int num = 0;
				while (true)
				{
					int num2 = num;
					DataRow[] array2 = array;
					if (num2 >= array2.Length)
					{
						break;
					}
					global::CreditorRegistry.FieldCatalog.FieldRow obj = (global::CreditorRegistry.FieldCatalog.FieldRow)array[num];
					obj.Code = obj.Code + "." + Conversions.ToString(section);
					num++;
				}
			}
		}

		/// <summary>
		/// PrintingBody and the gazette ids share section 5. An id present in two of these lists
		/// receives two suffixes, in call order.
		/// </summary>
		internal static void AssignAllSectionNumbers(global::CreditorRegistry.FieldCatalog catalog)
		{
			AssignSectionNumbers(catalog, global::App.Items.TaxOffice.FieldIds, 2);
			AssignSectionNumbers(catalog, global::App.Items.Court.FieldIds, 3);
			AssignSectionNumbers(catalog, global::App.Calendar.Refresh.Bank2.FieldIds, 4);
			AssignSectionNumbers(catalog, global::App.Items.PrintingBody.FieldIds, 5);
			AssignSectionNumbers(catalog, global::App.Rendering.PublicationForm.GazetteFieldIds, 5);
			AssignSectionNumbers(catalog, global::App.Items.Organization.FieldIds, 6);
			AssignSectionNumbers(catalog, global::App.Items.FiscalBody.FieldIds, 7);
			AssignSectionNumbers(catalog, global::App.Items.SelfRegulatoryOrganization.FieldIds, 9);
			AssignSectionNumbers(catalog, global::App.Calendar.Refresh.Creditor2.FieldIds, 1);
		}

		/// <summary>
		/// Looks up the ElementType node whose name attribute equals name. If one is found, a new
		/// element is appended to parent, holding copies of the node's group content (as type) and
		/// its minOccurs content. If none is found, nothing is appended.
		/// </summary>
		private static void AppendElementType(XmlDocument document, XmlNode parent, string name)
		{
			XmlNode xmlNode = document.SelectSingleNode("//ElementType[@name='" + name + "']");
			if (xmlNode != null)
			{
				XmlNode xmlNode2 = document.CreateElement("element");
				XmlElement xmlElement = document.CreateElement("type");
				xmlElement.InnerXml = xmlNode["group"].InnerXml;
				xmlNode2.AppendChild(xmlElement);
				XmlElement xmlElement2 = document.CreateElement("minOccurs");
				xmlElement2.InnerXml = xmlNode["minOccurs"].InnerXml;
				xmlNode2.AppendChild(xmlElement2);
				parent.AppendChild(xmlNode2);
			}
		}

		/// <summary>
		/// Starts from the base document and appends one complexType to the /xsd:schema root, using
		/// the namespace bound to the document element's "xsd" prefix. The nine element types are
		/// then appended in exactly the order written.
		/// </summary>
		public override XmlDocument ToXml()
		{
			checked
			{
				XmlDocument xmlDocument = base.ToXml();
				XmlNode xmlNode = xmlDocument.CreateElement("complexType");
				XmlNamespaceManager namespaceManager = new XmlNamespaceManager(xmlDocument.NameTable);
				namespaceManager.AddNamespace("xsd", xmlDocument.DocumentElement.GetNamespaceOfPrefix("xsd"));
				xmlDocument.SelectSingleNode("/xsd:schema", namespaceManager).AppendChild(xmlNode);
				AppendElementType(xmlDocument, xmlNode, "411");
				AppendElementType(xmlDocument, xmlNode, "413");
				AppendElementType(xmlDocument, xmlNode, "412");
				AppendElementType(xmlDocument, xmlNode, "418");
				AppendElementType(xmlDocument, xmlNode, "419");
				AppendElementType(xmlDocument, xmlNode, "414");
				AppendElementType(xmlDocument, xmlNode, "415");
				AppendElementType(xmlDocument, xmlNode, "416");
				AppendElementType(xmlDocument, xmlNode, "417");
				return xmlDocument;
			}
		}
	}
}
