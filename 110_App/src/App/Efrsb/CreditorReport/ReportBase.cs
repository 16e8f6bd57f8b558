/*
 * Holds the shared inputs for building one procedure message: the message kind, the court act
 * mode, the message settings and three data rows (procedure, manager and debtor). RenderContent
 * and RenderSummary are virtual. Their base versions build text from the kind and mode, and
 * subclasses override RenderContent to use their extra data. Settings are resolved once in the
 * constructor, and ApplySettings keeps the settings object and the JSON stored on the procedure
 * row in step.
 */
using CreditorRegistry;
using DataSync;

namespace App.Efrsb.CreditorReport
{
	public class ReportBase
	{
		private ProcedureCsvMessageType kind;

		private CourtActKind mode;

		private OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings;

		private ManagerProcedureDataSet.ManagerProcedureRow source;

		private ManagerDataSet.ManagerRow template;

		private DebtorTable.DebtorRow layout;

		public ProcedureCsvMessageType GetKind()
		{
			return kind;
		}

		public void SetKind(ProcedureCsvMessageType value)
		{
			kind = value;
		}

		public CourtActKind GetMode()
		{
			return mode;
		}

		public void SetMode(CourtActKind value)
		{
			mode = value;
		}

		public OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo GetSettings()
		{
			return settings;
		}

		public void SetSettings(OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo value)
		{
			settings = value;
		}

		public ManagerProcedureDataSet.ManagerProcedureRow GetSource()
		{
			return source;
		}

		public void SetSource(ManagerProcedureDataSet.ManagerProcedureRow value)
		{
			source = value;
		}

		public ManagerDataSet.ManagerRow GetTemplate()
		{
			return template;
		}

		public void SetTemplate(ManagerDataSet.ManagerRow value)
		{
			template = value;
		}

		public DebtorTable.DebtorRow GetLayout()
		{
			return layout;
		}

		public void SetLayout(DebtorTable.DebtorRow value)
		{
			layout = value;
		}

		/// <summary>
		/// When efrsbMessageInfo is null, the settings are loaded from the procedure row, so in
		/// that case procedureCsvInfo is what supplies the settings.
		/// </summary>
		public ReportBase(ProcedureCsvMessageType messageType, ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo,
			CourtActKind newProcedureCsvMessageMode = CourtActKind.Unspecified,
			OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo efrsbMessageInfo = null)
		{
			SetKind(messageType);
			SetSource(procedureCsvInfo);
			SetTemplate(csvProcedureDTO);
			SetLayout(courtDictionaryInfo);
			SetMode(newProcedureCsvMessageMode);
			SetSettings(efrsbMessageInfo ?? EfrsbSettingsLoader.LoadFromMessage(procedureCsvInfo));
		}

		public virtual string RenderContent()
		{
			// Builds the default message by passing the kind, mode, settings and all three rows to
			// the generic builder.
			return ProcedureMessageBuilder.BuildMessageByType(GetKind(), this.GetMode(), GetSettings(), GetSource(), GetTemplate(), GetLayout());
		}

		/// <summary>
		/// The summary depends only on the kind and mode, not on the rows or settings; the
		/// separators in the result are normalised.
		/// </summary>
		public virtual string RenderSummary()
		{
			return StringExtensions.NormalizeSeparators(FormatHelper.FormatCaseForm(GetKind(), this.GetMode()));
		}

		/// <summary>
		/// Updates both the in-memory settings and the SettingsJson column of the source row, so
		/// loading settings from that row later gives the same values. A source row must already be
		/// set.
		/// </summary>
		public virtual void ApplySettings(OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo value)
		{
			SetSettings(value);
			this.GetSource().SettingsJson = value.GetJson();
		}

		public static log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(ReportBase));
	}
}
