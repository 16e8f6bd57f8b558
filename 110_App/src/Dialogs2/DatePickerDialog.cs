/*
 * Shows a small modal Windows Forms dialog that asks for a date in the short DD.MM.YYYY form. The
 * second constructor fills the info label with three lines built from a team row and puts the
 * default date into the text box. Every text change runs the validator and enables OK only when it
 * passes. The static SelectDate helper shows the dialog and parses the typed text. It returns
 * DateTime.MinValue on cancel, or it skips the dialog and returns the default when NonShow is set.
 */
#pragma warning disable CS0109
#pragma warning disable CS0162
namespace Dialogs2
{
	using System;
	using System.CodeDom.Compiler;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Drawing;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;
	using Microsoft.VisualBasic;
	using Microsoft.VisualBasic.CompilerServices;
	
	/// <summary>
	/// Окно с выбором даты
	/// </summary>
	[ComVisible(true)]
	public class DatePickerDialog : System.Windows.Forms.Form
	{
		
		//Форма переопределяет dispose для очистки списка компонентов.
		protected override void Dispose(bool disposing)
		{
			// The validation tooltip is created inside components, so it is released here. The
			// child controls are released by the base Form.Dispose call below.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		//Является обязательной для конструктора форм Windows Forms
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.Button _btnCancel;
		private System.Windows.Forms.Button _btnOk;
		private System.Windows.Forms.TextBox _txtDate;
		private App.Core2.CalendarButton _DatePicker1;
		private System.Windows.Forms.Label _lblInfo;
		private System.Windows.Forms.Label _Label1;
		private System.Windows.Forms.ToolTip _tipValidation;

		//Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
		//Для ее изменения используйте конструктор форм Windows Form.  
		//Не изменяйте ее в редакторе исходного кода.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.SetCancelButton(new System.Windows.Forms.Button());
			this.SetOkButton(new System.Windows.Forms.Button());
			this.SetDateTextBox(new System.Windows.Forms.TextBox());
			this.SetDatePicker(new App.Core2.CalendarButton());
			this.SetInfoLabel(new System.Windows.Forms.Label());
			this.SetCaptionLabel(new System.Windows.Forms.Label());
			this.SetValidationTip(new System.Windows.Forms.ToolTip(this.components));
			this.SuspendLayout();
			//
			//btnCancel
			//
			this.GetCancelButton().Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.GetCancelButton().DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.GetCancelButton().FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.GetCancelButton().Location = new System.Drawing.Point(264, 108);
			this.GetCancelButton().Name = "btnCancel";
			this.GetCancelButton().Size = new System.Drawing.Size(96, 24);
			this.GetCancelButton().TabIndex = 24;
			this.GetCancelButton().Text = "Отмена";
			//
			//btnOk
			//
			this.GetOkButton().Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.GetOkButton().DialogResult = System.Windows.Forms.DialogResult.OK;
			this.GetOkButton().FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.GetOkButton().Location = new System.Drawing.Point(164, 108);
			this.GetOkButton().Name = "btnOk";
			this.GetOkButton().Size = new System.Drawing.Size(96, 24);
			this.GetOkButton().TabIndex = 23;
			this.GetOkButton().Text = "Ok";
			//
			//txtDate
			//
			this.GetDateTextBox().Location = new System.Drawing.Point(224, 72);
			this.GetDateTextBox().Name = "txtDate";
			this.GetDateTextBox().Size = new System.Drawing.Size(96, 20);
			this.GetDateTextBox().TabIndex = 26;
			this.GetDateTextBox().Text = "";
			//
			//DatePicker1
			//
			this.GetDatePicker().Location = new System.Drawing.Point(324, 72);
			this.GetDatePicker().Name = "DatePicker1";
			this.GetDatePicker().Size = new System.Drawing.Size(16, 16);
			this.GetDatePicker().TabIndex = 27;
			//
			//lblInfo
			//
			this.GetInfoLabel().FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.GetInfoLabel().Location = new System.Drawing.Point(8, 12);
			this.GetInfoLabel().Name = "lblInfo";
			this.GetInfoLabel().Size = new System.Drawing.Size(352, 52);
			this.GetInfoLabel().TabIndex = 28;
			//
			//Label1
			//
			this.GetCaptionLabel().Location = new System.Drawing.Point(8, 72);
			this.GetCaptionLabel().Name = "Label1";
			this.GetCaptionLabel().Size = new System.Drawing.Size(212, 20);
			this.GetCaptionLabel().TabIndex = 25;
			this.GetCaptionLabel().Text = "Введите дату в формате ДД.ММ.ГГГГ";
			//
			//tipValidation
			//
			this.GetValidationTip().AutoPopDelay = 5000;
			this.GetValidationTip().InitialDelay = 500;
			this.GetValidationTip().ReshowDelay = 500;
			//
			//InputDateForm
			//
			this.AcceptButton = this.GetOkButton();
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.GetCancelButton();
			this.ClientSize = new System.Drawing.Size(368, 138);
			this.Controls.Add(this.GetInfoLabel());
			this.Controls.Add(this.GetDatePicker());
			this.Controls.Add(this.GetDateTextBox());
			this.Controls.Add(this.GetCaptionLabel());
			this.Controls.Add(this.GetCancelButton());
			this.Controls.Add(this.GetOkButton());
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "InputDateForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "DateInput";
			this.ResumeLayout(false);
		}
		
