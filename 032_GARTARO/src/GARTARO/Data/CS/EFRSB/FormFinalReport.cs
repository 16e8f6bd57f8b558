/*
 * Shows a small dialog for preparing the final report on the EFRSB, built from three ids stored
 * once in the constructor and read by every action. Each link click runs one action (building and
 * opening the helper document, or opening the report window), then logs an analytics event
 * labelled by procedure type and sends a statistic with the debtor's identifiers. The OK button
 * performs no action; it only closes the dialog with DialogResult.OK. The combined sequence lives
 * in the public OpenHelperAndReportOnEFRSB, which this form itself never calls.
 */
using System;
using System.Windows.Forms;
using System.Data;

using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Interop;
using OBVEVO.Analytics;

namespace GARTARO.Data.CS.EFRSB
{
	/// <summary>
	/// Форма выбора действий по формированию финального отчета на ЕФРСБ
	/// </summary>
	public class FormFinalReport : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button btnOpenBoth;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.LinkLabel lblHelper;
		private System.Windows.Forms.LinkLabel lblReport;
		private System.Windows.Forms.Label label2;

		private System.Guid _manProcId;
		private System.Guid _debtorId;
		private System.Guid _procedureId;

		public FormFinalReport(System.Guid manProcId, Guid debtorId, Guid procedureId)
		{
			this._manProcId = manProcId;
			this._debtorId = debtorId;
			this._procedureId = procedureId;
			InitializeComponent();
		}

		/// <summary>
		/// Открыть одновременно шаблон и окно ЕФРСБ
		/// </summary>
		public void OpenHelperAndReportOnEFRSB()
		{
			// Runs in the same order as the two link handlers: helper first, then the report
			// window, then analytics and statistics once for the pair.
			OpenHelper();
			OpenReport();
			GASendAction("Открыть одновременно шаблон и окно ЕФРСБ");
			SendStatisticToDM();
		}

		/// <summary>
		/// Открыть шаблон-подсказку
		/// </summary>
		private void OpenHelper()
		{
			DBCommon.ManagerProcedureType procType = DBCommon.GetProcedureType(_procedureId);
			// The flag is true only for property realization, debt restructuring and
			// deceased-debtor procedures; every other type builds the report data with false.
			bool withFinAnalysisYear = (procType == DBCommon.ManagerProcedureType.PropertyRealization || procType == DBCommon.ManagerProcedureType.DebtRestructuring || procType == DBCommon.ManagerProcedureType.DeceasedDebtor);

			ReportModelEFRSB reportModel = ReportData.GetReportData(_manProcId, withFinAnalysisYear);
			ReportGeneration reportCreator = new ReportGeneration(_manProcId, _debtorId);
			// The generated file is opened with its associated program only when creation returns
			// true; on false nothing is shown to the user.
			if (reportCreator.CreateFileReport(reportModel))
			{
				System.Diagnostics.Process.Start(reportCreator.GetFullPath());
			}
		}

		/// <summary>
		/// Открыть окно финального отчета на ЕФРСБ
		/// </summary>
		private void OpenReport()
		{
			Elrolor.DoElrolorFinalReport(_manProcId);
		}

		/// <summary>
		/// Отправка действия в Google-аналитику
		/// </summary>
		/// <param name="action">Название действия</param>
		private void GASendAction(string action)
		{
			// Types not listed below, DeceasedDebtor among them, leave the label empty, so the
			// event is still sent but with no suffix. For Observation and the action "Открыть
			// шаблон-подсказку", the label becomes "Открыть шаблон-подсказку - Н".
			string label = string.Empty;
			switch (DBCommon.GetProcedureType(_procedureId))
			{
				case DBCommon.ManagerProcedureType.Observation:
				case DBCommon.ManagerProcedureType.ObservationNew:
				{
					label = String.Format("{0} - Н", action);
					break;
				}
				case DBCommon.ManagerProcedureType.CompetitiveProceedings:
				case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
				{
					label = String.Format("{0} - КП", action);
					break;
				}
				case DBCommon.ManagerProcedureType.DebtRestructuring:
				{
					label = String.Format("{0} - РД", action);
					break;
				}
				case DBCommon.ManagerProcedureType.PropertyRealization:
				{
					label = String.Format("{0} - РИ", action);
					break;
				}
			}
			GoogleAnalytics.Instance().SendAction("Финальный отчет на ЕФРСБ", action, label);
		}

