/*
 * Edits a debtor's bankruptcy details: status radio buttons, case number, registry-claim flag and
 * send date, notes and a report flag. Input and output are JSON of DebitorBankruptcyData: the
 * second constructor fills the controls from it, and btnOk_Click writes BankruptcyData for the
 * caller. Status and checkbox changes decide which buttons and the date box are enabled, and each
 * date edit reruns ValidateControls, which gates the OK button. Both petition buttons pick a
 * document kind, look it up for the procedure and hand it to the bridge to open.
 */
using System;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Interop;
using OBVEVO.UIBase;
using GARTARO.Domain.DebtorDebt;
using GARTARO.Data.CS.DebitorDebt.Model;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
	public partial class FormDebtorBankruptcyProps : Form
	{
		private bool _isPhysical;
		private Guid _procedureId;
		private Guid _manProcId;
		private DeptorsDebtDS.DeptorsDebtRow _deptorsDebtRow;
		private IDebtorDebtBridge _debtorDebtBridge;
		private bool _isProcedureKPOrRI;
		private Guid _debitorDebtId;

		public string BankruptcyData = string.Empty;
		protected ValidationContext _validator;

		public FormDebtorBankruptcyProps(
			bool isPhysical,
			Guid procedureId,
			Guid manProcId,
			DeptorsDebtDS.DeptorsDebtRow deptorsDebtRow,
			IDebtorDebtBridge debtorDebtBridge,
			bool isProcedureKPOrRI,
			Guid debitorDebtId
		)
		{
			InitializeComponent();
			// Init must follow InitializeComponent because it hooks and validates the date box
			// created there.
			Init();

			_isPhysical = isPhysical;
			_debtorDebtBridge = debtorDebtBridge;

			_manProcId = manProcId;
			_procedureId = procedureId;
			_deptorsDebtRow = deptorsDebtRow;
			_isProcedureKPOrRI = isProcedureKPOrRI;
			_debitorDebtId = debitorDebtId;

			// The designer checks rbBankruptStatus, so here only the bankruptcy-petition button
			// can be enabled, and only when _isProcedureKPOrRI is set.
			btnGenerateBankruptcyPetition.Enabled = (rbBankruptStatus.Checked && _isProcedureKPOrRI);
			btnGeneratePetitionIncludeInRegistry.Enabled = (!rbBankruptStatus.Checked && _isProcedureKPOrRI);
			mtbIncludeInRegistrySendDate.Enabled = chbIsIncludeInRegistrySend.Checked;
		}

		public FormDebtorBankruptcyProps(
			string debtBankruptcyData,
			bool isPhysical,
			Guid procedureId,
			Guid manProcId,
			DeptorsDebtDS.DeptorsDebtRow deptorsDebtRow,
			IDebtorDebtBridge debtorDebtBridge,
			bool isProcedureKPOrRI,
			Guid debitorDebtId
		)
		{
			DebitorBankruptcyData bankruptcyData =
				JsonConvert.DeserializeObject<DebitorBankruptcyData>(debtBankruptcyData);

			InitializeComponent();
			Init();

			_isPhysical = isPhysical;
			_debtorDebtBridge = debtorDebtBridge;

			_manProcId = manProcId;
			_procedureId = procedureId;
			_deptorsDebtRow = deptorsDebtRow;
			_isProcedureKPOrRI = isProcedureKPOrRI;
			_debitorDebtId = debitorDebtId;

			// Fields are assigned before this switch because setting Checked raises
			// rbBankruptStatus_CheckedChanged, which reads _isProcedureKPOrRI; a status number not
			// listed falls back to not bankrupt.
			switch (Convert.ToInt32(bankruptcyData.BankruptStatus))
			{
				case (int)DebitorBankruptStatus.NotBankrupt:
					rbBankruptStatus.Checked = true;
					break;
				case (int)DebitorBankruptStatus.Watch:
					rbBankruptStatusN.Checked = true;
					break;
				case (int)DebitorBankruptStatus.Kp:
					rbBankruptStatusKP.Checked = true;
					break;
				case (int)DebitorBankruptStatus.Vu:
					rbBankruptStatusVU.Checked = true;
					break;
				case (int)DebitorBankruptStatus.Fo:
					rbBankruptStatusFO.Checked = true;
					break;
				default:
					rbBankruptStatus.Checked = true;
					break;
			}
			this.txtCaseNumber.Text = bankruptcyData.CaseNumber;
			// The date is written after this line, so a run of
			// chbIsIncludeInRegistrySend_CheckedChanged that clears the date box cannot wipe the
			// loaded value.
			this.chbIsIncludeInRegistrySend.Checked = bankruptcyData.IsIncludeInRegistrySend;
			this.cbShowInReport.Checked = bankruptcyData.IsNotesShown;
			// An empty stored date leaves the mask blank.
			if (bankruptcyData.IncludeInRegistrySendDate != String.Empty)
			{
				this.mtbIncludeInRegistrySendDate.Text = bankruptcyData.IncludeInRegistrySendDate;
			}
			this.txtNotes.Text = bankruptcyData.Notes;

			// Enabled states are set again once every control holds its loaded value.
			btnGenerateBankruptcyPetition.Enabled = (rbBankruptStatus.Checked && _isProcedureKPOrRI);
			btnGeneratePetitionIncludeInRegistry.Enabled = (!rbBankruptStatus.Checked && _isProcedureKPOrRI);
			chbIsIncludeInRegistrySend.Enabled = (!rbBankruptStatus.Checked);
			mtbIncludeInRegistrySendDate.Enabled = chbIsIncludeInRegistrySend.Checked;
		}

		#region  "Event handlers"
		public void btnOk_Click(object sender, EventArgs e)
		{
			// Radios are checked in order and the first checked one wins; NotBankrupt stays if
			// none is checked.
			int bankruptStatus = (int)DebitorBankruptStatus.NotBankrupt;
			if (this.rbBankruptStatus.Checked)
				bankruptStatus = (int)DebitorBankruptStatus.NotBankrupt;
			else if (this.rbBankruptStatusN.Checked)
				bankruptStatus = (int)DebitorBankruptStatus.Watch;
			else if (this.rbBankruptStatusKP.Checked)
				bankruptStatus = (int)DebitorBankruptStatus.Kp;
			else if (this.rbBankruptStatusVU.Checked)
				bankruptStatus = (int)DebitorBankruptStatus.Vu;
			else if (this.rbBankruptStatusFO.Checked)
				bankruptStatus = (int)DebitorBankruptStatus.Fo;

			// A date that passes DateIsValid is parsed and stored in the current culture's short
			// date format; otherwise an empty string is stored.
			var debtorBankruptcyData = new DebitorBankruptcyData
			{
				BankruptStatus = bankruptStatus.ToString()
				, CaseNumber = this.txtCaseNumber.Text
				, IsIncludeInRegistrySend = this.chbIsIncludeInRegistrySend.Checked
				, IncludeInRegistrySendDate = (ValidationContext.DateIsValid(mtbIncludeInRegistrySendDate, false) ?
						DateTime.Parse(this.mtbIncludeInRegistrySendDate.Text).ToShortDateString() : string.Empty)
				, Notes = this.txtNotes.Text
				, IsNotesShown = this.cbShowInReport.Checked
			};
			// The caller reads this JSON after an OK result; on cancel it keeps its initial empty
			// string.
			this.BankruptcyData = JsonConvert.SerializeObject(debtorBankruptcyData);
            DialogResult = DialogResult.OK;
			Close();
		}
		public void btnFindToEFRSB_Click(object sender, EventArgs e)
		{
			OBVEVO.Common.CS.WinAPIWrapper.ShellExecute(OBVEVO.Common.Settings.Instance.FedresursLink + "/DebtorsSearch.aspx");
		}
		public void txtCaseNumber_TextChanged(object sender, EventArgs e)
		{
			// A case number of only spaces keeps the open button disabled.
			this.btnOpenCaseOnKadArbitr.Enabled = (this.txtCaseNumber.Text.Trim() != string.Empty);
		}
		public void btnOpenCaseOnKadArbitr_Click(object sender, EventArgs e)
		{
			Arbitr.OpenPageOfActOnArbitr(this.txtCaseNumber.Text);
		}

		public void btnGenerateBankruptcyPetition_Click(object sender, EventArgs e)
		{
			Guid docKind = Guid.Parse("00002959-0000-0000-0000-000000000000");

			// The kind depends on whether inn is present with exactly 12 characters and on
			// _isPhysical, giving one of four kinds.
			if (!_deptorsDebtRow.IsinnNull() && _deptorsDebtRow.inn.Length == 12)
			{
				if (_isPhysical)
					docKind = Guid.Parse("0000295C-0000-0000-0000-000000000000");
				else
					docKind = Guid.Parse("0000295B-0000-0000-0000-000000000000");
			}
			else
			{
				if (_isPhysical)
					docKind = Guid.Parse("{0000295A-0000-0000-0000-000000000000}");
				else
					docKind = Guid.Parse("00002959-0000-0000-0000-000000000000");
			}

			ActionDocumentDS actionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(_procedureId, docKind);
			// If the procedure has no action document of that kind the click does nothing;
			// otherwise the first one found is opened.
			if (actionDocumentDS.ActionDocument.Count == 0)
				return;
			_debtorDebtBridge.OpenDocumentForm(docKind, actionDocumentDS.ActionDocument[0].action_id, _manProcId, this, _debitorDebtId);
		}

		public void btnGeneratePetitionIncludeInRegistry_Click(object sender, EventArgs e)
		{
			var docKind = Guid.Parse("{00002957-0000-0000-0000-000000000000}");
			// Here only _isPhysical changes the kind.
			if (_isPhysical)
				docKind = Guid.Parse("{00002958-0000-0000-0000-000000000000}");
			
			var actionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(_procedureId, docKind);
			if (actionDocumentDS.ActionDocument.Count == 0)
				return;
			_debtorDebtBridge.OpenDocumentForm(docKind, actionDocumentDS.ActionDocument[0].action_id, _manProcId, this, _debitorDebtId);
		}

		public void rbBankruptStatus_CheckedChanged(object sender, EventArgs e)
		{
			// All five radios share this handler: the bankruptcy petition needs the not-bankrupt
			// status, the registry petition and registry checkbox need any other status, and both
			// petitions also need _isProcedureKPOrRI.
			btnGenerateBankruptcyPetition.Enabled = (rbBankruptStatus.Checked && _isProcedureKPOrRI);
			btnGeneratePetitionIncludeInRegistry.Enabled = (!rbBankruptStatus.Checked && _isProcedureKPOrRI);

			this.chbIsIncludeInRegistrySend.Enabled = (!rbBankruptStatus.Checked);
			mtbIncludeInRegistrySendDate.Enabled = chbIsIncludeInRegistrySend.Checked;
    }

		public void chbIsIncludeInRegistrySend_CheckedChanged(object sender, EventArgs e)
		{
			mtbIncludeInRegistrySendDate.Enabled = chbIsIncludeInRegistrySend.Checked;
			// Unchecking clears the date so an old value is not saved; the explicit call refreshes
			// OK even when the text did not change.
			if (!chbIsIncludeInRegistrySend.Checked)
				mtbIncludeInRegistrySendDate.Text = "";

			ValidateControls(null, null);
		}

		private void MaskedTextBox_SetFirstPosition(object sender, EventArgs e)
		{
			var maskedTextBox = sender as MaskedTextBox;
			// BeginInvoke defers moving the caret to the start until the click or focus handling
			// has finished; it acts only when the text equals this fixed pattern.
			if (maskedTextBox != null && maskedTextBox.Text == "  .  .")
				this.BeginInvoke(new MethodInvoker(() => maskedTextBox.Select(0, 0)));
		}
		#endregion

		#region  "Control's validation"
		public void ValidateControls(object sender, EventArgs e)
		{
			// A fresh context on each call keeps earlier errors from lingering; the box is marked
			// valid, then rechecked, and OK is enabled only if the check passes.
			_validator = new ValidationContext();
			_validator.Initialize();
			_validator.MarkValid(mtbIncludeInRegistrySendDate);

			_validator.ValidateDate(mtbIncludeInRegistrySendDate, false);

			btnOk.Enabled = _validator.Validated;
		}
		#endregion

		private void FormDebtorBankruptcyProps_Load(object sender, EventArgs e)
		{
			InitHelpIcon();
		}

		private void InitHelpIcon()
		{
			iconQuestion.Image = IconList.GetImage("help_icon.png");
			// Keeps the long tooltip on screen for 10000 ms.
			toolTip1.AutoPopDelay = 10000;
			toolTip1.SetToolTip(iconQuestion, "При установленной галочке текст примечания отобразиться в таблице с дебиторской задолженностью.\nВ процедурах РИ, УД примечание отобразиться в колонке \"Меры, принятые по взысканию\".\nВ процедурах КП, ОД, ВУ примечание отобразиться в колонке \"Примечание\".");
		}

		private void Init()
		{
			// Each text change in the date box revalidates, and the immediate call sets OK's
			// initial state.
			mtbIncludeInRegistrySendDate.TextChanged += new EventHandler(ValidateControls);
			ValidateControls(null, null);
		}
	}
}