		public DatePickerDialog() : 
				base()
		{
			// Every accessor below returns null until this runs, so both constructors must go
			// through it before touching any control.
			this.InitializeComponent();
		}
		
		/// <summary>
		/// Кнопка отмена выбора даты
		/// </summary>
		internal virtual System.Windows.Forms.Button GetCancelButton()
		{
			return _btnCancel;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCancelButton(System.Windows.Forms.Button value)
		{
			this._btnCancel = value;
		}
		
		/// <summary>
		///Кнопка применения выбора 
		/// </summary>
		internal virtual System.Windows.Forms.Button GetOkButton()
		{
			return _btnOk;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetOkButton(System.Windows.Forms.Button value)
		{
			this._btnOk = value;
		}
		
		/// <summary>
		/// строка для ввода даты
		/// </summary>
		internal virtual System.Windows.Forms.TextBox GetDateTextBox()
		{
			return _txtDate;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetDateTextBox(System.Windows.Forms.TextBox value)
		{
			// The handler is detached from the old text box before the swap and attached to the
			// new one. This keeps exactly one validation handler on the current box, and a
			// replaced box no longer drives the OK button.
			System.EventHandler obj = this.txtDate_TextChanged;
			if (this._txtDate != null)
			{
				this._txtDate.TextChanged -= obj;
			}
			this._txtDate = value;
			if (this._txtDate != null)
			{
				this._txtDate.TextChanged += obj;
			}
		}
		
		/// <summary>
		/// Стандартный элемент выбора дат
		/// </summary>
		internal virtual App.Core2.CalendarButton GetDatePicker()
		{
			return _DatePicker1;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetDatePicker(App.Core2.CalendarButton value)
		{
			this._DatePicker1 = value;
		}
		
		/// <summary>
		/// Информация
		/// </summary>
		internal virtual System.Windows.Forms.Label GetInfoLabel()
		{
			return _lblInfo;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetInfoLabel(System.Windows.Forms.Label value)
		{
			this._lblInfo = value;
		}
		
		/// <summary>
		/// надпись формата
		/// </summary>
		internal virtual System.Windows.Forms.Label GetCaptionLabel()
		{
			return _Label1;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetCaptionLabel(System.Windows.Forms.Label value)
		{
			this._Label1 = value;
		}
		
		/// <summary>
		/// Проверка правильности ввода
		/// </summary>
		internal virtual System.Windows.Forms.ToolTip GetValidationTip()
		{
			return _tipValidation;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetValidationTip(System.Windows.Forms.ToolTip value)
		{
			this._tipValidation = value;
		}
		
		/// <summary>
		/// Конструктор
		/// </summary>
		public DatePickerDialog(DateTime strDefault, CreditorRegistry.ManagerProcedureTeamDataSet.TeamRow periodFullJudicPractice) : 
				this()
		{
			// The three builders each supply one line of the info text, joined by line feeds, so
			// the label shows, for example, a name, an address and a payment line.
			GetInfoLabel().Text = DataSync.ContractRepository.BuildContractDisplayName(periodFullJudicPractice, true) +
			Constants.vbLf + DataSync.ContractRepository.BuildAddressFromRow(periodFullJudicPractice) +
			Constants.vbLf + DataSync.ContractRepository.BuildPaymentText(periodFullJudicPractice);
			// Setting Text raises txtDate_TextChanged, so the OK button's enabled state already
			// reflects the default date before the dialog is shown.
			GetDateTextBox().Text = AmaCore.CommonHelpers.FormatDate(strDefault, AmaCore.CommonHelpers.DateMode.Short);
		}
		
		/// <summary>
		/// Проверяет корректность ввода даты
		/// </summary>
		private bool CheckText()
		{
			// The validator reports problems through the tooltip. The input needs a value and a
			// date inside the allowed range, and the IsEmpty result decides acceptance.
			App.Grid.FormValidator check = new App.Grid.FormValidator(this.GetValidationTip());
			check.RequireValue(this.GetDateTextBox());
			check.CheckDateNotOutOfRange(GetDateTextBox());
			return check.IsEmpty();
		}
		
		private void txtDate_TextChanged(object sender, System.EventArgs e)
		{
			// A blank or out-of-range entry turns the OK button off. Fixing the text on a later
			// keystroke turns it back on.
			GetOkButton().Enabled = CheckText();
		}
		
		/// <summary>
		/// Создает форму и возвращает выбранную дату
		/// </summary>
		public static DateTime SelectDate(IWin32Window windows, DateTime StrDefault, CreditorRegistry.ManagerProcedureTeamDataSet.TeamRow judicPractice, bool NonShow = false)
		{
			DateTime result;
			if (NonShow)
			{
				// No dialog is shown, so the default comes back unchanged even if it is
				// DateTime.MinValue.
				result = StrDefault;
			}
			else
			{
				DatePickerDialog form = new DatePickerDialog(StrDefault, judicPractice);
				// The Cancel button, Escape (through CancelButton) or closing the window all give
				// Cancel. Callers treat DateTime.MinValue as "no date chosen".
				if (form.ShowDialog(windows) == DialogResult.Cancel)
				{
					result = DateTime.MinValue;
				}
				else
				{
					// This parses with the same short mode used for formatting at construction, so
					// an untouched default round-trips to the same date.
					result = AmaCore.CommonHelpers.ParseDate(form.GetDateTextBox().Text, AmaCore.CommonHelpers.DateMode.Short);
				}
			}
			return result;
		}
	}
}
