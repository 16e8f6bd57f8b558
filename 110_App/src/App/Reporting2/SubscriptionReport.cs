/*
 * Turns report item rows into XML message elements and, after export, records one submission row
 * per entry in abjs. WriteContent reads the rows for abjx. Each row with non-blank B text becomes
 * an element named from a number derived from the row's a Guid. RequiresSignature chooses the
 * element's form: a CDATA element, or a hyphenated element with a type attribute and a Message
 * child. FinalizeExport looks up a booking id and loads the existing rows for three keys. It then
 * updates the matching rows, or inserts new ones when none were loaded.
 */
using AmaCore;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reports;
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Reporting2
{
	[ComVisible(true)]
	public class SubscriptionReport : ReportBase
	{
		protected override void WriteContent(XmlDocument msgDoc, XmlElement Parent)
		{
			// When the report is not loaded, no elements are written and no step events are
			// raised.
			if (this.isLoaded)
			{
				ReportDataSet MersBelayOtherProtocols = ActionRepository.FindActionsByProcessOn(this.abjx, null);
				foreach (ReportDataSet.ReportItemRow curOtherProtocol in MersBelayOtherProtocols.A)
				{
					// A row is kept only when E() is false and B, once trimmed, is not empty, so a
					// B of only spaces is skipped; a binary StrComp returns 0 only on an exact
					// match.
					bool flag = !curOtherProtocol.E() && Strings.StrComp(curOtherProtocol.B.Trim(), string.Empty, CompareMethod.Binary) != 0;
					if (flag)
					{
						// The same a Guid always yields the same msgNum, so a given row always
						// gets the same tag name.
						long msgNum = CommonHelpers.GuidToLong(curOtherProtocol.a);
						if (!this.RequiresSignature())
						{
							string xmlMsgTagName = "Element_" + Conversions.ToString(msgNum);
							// The ampersand is doubled up before the text is wrapped in CDATA, so
							// the receiver sees "&amp;" inside the section.
							Parent.AppendChild(XmlHelper.CreateCDataElement(ref msgDoc, xmlMsgTagName, curOtherProtocol.B.Replace("&", "&amp;")));
						}
						else
						{
							string xmlMsgKind = "Element_" + Conversions.ToString(msgNum);
							// With msgNum 42, for example, the element is named "Element-42" and
							// its type attribute holds "Element_42".
							XmlNode childDataProtocol = msgDoc.CreateElement(xmlMsgKind.Replace("_", "-"));
							childDataProtocol.Attributes.Append(msgDoc.CreateAttribute("type"));
							childDataProtocol.Attributes["type"].InnerText = xmlMsgKind;
							XmlNode childDataMessage = msgDoc.CreateElement("Message");
							try
							{
								string childDataMessageContent = XmlHelper.EscapeText(curOtherProtocol.B).Replace("&", "&amp;");
								// InnerXml parses the string as markup, so content that is not
								// well-formed XML throws here and is handled by the catch below.
								childDataMessage.InnerXml = childDataMessageContent;
							}
							catch (Exception ex)
							{
								ProjectData.SetProjectError(ex);
								Exception ex2 = ex;
								// On failure the Message element gets a fixed placeholder text and
								// is still appended, so one bad row does not stop the export. The
								// log keeps the row's a value and its raw B text.
								childDataMessage.InnerXml = "Сообщение не добавлено в отправку!";
								this.log.Error("Error in adding child message body", ex2);
								this.log.ErrorFormat("Bad Message kind = {0}; content = {1}", curOtherProtocol.a, curOtherProtocol.B);
								ProjectData.ClearProjectError();
							}
							childDataProtocol.AppendChild(childDataMessage);
							Parent.AppendChild(childDataProtocol);
						}
					}
					// Raised once per row, skipped rows included, so progress advances once for
					// every row in the set.
					this.RaiseStepCompleted();
				}
			}
		}

		protected override void FinalizeExport()
		{
            // All five Guids must be set; if any is empty, nothing is loaded or saved.
            if (!(this.RecordId == Guid.Empty) && !(this.GetPrimaryGuid() == Guid.Empty) && !(this.abks == Guid.Empty) && !(this.ReportRefId == Guid.Empty) && !(this.abju == Guid.Empty))
            {
                Guid OblID = ProcedureService.FindBookingId(this.RecordId, this.GetPrimaryGuid(), this.abks, null);
                CreditorRegistry.R SubmissionData = ChangePersister.LoadByThreeKeys(OblID, this.ReportRefId, this.abju);
                // This one check fixes the mode for the whole loop. If rows already exist, the
                // loop only updates them; otherwise it creates a new row for every message.
                bool QueryMERSBelayData = SubmissionData.A.E > 0;
                CreditorRegistry.R.evd SubmissionRow = null;
                foreach (InternalDataSet.FlagRow2 msg in this.abjs)
                {
                    if (QueryMERSBelayData)
                    {
                        // When rows already exist, the loop stops at the match for this message.
                        // If none matches, the message is skipped and no row is changed.
                        SubmissionRow = null;
                        foreach (CreditorRegistry.R.evd existingRow in SubmissionData.A)
                        {
                            if (existingRow.A == OblID && existingRow.a == this.ReportRefId && existingRow.B == this.abju && existingRow.b == msg.Identifier)
                            {
                                SubmissionRow = existingRow;
                                break;
                            }
                        }
                        if (SubmissionRow == null)
                        {
                            continue;
                        }
                    }
                    else
                    {
                        // The new row is keyed by the same four values used for matching in update
                        // mode. It is added to the table only at the end of the iteration, after C
                        // and c are set.
                        SubmissionRow = SubmissionData.A.f();
                        SubmissionRow.A = OblID;
                        SubmissionRow.a = this.ReportRefId;
                        SubmissionRow.B = this.abju;
                        SubmissionRow.b = msg.Identifier;
                    }
                    // Both modes stamp the time from TimeSource and copy c from the message.
                    SubmissionRow.C = ReportBase.TimeSource.A();
                    SubmissionRow.c = msg.c;
                    if (!QueryMERSBelayData)
                    {
                        SubmissionData.A.A(SubmissionRow);
                    }
                }
                // In insert mode with an empty abjs, E stays 0 and nothing is written. Otherwise
                // UpdateModified saves the changed rows or InsertAdded saves the new ones, never
                // both.
                if (SubmissionData.A.E > 0)
                {
                    if (QueryMERSBelayData)
                    {
                        ChangePersister.UpdateModified(SubmissionData);
                        return;
                    }
                    ChangePersister.InsertAdded(SubmissionData);
                }
            }
        }

		/// <summary>
		/// LogEventID is passed to the base before ObligorID, and the base date argument is always
		/// DateTime.MinValue.
		/// </summary>
		public SubscriptionReport(Guid AbonentID, Guid SubscriberID, Guid ProfileID, Guid ObligorID, Guid LogEventID, Guid ReportRefID, Guid ExchangeReceiptID, bool TestMode = false, bool DebugSend = false) : base(AbonentID, SubscriberID, ProfileID, LogEventID, ObligorID, TestMode, DateTime.MinValue, DebugSend)
		{
			this.log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
			this.ReportRefId = ReportRefID;
			this.reportId = ExchangeReceiptID;
		}
		private ILog log;
		/// <summary>
		/// Used by FinalizeExport both as a lookup key and as a value written into new rows.
		/// </summary>
		public Guid ReportRefId;
	}
}
