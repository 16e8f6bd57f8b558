/*
 * Wraps a procedure, manager and debtor as a creditor notice with no specified court act kind. Its
 * content is rendered by the notice builder from the base's source and settings plus the editable
 * label.
 */
using App.Efrsb.CreditorReport;
using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
using ManagerRow = CreditorRegistry.ManagerDataSet.ManagerRow;
using DebtorRow = DataSync.DebtorTable.DebtorRow;

namespace App.Efrsb.Messages
{
    public class EfrsbReport : ReportBase
	{
		private string label;

		public string Label
		{
			get
			{
				return label;
			}
			set
			{
				label = value;
			}
		}

		public EfrsbReport(ManagerProcedureRow source, ManagerRow manager, DebtorRow debtor, string labelText)
			: base(MessageKind.CreditorNotice, source, manager, debtor, CourtActKind.Unspecified, null)
		{
			Label = labelText;
		}

		public override string RenderContent()
		{
			return ProcedureMessageBuilder.BuildCreditorNotice(GetSource(), Label, false, GetSettings());
		}
	}

}
