/*
 * Builds plain-text summaries of a procedure for a given entity. GetSummaryText prefers the file
 * name of a stored document and otherwise falls back to TransformToText. TransformToText picks the
 * first qualifying XSLT view linked to the procedure's kind and loads its stylesheet from the
 * binary folder. It then runs that stylesheet over the XML that BuildReportXml assembles. That XML
 * is a single root element whose CDATA children come from the filtered procedure attributes,
 * procedure dates, manager and debtor data, interest totals spread across three sales tiers, and
 * an optional numbered meeting agenda.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Xml;
using System.Xml.Xsl;
using AmaCore;
using Analysis.Dialogs;
using App.Reporting;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reporting;
using Reports;

namespace App.Reporting2
{
	[ComVisible(true)]
	public class ReportBuilder : ReportBase
	{
		/// <summary>
		/// The base constructor takes the instance id before the user id, so the last two
		/// constructor parameters are passed in swapped order, followed by fixed false,
		/// DateTime.MinValue and false arguments.
		/// </summary>
		public ReportBuilder(Guid lawsuitUID, Guid processUID, Guid caseArchiveUID, Guid userUID, Guid instanceUID) : base(lawsuitUID, processUID, caseArchiveUID, instanceUID, userUID, false, DateTime.MinValue, false)
		{
		}

		/// <summary>
		/// With fileNameOnly set, the result is the first document's file name, or empty when there
		/// is none, and no transform ever runs. Otherwise the transform runs whenever there is no
		/// document or its file name is null.
		/// </summary>
		public static string GetSummaryText(bool fileNameOnly, Guid procedureUID, Guid entityUID)
		{
			string result = string.Empty;
			ReportDataSet documents = ActionRepository.FindAction(procedureUID, entityUID, null);
			if (fileNameOnly)
			{
				if (documents.document.Count > 0)
				{
					result = documents.document[0].file_name;
				}
			}
			else if (documents.document.Count > 0 && !documents.document[0].Isfile_nameNull())
			{
				result = documents.document[0].file_name;
			}
			else
			{
				result = ReportBuilder.TransformToText(procedureUID, entityUID);
			}
			// The replacement is applied on every path, including the empty result.
			return result.Replace(StringTable.dXK(), StringTable.nz());
		}

		/// <summary>
		/// Returns an empty string when no linked view passes every check. Otherwise the first
		/// matching view's output is returned and the loop stops.
		/// </summary>
		public static string TransformToText(Guid procedureUID, Guid entityUID)
		{
			string result = string.Empty;
			ManagerProcedureDataSet dataLawsuit = ProcedureService.LoadByIdentifier(procedureUID);
			foreach (Entity.ContractLink viewRow in LinkRepository.LoadLinks(dataLawsuit.ManagerProcedure[0].KindId, entityUID).view)
			{
				if (!viewRow.IsxsltNull())
				{
					DocumentDataSet dataView = PageGateway.LoadPagesByName(viewRow.xslt);
					if (dataView.DocumentTable.Count > 0 && dataView.DocumentTable[0].task_result_kind == 3)
					{
						XslCompiledTransform xslCompiledTransform = new XslCompiledTransform();
						MemoryStream memoryStream = new MemoryStream();
						if (dataView.DocumentTable[0].task_result_type_id != CommonHelpers.GuidFromLong(447L))
						{
							string text = Path.Combine(AppConfig.Instance().BinaryFolder(), dataView.DocumentTable[0].task_result_file);
							// A missing stylesheet file both shows a warning and aborts with
							// ProgressException, so callers get an exception rather than an empty
							// string.
							if (!File.Exists(text))
							{
								MessageDisplay.ShowWarning(null, StringTable.CaE() + text + Environment.NewLine + StringTable.Cae());
								throw new ProgressException(StringTable.CaE() + text);
							}
							xslCompiledTransform.Load(text, null, new LocalFileResolver());
							// The XML input is built for the page's result type id, which
							// BuildReportXml treats as the template id.
							xslCompiledTransform.Transform(ReportBuilder.BuildReportXml(procedureUID, entityUID, dataView.DocumentTable[0].task_result_type_id), null, memoryStream);
							string @string = Encoding.UTF8.GetString(memoryStream.GetBuffer());
							if (!string.IsNullOrEmpty(@string))
							{
								// The first character of the decoded output is dropped only when
								// the text is longer than one character, so a one-character result
								// is kept whole.
								if (@string.Length > 1)
								{
									@string = @string.Substring(1);
								}
								@string = @string.Replace(StringTable.Kk(), string.Empty);
							}
							result = @string;
							break;
						}
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Elements are appended to the root in a fixed order. Attribute elements come first, then
		/// dates, manager, debtor, interest tiers, attachment path and agenda.
		/// </summary>
		public static XmlDocument BuildReportXml(Guid procedureUID, Guid entityUID, Guid templateUID)
		{
			XmlDocument xmlDocument = new XmlDocument();
			xmlDocument.AppendChild(xmlDocument.CreateXmlDeclaration(StringTable.nK(), StringTable.CBA(), null));
			XmlNode node = xmlDocument.CreateElement(StringTable.blv());
			xmlDocument.AppendChild(node);
			ProjectRecord projectRecord = ProcedureRepository.LoadById(templateUID);
			ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureUID).ManagerProcedure[0];
			ReportTable lawsuit_attrs = new ReportTable();
			foreach (ProjectRecord.ProjectItem viewRow in projectRecord.view)
			{
				// Hidden and unused template items contribute nothing to the attribute table.
				if (!viewRow.invisible && !viewRow.unused)
				{
					Guid entityId = entityUID;
					// An item can redirect its lookup to another entity. Both a null and an empty
					// entityCustomEqual keep the caller's entityUID.
					if (!viewRow.IsentityCustomEqualNull() && !(viewRow.entityCustomEqual == Guid.Empty))
					{
						entityId = viewRow.entityCustomEqual;
					}
					// Each call adds rows to the shared lawsuit_attrs table, so attributes from
					// every item are collected before sorting.
					ChangePersister.FillFiltered(procedure.IdentifierValue4, entityId, viewRow.xml_column, viewRow.schema_control_id, lawsuit_attrs);
				}
			}
			if (lawsuit_attrs.lawsuit_attr.Count > 0)
			{
				lawsuit_attrs.lawsuit_attr.DefaultView.Sort = StringTable.dXk();
				foreach (object obj in lawsuit_attrs.lawsuit_attr.DefaultView)
				{
					DataRowView dataRowView = (DataRowView)obj;
					ReportTable.ReportRow lawsuit_attrRow = (ReportTable.ReportRow)dataRowView.Row;
					// Each element name is the row's node_name joined to its position, so repeated
					// attributes stay distinct.
					node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, lawsuit_attrRow.node_name + StringTable.BJ() + lawsuit_attrRow.position, lawsuit_attrRow.attr_value));
				}
			}
			// The decision date and the expiry date are written only when Column02 is set. The
			// expiry element is also skipped when GetExpiryDate returns DateTime.MinValue.
			if (!procedure.IsColumn02Null())
			{
				node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXL(), CommonHelpers.FormatDate(procedure.DateValue4, CommonHelpers.DateMode.Long)));
				DateTime dateTime = ProcedureService.GetExpiryDate(procedure);
				if (!DateTime.Equals(dateTime, DateTime.MinValue))
				{
					node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXl(), CommonHelpers.FormatDate(dateTime, CommonHelpers.DateMode.Long)));
				}
			}
			ManagerDataSet arbitrManagers = DebtorRepository2.LoadManager(procedure.ManagerId);
			if (arbitrManagers.Managers.Count > 0 && !arbitrManagers.Managers[0].Isfirst_nameNull())
			{
				node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXM(), arbitrManagers.Managers[0].first_name));
			}
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXm(), DebtorRepository2.GetManagerName(procedure.ManagerId, true, null, false, null)));
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXN(), DebtorRepository2.GetManagerShortName(procedure.ManagerId, null)));
			// The debtor field is escaped with SecurityElement.Escape even though it goes into
			// CDATA, so the stylesheet receives entity-escaped text.
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXn(), SecurityElement.Escape(DebtorRepository.GetDebtorField(procedure.DebtorId, null, null))));
			DebtorTable motions = DebtorRepository.LoadDebtorDefault(procedure.DebtorId);
			if (motions.motion.Count > 0 && !motions.motion[0].IsmeetingstartNull())
			{
				node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXO(), motions.motion[0].meetingstart.ToString()));
			}
			if (motions.motion.Count > 0 && !string.IsNullOrEmpty(motions.motion[0].none))
			{
				string text = DebtorNameFormatter.FormatWithCount(motions.motion[0], false);
				node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXo(), text));
			}
			Guid lawsuitId = procedureUID;
			DateTime value = ReportBase.TimeSource.GetCurrentDate();
			// Interest is summed over records fetched since today's date from
			// ReportBase.TimeSource. Null Interest values are skipped, so no rows yields 0.
			DebtorsDataSet resolutions = OrderDataAccess.FetchSinceDateAlternate(lawsuitId, value.Date);
			double interestTotal = 0.0;
			foreach (DebtorsDataSet.DebtorsRow resolutionRow in resolutions.Debtors)
			{
				if (!resolutionRow.IsInterestNull())
				{
					interestTotal += resolutionRow.Interest;
				}
			}
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXP(), interestTotal.ToString(StringTable.bLq())));
			// The interest total is spread over three tiers in turn. A tier that is fully covered
			// reports 100 and its limit is deducted from the total. The first tier that is not
			// fully covered reports the covered share and consumes the rest of the total, so all
			// later tiers report 0. Example: interest 150 with tier limits 100, 200 and 80 gives
			// 100, then 25, then 0.
			double percent = 100.0;
			value = DateTime.Now;
			DateTime date = value.Date;
			SalesReport salesReport = new SalesReport(new Assignment(procedureUID, null));
			double limit = Convert.ToDouble(salesReport.ComputeSalesTotal(1, date, false, 0, 0)) - salesReport.ComputeSalesTotalAsDouble(1, date, 0, 0, true);
			// When both interest and limit are 0, the test fails and the tier keeps 100.
			if (interestTotal < limit)
			{
				percent = Math.Round(interestTotal / limit * 100.0, 2);
				interestTotal = 0.0;
			}
			else if (interestTotal > 0.0)
			{
				interestTotal -= limit;
			}
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXp(), percent.ToString(StringTable.bLq())));
			percent = 100.0;
			limit = Convert.ToDouble(salesReport.ComputeSalesTotal(2, date, false, 0, 0)) - salesReport.ComputeSalesTotalAsDouble(2, date, 0, 0, true);
			if (interestTotal < limit)
			{
				percent = Math.Round(interestTotal / limit * 100.0, 2);
				interestTotal = 0.0;
			}
			else if (interestTotal > 0.0)
			{
				interestTotal -= limit;
			}
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXQ(), percent.ToString(StringTable.bLq())));
			percent = 100.0;
			limit = Convert.ToDouble(salesReport.ComputeSalesTotal(3, date, false, 0, 0)) - salesReport.ComputeSalesTotalAsDouble(3, date, 0, 0, true);
			if (interestTotal < limit)
			{
				percent = Math.Round(interestTotal / limit * 100.0, 2);
				interestTotal = 0.0;
			}
			else if (interestTotal > 0.0)
			{
				interestTotal -= limit;
			}
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXq(), percent.ToString(StringTable.bLq())));
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXR(), ProcedureService.GetAttachmentPath(procedure.ManagerId, procedure.KindId, procedure.DebtorId, null)));
			StringBuilder stringBuilder = new StringBuilder();
			// The agenda is built only when Column03 is set and the decision date is later than
			// CommonHelpers.BaseDate().
			if (!procedure.IsColumn03Null() && DateTime.Compare(procedure.DecisionDate, CommonHelpers.BaseDate()) > 0)
			{
				EligibilityDataSet.EligibilityRecord user_statuses = RecordLoader.FindRowByGuid(templateUID);
				// The checks run in sequence, so a status id found in more than one list ends up
				// with the last matching stage. Excluded beats Legacy, and Legacy beats System.
				// Without any match the stage stays at the default value.
				ProcedureStage stage = default(ProcedureStage);
				if (user_statuses != null && RecordQueries.SystemGuids.Contains(user_statuses.user_status_id))
				{
					stage = ProcedureStage.Stage2;
				}
				if (user_statuses != null && RecordQueries.LegacyGuids.Contains(user_statuses.user_status_id))
				{
					stage = ProcedureStage.Stage0;
				}
				if (user_statuses != null && RecordQueries.ExcludedGuids.Contains(user_statuses.user_status_id))
				{
					stage = ProcedureStage.Stage1;
				}
				ScheduleSet t = BulletinRepository.FetchByTypeWithLog(procedure.IdentifierValue4, stage);
				if (t.array_annuled.Count > 0)
				{
					Guid meetingUID = Guid.Empty;
					// Stage2 looks up the meeting by IdentifierValue10, and every other stage by
					// IdentifierValue9. The id is used only if that row exists among the fetched
					// meetings, otherwise Guid.Empty is passed on.
					if (stage.Equals(ProcedureStage.Stage2))
					{
						if (!procedure.IsColumn40Null())
						{
							ScheduleSet.CreditorMeetingRow annuleds = t.array_annuled.FirstOrDefault((ScheduleSet.CreditorMeetingRow row) => row.uid == procedure.IdentifierValue10);
							if (annuleds != null)
							{
								meetingUID = annuleds.uid;
							}
						}
					}
					else if (!procedure.IsColumn39Null())
					{
						ScheduleSet.CreditorMeetingRow annuleds2 = t.array_annuled.FirstOrDefault((ScheduleSet.CreditorMeetingRow row) => row.uid == procedure.IdentifierValue9);
						if (annuleds2 != null)
						{
							meetingUID = annuleds2.uid;
						}
					}
					BulletinRepository.BulletinDraft[] agendaItems = new MeetingReportBuilder().BuildAgendaItemDtos(meetingUID, false);
					if (agendaItems != null)
					{
						// Agenda items are numbered from 1 in the order BuildAgendaItemDtos
						// returns them.
						long index = 1L;
						foreach (BulletinRepository.BulletinDraft agendaItem in agendaItems)
						{
							stringBuilder.Append(StringTable.CachedString745() + index + StringTable.aCW() + agendaItem.Title + StringTable.CachedString745());
							stringBuilder.Append(StringTable.dXr() + agendaItem.Notes + StringTable.CachedString745());
							index += 1L;
						}
					}
				}
			}
			// The agenda element is always appended and holds an empty string when no agenda was
			// built.
			node.AppendChild(XmlHelper.CreateCDataElement(ref xmlDocument, StringTable.dXS(), stringBuilder.ToString()));
			return xmlDocument;
		}
	}
}
