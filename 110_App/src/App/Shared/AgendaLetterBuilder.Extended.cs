/*
 * Builds and opens printable letters for a creditor meeting. Each public method loads the manager,
 * procedure and debtor rows for the given ids and stops if ProcedureDialogs.CheckProcedureData
 * rejects them. It then shows a modal message editor whose OK result supplies the letter text; the
 * two obsolete methods skip the editor when given a non-empty message, and cancelling ends the
 * method with no window shown. Next it creates a template chosen by whether the debtor is an
 * individual, lets the ProcedureDialogs fill helpers add party and debtor data, and writes meeting
 * values into document.ResourceFilter under StringTable keys. Finally it opens the result by name
 * through ShowDocumentWindow; the methods differ mainly in the report that seeds the editor and
 * the keys they set.
 */
using System;
using System.Text;
using System.Windows.Forms;
using App.Resources;

namespace App.Shared
{
	/// <summary>
	/// Holds no fields; each letter is assembled only from the arguments and the rows loaded inside
	/// that call.
	/// </summary>
	public static class MeetingLetterWriter
	{
		/// <summary>
		/// Agenda notice drafted from text builders on meeting rather than from a typed report. A
		/// non-empty message is used verbatim and bypasses the editor. With a null or empty
		/// message, one of three builders is picked by debtor kind and meeting form, and the user
		/// edits the draft in the dialog.
		/// </summary>
		[Obsolete("Use AssemblyMessage2")]
		public static void PrintAgendaLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, string message = null)
		{
			// All three loads run before any check, so every id is queried even when one of them
			// finds nothing; the procedure lookup uses all three ids together.
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			// When the loaded sets fail the check, nothing is created or shown, and the void
			// return gives the caller no way to tell this apart from a cancelled dialog.
			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			// Only the first row of each set is used, and it is read only after the check above
			// has passed.
			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			// The individual flag drives both the template picked by CreateDocument and, further
			// down, which draft builder is used.
			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);
			// Clearing the filter before any of this method's SetValue calls means it holds only
			// what is written after this point.
			document.ResourceFilter.Clear();