		private void SendStatisticToDM()
        {
			DeptorDS deptorDS = DeptorBO.GetById(_debtorId);
			// When the debtor has no row, no statistic is sent at all. Null INN, OGRN or SNILS
			// columns are sent as empty strings.
			if (deptorDS.Deptor.Count > 0)
			{
				DeptorDS.DeptorRow debtor = deptorDS.Deptor[0];
				string inn = string.Empty;
				if (!debtor.IsinnNull())
				{
					inn = debtor.inn;
				}
				string ogrn = string.Empty;
				if (!debtor.IsogrnNull())
				{
					ogrn = debtor.ogrn;
				}
				string snils = string.Empty;
				if (!debtor.IssnilsNull())
				{
					snils = StringUtils.ClearSnilsFormat(debtor.snils);
				}

				Interop.Datamart.DMStatisticSender.Instance.SendStatistic(inn, ogrn, snils, Interop.Datamart.DMStatisticSections.OpenFinalEfrsbReport);
			}
		}

		#region - Обработчики событий -

		private void btnHelper_Click(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			OpenHelper();
			GASendAction("Открыть шаблон-подсказку");
			SendStatisticToDM();
		}

		private void btnReport_Click(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
			OpenReport();
			GASendAction("Открыть окно финального отчета на ЕФРСБ");
			SendStatisticToDM();
		}

		private void btnOpenBoth_Click(object sender, EventArgs e)
		{
			// Opens nothing itself; the caller gets DialogResult.OK and decides what to do next.
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.Close();
		}

		private void FormFinalReportEFRSB_Load(object sender, EventArgs e)
		{
			// Puts initial focus on the OK button, which is also the form's AcceptButton, so Enter
			// confirms.
			this.btnOpenBoth.Select();
		}

		#endregion

		#region - Не отредактированный -

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.btnOpenBoth = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.label2 = new System.Windows.Forms.Label();
			this.lblReport = new System.Windows.Forms.LinkLabel();
			this.lblHelper = new System.Windows.Forms.LinkLabel();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnOpenBoth
			// 
			this.btnOpenBoth.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOpenBoth.Location = new System.Drawing.Point(93, 150);
			this.btnOpenBoth.Name = "btnOpenBoth";
			this.btnOpenBoth.Size = new System.Drawing.Size(305, 23);
			this.btnOpenBoth.TabIndex = 0;
			this.btnOpenBoth.Text = "Открыть одновременно документ и форму заполнения";
			this.btnOpenBoth.UseVisualStyleBackColor = true;
			this.btnOpenBoth.Click += new System.EventHandler(this.btnOpenBoth_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(404, 150);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отмена";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(12, 19);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(315, 13);
			this.label1.TabIndex = 4;
			this.label1.Text = "Для заполнения финального отчета на ЕФРСБ необходимо:";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.Controls.Add(this.lblReport);
			this.groupBox1.Controls.Add(this.lblHelper);
			this.groupBox1.Controls.Add(this.label1);
			this.groupBox1.Cursor = System.Windows.Forms.Cursors.Default;
			this.groupBox1.Location = new System.Drawing.Point(0, -7);
			this.groupBox1.Margin = new System.Windows.Forms.Padding(0);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Padding = new System.Windows.Forms.Padding(0);
			this.groupBox1.Size = new System.Drawing.Size(491, 146);
			this.groupBox1.TabIndex = 5;
			this.groupBox1.TabStop = false;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(27, 106);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(342, 13);
			this.label2.TabIndex = 7;
			this.label2.Text = "3. Скопировать данные из документа в форму заполнения отчета";
			// 
			// lblReport
			// 
			this.lblReport.AutoSize = true;
			this.lblReport.LinkArea = new System.Windows.Forms.LinkArea(11, 34);
			this.lblReport.Location = new System.Drawing.Point(27, 77);
			this.lblReport.Name = "lblReport";
			this.lblReport.Size = new System.Drawing.Size(418, 17);
			this.lblReport.TabIndex = 6;
			this.lblReport.TabStop = true;
			this.lblReport.Text = "2. Открыть форму заполнения финального отчёта в личном кабинете ЕФРСБ";
			this.lblReport.UseCompatibleTextRendering = true;
			this.lblReport.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.btnReport_Click);
			// 
			// lblHelper
			// 
			this.lblHelper.AutoSize = true;
			this.lblHelper.LinkArea = new System.Windows.Forms.LinkArea(11, 44);
			this.lblHelper.Location = new System.Drawing.Point(27, 45);
			this.lblHelper.Name = "lblHelper";
			this.lblHelper.Size = new System.Drawing.Size(324, 17);
			this.lblHelper.TabIndex = 5;
			this.lblHelper.TabStop = true;
			this.lblHelper.Text = "1. Открыть документ со сведениями для финального отчёта";
			this.lblHelper.UseCompatibleTextRendering = true;
			this.lblHelper.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.btnHelper_Click);
			// 
			// FormFinalReport
			// 
			this.AcceptButton = this.btnOpenBoth;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(491, 185);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.btnOpenBoth);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormFinalReport";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Финальный отчет для отправки на ЕФРСБ";
			this.Load += new System.EventHandler(this.FormFinalReportEFRSB_Load);
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