			// These two fills run before the editor, so they happen even if the user then cancels.
			// They take no document argument and act through ProcedureDialogs.
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);

			var messageText = message;
			// Non-empty caller text is final and skips both the draft and the editor; null and the
			// empty string are treated alike.
			if (string.IsNullOrEmpty(message))
			{
				messageText = string.Empty;

				// All four branches pass the same rows and the GetActionTime value. Individual
				// debtors in person get their own builder, companies in person use
				// BuildInPersonMessage, and every absentee meeting uses BuildMessage whatever the
				// debtor kind.
				if (isIndividual)
				{
					if (meeting.IsInPerson())
					{
						messageText = meeting.BuildIndividualInPersonMessage(procedure, manager, debtor, meeting.GetActionTime());
					}
					else
					{
						messageText = meeting.BuildMessage(procedure, manager, debtor, meeting.GetActionTime());
					}
				}
				else
				{
					if (meeting.IsInPerson())
					{
						messageText = meeting.BuildInPersonMessage(procedure, manager, debtor, meeting.GetActionTime());
					}
					else
					{
						messageText = meeting.BuildMessage(procedure, manager, debtor, meeting.GetActionTime());
					}
				}

				// The draft is passed in as plain text together with two captions and the
				// procedure's IdentifierValue4. The edited text is read back from Comment, whereas
				// the typed-report editors below use GetMessageText.
				var editor = new global::App.Storage.MessageEditorForm(messageText, StringTable.AgendaDialogCaption(), StringTable.LocalText616(), procedure.IdentifierValue4);

				// Any result other than OK returns, so closing the dialog counts as a cancel; in
				// that case the document already created and partly filled is never shown.
				if (editor.ShowDialog(owner) == DialogResult.OK)
				{
					messageText = editor.Comment;
				}
				else
				{
					return;
				}
			}

			// The party fills come after the editor, so they run only for a confirmed letter.
			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			// Date and time go under separate keys, and both are formatted with the current
			// culture's short patterns.
			document.ResourceFilter.SetValue(StringTable.MeetingDateKey(), meeting.GetMeetingTime().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MeetingTimeKey(), meeting.GetMeetingTime().ToShortTimeString());
			// For in-person meetings the stored address is printed as is. For absentee meetings it
			// first passes through a regex substitution using StringTable's pattern and
			// replacement; where the pattern does not match, Regex.Replace returns the text
			// unchanged.
			if (meeting.IsInPerson())
			{
				document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), meeting.GetMeetingAddress().AddressString);
			}
			else
			{
				document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			}
			// Only the registration start supplies a date; the registration end contributes just
			// its time of day.
			document.ResourceFilter.SetValue(StringTable.RegistrationDateKey(), meeting.GetRegistrationStart().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.RegistrationStartTimeKey(), meeting.GetRegistrationStart().ToShortTimeString());
			document.ResourceFilter.SetValue(StringTable.RegistrationEndTimeKey(), meeting.GetRegistrationEnd().ToShortTimeString());
			// The registration address is the meeting address, with the same in-person and
			// absentee handling as above.
			if (meeting.IsInPerson())
			{
				document.ResourceFilter.SetValue(StringTable.RegistrationAddressKey(), meeting.GetMeetingAddress().AddressString);
			}
			else
			{
				document.ResourceFilter.SetValue(StringTable.RegistrationAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			}
			// The review period is written like registration: one date taken from the start,
			// followed by the start and end times.
			document.ResourceFilter.SetValue(StringTable.ReviewDateKey(), meeting.GetReviewStart().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.ReviewStartTimeKey(), meeting.GetReviewStart().ToShortTimeString());
			document.ResourceFilter.SetValue(StringTable.ReviewEndTimeKey(), meeting.GetReviewEnd().ToShortTimeString());
			// The form key receives one of two fixed texts, chosen by IsInPerson.
			document.ResourceFilter.SetValue(StringTable.MeetingFormKey(), meeting.IsInPerson() ? StringTable.InPersonFormText() : StringTable.AbsenteeFormText());
			// Unlike registration, the review address comes from its own GetReviewAddress value.
			if (meeting.IsInPerson())
			{
				document.ResourceFilter.SetValue(StringTable.ReviewAddressKey(), meeting.GetReviewAddress().AddressString);
			}
			else
			{
				document.ResourceFilter.SetValue(StringTable.ReviewAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetReviewAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			}
			// Court text and decision date are read from the procedure row. The date uses the same
			// short date format as the meeting fields.
			document.ResourceFilter.SetValue(StringTable.CourtKey(), procedure.TextValue3);
			document.ResourceFilter.SetValue(StringTable.DecisionDateKey(), procedure.DateValue1.Date.ToShortDateString());
			// The same edited text is stored under two keys, so the template can read it from
			// either one.
			document.ResourceFilter.SetValue(StringTable.MessageTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);
			// The title is the same caption the editor was given, run through ResolveLabel.
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.LocalText616()));
			document.ResourceFilter.SetValue(StringTable.ManagerKey(), manager.Column25);
			document.ResourceFilter.SetValue(StringTable.PartyKey(), global::App.Efrsb.CreditorReport.FormatHelper.FormatPartyOrDefault(procedure));

			// The window is opened with a null owner, because this variant has no document-owner
			// parameter.
			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.AgendaDocumentName(), null);
		}

		/// <summary>
		/// Current agenda notice. The editor is seeded with an AgendaNotice TypedReport built from
		/// the meeting settings, the caller cannot supply the text, and the document window can be
		/// given its own owner. Compared with the obsolete variant, it also writes the numbered
		/// agenda list and a manager copy value.
		/// </summary>
		public static void PrintAgendaLetterWithDialog(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);
			document.ResourceFilter.Clear();

			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);

			// Starts empty and is replaced only by the editor's text, since this variant takes no
			// message from the caller.
			var messageText = string.Empty;

			// This is the only typed report in the class that receives the debtor's real
			// individual flag. The false second argument marks it as not a standard report, in the
			// same slot that the invitation and notice methods fill from isStandardReport.
			var editor = new global::App.Storage.MessageEditorForm(new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.AgendaNotice, isIndividual), false, StringTable.AgendaDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				// The text is read with GetMessageText because this editor holds a report rather
				// than a plain draft string.
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			document.ResourceFilter.SetValue(StringTable.MeetingDateKey(), meeting.GetMeetingTime().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MeetingTimeKey(), meeting.GetMeetingTime().ToShortTimeString());
			if (meeting.IsInPerson())
			{
				document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), meeting.GetMeetingAddress().AddressString);
			}
			else
			{
				document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			}
			document.ResourceFilter.SetValue(StringTable.RegistrationDateKey(), meeting.GetRegistrationStart().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.RegistrationStartTimeKey(), meeting.GetRegistrationStart().ToShortTimeString());
			document.ResourceFilter.SetValue(StringTable.RegistrationEndTimeKey(), meeting.GetRegistrationEnd().ToShortTimeString());
			if (meeting.IsInPerson())
			{
				document.ResourceFilter.SetValue(StringTable.RegistrationAddressKey(), meeting.GetMeetingAddress().AddressString);
			}
			else
			{
				document.ResourceFilter.SetValue(StringTable.RegistrationAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			}
			document.ResourceFilter.SetValue(StringTable.ReviewDateKey(), meeting.GetReviewStart().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.ReviewStartTimeKey(), meeting.GetReviewStart().ToShortTimeString());
			document.ResourceFilter.SetValue(StringTable.ReviewEndTimeKey(), meeting.GetReviewEnd().ToShortTimeString());
			document.ResourceFilter.SetValue(StringTable.MeetingFormKey(), meeting.IsInPerson() ? StringTable.InPersonFormText() : StringTable.AbsenteeFormText());
			// The agenda is written as the multi-line text produced by BuildAgendaItemsText.
			document.ResourceFilter.SetValue(StringTable.AgendaKey(), BuildAgendaItemsText(meeting));
			if (meeting.IsInPerson())
			{
				document.ResourceFilter.SetValue(StringTable.ReviewAddressKey(), meeting.GetReviewAddress().AddressString);
			}
			else
			{
				document.ResourceFilter.SetValue(StringTable.ReviewAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetReviewAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			}
			document.ResourceFilter.SetValue(StringTable.CourtKey(), procedure.TextValue3);
			document.ResourceFilter.SetValue(StringTable.DecisionDateKey(), procedure.DateValue1.Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MessageTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.LocalText616()));
			document.ResourceFilter.SetValue(StringTable.ManagerKey(), manager.Column25);
			// The manager value is written under both the manager key and the copy key.
			document.ResourceFilter.SetValue(StringTable.ManagerCopyKey(), manager.Column25);
			document.ResourceFilter.SetValue(StringTable.PartyKey(), global::App.Efrsb.CreditorReport.FormatHelper.FormatPartyOrDefault(procedure));

			// documentOwner, not owner, parents the document window; both default to null.
			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.AgendaDocumentName(), documentOwner);
		}

		/// <summary>
		/// Joins the agenda items in the order GetAgendaItems returns them. Each item becomes its
		/// list number, StringTable.ItemSeparator and its question title, and AppendLine adds
		/// Environment.NewLine after every item, including the last. Two items therefore give two
		/// lines, each ending in a line break, and an empty agenda gives an empty string.
		/// </summary>
		private static string BuildAgendaItemsText(global::Analysis.Dialogs.ItemStatusHelper meeting)
		{
			var builder = new StringBuilder();
			foreach (var item in meeting.GetAgendaItems())
			{
				// Concatenation converts the number to text, and a null title contributes nothing
				// to the line.
				builder.AppendLine(item.номерВсписке + StringTable.ItemSeparator() + item.названиеВопроса);
			}

			return builder.ToString();
		}

		/// <summary>
		/// Result letter drafted by meeting.BuildResultMessage. As in the obsolete agenda method, a
		/// non-empty message bypasses the editor. Here the document and all fills come only after
		/// the text is settled, and the filter is not cleared first.
		/// </summary>
		[Obsolete("Use AssemlbyResultMessage2")]
		public static void PrintResultLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, string message = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var messageText = message;
			if (string.IsNullOrEmpty(message))
			{
				// BuildResultMessage takes no action time, unlike the agenda builders.
				messageText = meeting.BuildResultMessage(procedure, manager, debtor);

				// The editor's second caption and the document title below both use
				// ResultDocumentTitle.
				var editor = new global::App.Storage.MessageEditorForm(messageText, StringTable.ResultDialogCaption(), StringTable.ResultDocumentTitle(), procedure.IdentifierValue4);

				if (editor.ShowDialog(owner) == DialogResult.OK)
				{
					messageText = editor.Comment;
				}
				else
				{
					return;
				}
			}

			// The template is created only once the text is final, so a cancelled dialog never
			// reaches CreateDocument in this method.
			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			// The four fills run together right after creation, with no ResourceFilter.Clear
			// before them in this method.
			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.ResultDocumentTitle()));
			// The result text goes under its own result key rather than the letter or message text
			// keys.
			document.ResourceFilter.SetValue(StringTable.ResultTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.MeetingFormKey(), meeting.IsInPerson() ? StringTable.InPersonFormText() : StringTable.AbsenteeFormText());

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.ResultDocumentName(), null);
		}

		/// <summary>
		/// Current result letter. The editor gets a MeetingResult TypedReport whose individual flag
		/// is passed as false, while isIndividual is computed only after the dialog and affects
		/// just the template choice. This method writes the manager copy key but not the plain
		/// manager key.
		/// </summary>
		public static void PrintResultLetterWithDialog(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var messageText = string.Empty;

			// The MeetingResult report is built from the meeting settings, and the editor is again
			// told it is not a standard report.
			var editor = new global::App.Storage.MessageEditorForm(new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.MeetingResult, false), false, StringTable.ResultDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.ResultDocumentTitle()));
			document.ResourceFilter.SetValue(StringTable.ResultTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.ManagerCopyKey(), manager.Column25);
			document.ResourceFilter.SetValue(StringTable.MeetingFormKey(), meeting.IsInPerson() ? StringTable.InPersonFormText() : StringTable.AbsenteeFormText());

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.ResultDocumentName(), documentOwner);
		}

		/// <summary>
		/// Invitation letter. The settings' UseStandardReport flag chooses between a generic
		/// ReportBase and a settings-driven TypedReport, and the editor is told which of the two it
		/// received.
		/// </summary>
		public static void PrintInvitationLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var messageText = string.Empty;

			// Stays false unless the standard branch runs, and is passed to the editor alongside
			// the report.
			var isStandardReport = false;
			global::App.Efrsb.CreditorReport.ReportBase report;
			// When the flag is set, the report is a ReportBase of kind Invitation with an
			// unspecified court act kind and a null last argument. Otherwise it is a TypedReport
			// of the same kind with the debtor flag false.
			if (meeting.GetSettings().UseStandardReport)
			{
				report = new global::App.Efrsb.CreditorReport.ReportBase(global::App.Efrsb.CreditorReport.MessageKind.Invitation, procedure, manager, debtor, global::App.Efrsb.CreditorReport.CourtActKind.Unspecified, null);
				isStandardReport = true;
			}
			else
			{
				report = new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.Invitation, false);
			}
			var editor = new global::App.Storage.MessageEditorForm(report, isStandardReport, StringTable.InvitationDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			document.ResourceFilter.SetValue(StringTable.MeetingDateKey(), meeting.GetMeetingTime().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MeetingTimeKey(), meeting.GetMeetingTime().ToShortTimeString());
			// The regex substitution is applied to the meeting address unconditionally here,
			// whatever the meeting form; unlike the agenda letters, in-person meetings get no
			// separate branch.
			document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			// LocalText618 serves both as the resolved document title and as the name of the
			// window opened at the end.
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.LocalText618()));
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.PartyKey(), global::App.Efrsb.CreditorReport.FormatHelper.FormatPartyOrDefault(procedure));

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.LocalText618(), documentOwner);
		}

		/// <summary>
		/// Notice letter. It uses the same report selection as the invitation, but of kind Notice,
		/// and writes only the case, title and letter text into the document. Here owner has no
		/// default value.
		/// </summary>
		public static void PrintNoticeLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var messageText = string.Empty;

			var isStandardReport = false;
			global::App.Efrsb.CreditorReport.ReportBase report;
			// Same switch as in the invitation method, with MessageKind.Notice in both branches.
			if (meeting.GetSettings().UseStandardReport)
			{
				report = new global::App.Efrsb.CreditorReport.ReportBase(global::App.Efrsb.CreditorReport.MessageKind.Notice, procedure, manager, debtor, global::App.Efrsb.CreditorReport.CourtActKind.Unspecified, null);
				isStandardReport = true;
			}
			else
			{
				report = new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.Notice, false);
			}
			var editor = new global::App.Storage.MessageEditorForm(report, isStandardReport, StringTable.NoticeDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			// LocalText619 is used both for the title and for the window name.
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.LocalText619()));
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.LocalText619(), documentOwner);
		}

		/// <summary>
		/// Voting letter. The template and most fills are prepared before the editor; only
		/// FillPartyFields waits for a confirmed text. No case value is written to the document.
		/// </summary>
		public static void PrintVotingLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);

			var messageText = string.Empty;

			// A Voting TypedReport is built from the meeting settings, with the debtor flag false
			// and marked as not a standard report.
			var editor = new global::App.Storage.MessageEditorForm(new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.Voting, false), false, StringTable.VotingDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.MeetingDateKey(), meeting.GetMeetingTime().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MeetingTimeKey(), meeting.GetMeetingTime().ToShortTimeString());
			// As in the invitation, the address is always substituted, regardless of the meeting
			// form.
			document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			// The agenda is written as GetAgendaText, not as the numbered list used by the agenda
			// notice.
			document.ResourceFilter.SetValue(StringTable.AgendaTextKey(), meeting.GetAgendaText());
			// Written with bool.ToString, so the template receives "True" or "False".
			document.ResourceFilter.SetValue(StringTable.InPersonKey(), meeting.IsInPerson().ToString());
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.VotingDocumentName()));

			document.ResourceFilter.SetValue(StringTable.PartyKey(), global::App.Efrsb.CreditorReport.FormatHelper.FormatPartyOrDefault(procedure));

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.VotingDocumentName(), documentOwner);
		}

		/// <summary>
		/// Proxy letter. Besides the edited text, it writes the meeting day as the proxy date, the
		/// member count and a total amount looked up for the procedure.
		/// </summary>
		public static void PrintProxyLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var messageText = string.Empty;

			var editor = new global::App.Storage.MessageEditorForm(new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.Proxy, false), false, StringTable.ProxyDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.ProxyDocumentName()));
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);
			// The proxy date is the meeting's day, not the day of printing.
			document.ResourceFilter.SetValue(StringTable.ProxyDateKey(), meeting.GetMeetingTime().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MemberCountKey(), meeting.GetMemberCount().ToString());
			// The total is queried for the procedure's IdentifierValue4 with the fixed argument 2
			// and DateTime.Now. Printing the same letter on another day or at another time can
			// therefore give a different figure.
			document.ResourceFilter.SetValue(StringTable.TotalAmountKey(), global::DataAccess.AmountQueries.GetTotalAmountForDay(procedure.IdentifierValue4, 2, DateTime.Now).ToString());

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.ProxyDocumentName(), documentOwner);
		}

		/// <summary>
		/// Minutes letter. It follows the agenda notice's order: clear the filter, run the debtor
		/// fills, show the editor, then run the party fills. The editor is seeded with a Minutes
		/// TypedReport, and GetAgendaText fills the minutes key.
		/// </summary>
		public static void PrintMinutesLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner = null, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);
			// Cleared before the debtor fills, as in the agenda methods, so a cancel leaves this
			// cleared and partly filled document unshown.
			document.ResourceFilter.Clear();

			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);

			var messageText = string.Empty;

			var editor = new global::App.Storage.MessageEditorForm(new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.Minutes, false), false, StringTable.MinutesDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			document.ResourceFilter.SetValue(StringTable.MeetingDateKey(), meeting.GetMeetingTime().Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.MeetingTimeKey(), meeting.GetMeetingTime().ToShortTimeString());
			document.ResourceFilter.SetValue(StringTable.MeetingAddressKey(), System.Text.RegularExpressions.Regex.Replace(meeting.GetMeetingAddress().AddressString, StringTable.AddressPattern(), StringTable.AddressReplacement()));
			document.ResourceFilter.SetValue(StringTable.CourtKey(), procedure.TextValue3);
			document.ResourceFilter.SetValue(StringTable.DecisionDateKey(), procedure.DateValue1.Date.ToShortDateString());
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);
			document.ResourceFilter.SetValue(StringTable.MinutesTextKey(), meeting.GetAgendaText());
			// LocalText622 is used both for the title and for the window name.
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.LocalText622()));
			document.ResourceFilter.SetValue(StringTable.ManagerKey(), manager.Column25);
			document.ResourceFilter.SetValue(StringTable.PartyKey(), global::App.Efrsb.CreditorReport.FormatHelper.FormatPartyOrDefault(procedure));

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.LocalText622(), documentOwner);
		}

		/// <summary>
		/// Confirmation letter. The document is created after the editor and receives only the
		/// case, title and letter text.
		/// </summary>
		public static void PrintConfirmationLetter(global::Analysis.Dialogs.ItemStatusHelper meeting, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window owner, IWin32Window documentOwner = null)
		{
			var managers = global::DataAccess.DebtorRepository2.LoadManagers(managerId);
			var procedures = global::DataSync.ProcedureService.LoadBooking(managerId, procedureId, debtorId);
			var debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId);

			if (!global::App.Storage.ProcedureDialogs.CheckProcedureData(managers, procedures, debtors))
			{
				return;
			}

			var procedure = procedures.Procedures[0];
			var manager = managers.Managers[0];
			var debtor = debtors.Debtors[0];

			var messageText = string.Empty;

			var editor = new global::App.Storage.MessageEditorForm(new global::App.Efrsb.Messages.TypedReport(procedure, manager, debtor, meeting.GetSettings(), global::App.Efrsb.CreditorReport.MessageKind.Confirmation, false), false, StringTable.ConfirmationDialogCaption());

			if (editor.ShowDialog(owner) == DialogResult.OK)
			{
				messageText = editor.GetMessageText();
			}
			else
			{
				return;
			}

			var isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			var document = global::App.Storage.ProcedureDialogs.CreateDocument(isIndividual);

			global::App.Storage.ProcedureDialogs.FillPartyIdentifiers(manager);
			global::App.Storage.ProcedureDialogs.FillDebtorAndCreditor(debtor, procedure);
			global::App.Storage.ProcedureDialogs.FillDebtorRequestFields(debtorId, isIndividual, managerId, procedureId);
			global::App.Storage.ProcedureDialogs.FillPartyFields(manager, procedure);

			document.ResourceFilter.SetValue(StringTable.CaseKey(), procedure.TextValue2);
			// LocalText623 is used both for the title and for the window name.
			document.ResourceFilter.SetValue(StringTable.DocumentTitleKey(), global::App.Efrsb.CreditorReport.FormatHelper.ResolveLabel(StringTable.LocalText623()));
			document.ResourceFilter.SetValue(StringTable.LetterTextKey(), messageText);

			global::App.Storage.ProcedureDialogs.ShowDocumentWindow(StringTable.LocalText623(), documentOwner);
		}
	}
}
