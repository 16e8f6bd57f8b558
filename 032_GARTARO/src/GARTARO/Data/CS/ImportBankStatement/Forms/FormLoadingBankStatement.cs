using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.UIBase;
using OBVEVO.Common.CS;
using System.Globalization;
using System.Linq;
using App.Contacts;
using App.Procedures;
using GARTARO.Data.CS.ImportBankStatement.Model;
using DataAccess;
using Control = System.Windows.Forms.Control;
using Action = System.Action;

namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
	public partial class FormLoadingBankStatement : Form
	{
		#region Поля и конструктор

		private readonly Image openDocPic = IconList.GetImage("OpenDoc.png");

		private Guid _userId;
		private Guid _manprocId;
		private readonly Color _positiveSumColor = Color.FromArgb(255, 60, 120, 60);
		private readonly Color _negativeSumColor = Color.FromArgb(255, 130, 40, 40);
		private DataSet _operationDataSet = new DataSet();

		/// <summary>
		/// Запрещать показывать сообщение о возможности открытия списка банковских запросов выписок 
		/// для оставшихся выписок после перезагрузки
		/// </summary>
		private static bool noShowExtractsMessageFlag = true;

		private BankStatementImport.BankStatementImporter _conn;
		private App.DataExchange.BankStatementImporter _bankStatement;

		private string _input;
		private StatementOperationImporter _settings;

		#endregion

		public FormLoadingBankStatement(Guid userId, Guid manprocId, IDbConnection conn,
			IBankStatementBridge bankStatementBridge)
		{
			//конструктор формы, вызывается первым
			InitializeComponent();
			_manprocId = manprocId;
			_userId = userId;
			_conn = new BankStatementImport.BankStatementImporter(conn, manprocId, userId);
			bool isBankruptRepresentative = bankStatementBridge.IsEnterprise();
			// The work log is saved only for enterprise users and only when the global setting is
			// on.
			bool saveLog = isBankruptRepresentative && OBVEVO.Common.Settings.Instance.ASaveLog; //параметр, сохранять ли лог работы
			_settings = new StatementOperationImporter(conn, manprocId, userId, saveLog);
			_bankStatement = new App.DataExchange.BankStatementImporter(_conn, _manprocId, bankStatementBridge);
			_bridge = bankStatementBridge;
		}

		private void FormLoadingBankStatement_Load(object sender, EventArgs e)
		{
			//подгрузка формы, вызывается после конструктора

			btnSelectPath.Image = openDocPic;

			_operationDataSet = PrepareDataSet();
			DisplayData();
		}

		/// <summary>
		/// Must be called before the form is shown, because Shown checks _input. It also reveals
		/// the "process and go to next" controls used in batch mode.
		/// </summary>
		public void ProcessBExtract(string ТелоВыписки)
		{
			//если поступил запрос от кнопки обработки выписок
			txtPath.Text = "выгрузка, запрошенная online";
			_input = ТелоВыписки;
			buttonProcessGoNext.Visible = true;
			this.checkBoxProcessed.Visible = true;
		}

		private void FormLoadingBankStatement_Shown(object sender, EventArgs e)
		{
			//отрисовка формы после её подгрузки
			if (!String.IsNullOrEmpty(_input))
			{
				LoadData();
			}
			else
			{
				btnSelectPath_Click(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Обработка выгрузки, запрошенной online в отдельном потоке
		/// </summary>
		private void LoadData()
		{
			btnSelectPath.Enabled = false;

			if (_operationDataSet != null)
				this._operationDataSet.Clear();

			dgvBankStatementData.DataSource = null;
			lblLoadedOperations.Visible = false;
			ShowLoadingMessage("Загрузка операций из банковской выписки...");

			DoInThread(BackgroundWorker_DoWork_Input, _input);
		}

		/// <summary>
		/// Выбор файла для загрузки
		/// </summary>
		private void btnSelectPath_Click(object sender, EventArgs e)
		{
			if (String.IsNullOrEmpty(openFileDialog.InitialDirectory))
			{
				openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
			}
			if (openFileDialog.ShowDialog(this) != DialogResult.OK)
				return;

			buttonOpenSkbExtracts.Visible = false;

			txtPath.Text = openFileDialog.FileName;
			// FileName after a successful dialog is normally non-empty, so this is only a guard
			// against whitespace.
			if (String.IsNullOrEmpty(txtPath.Text.Trim()))
			{
				Alert.Info(this, "Выберите файл для импорта банковской выписки");
				return;
			}

			if (this._operationDataSet != null)
				this._operationDataSet.Clear();

			dgvBankStatementData.DataSource = null;
			lblLoadedOperations.Visible = false;

			ShowLoadingMessage("Загрузка операций из банковской выписки...");
			// The chosen folder is remembered for the next pick. Clearing FileName keeps the
			// dialog from preselecting the previous file.
			openFileDialog.InitialDirectory = Path.GetDirectoryName(txtPath.Text);

			openFileDialog.FileName = string.Empty;

			DoInThread(BackgroundWorker_DoWork, txtPath.Text);
		}

		/// <summary>
		/// Выполнение операции в потоке
		/// </summary>
		private void DoInThread(DoWorkEventHandler doWork, object arg)
		{

			using (var progress = Progress2.Create())
			{
				using (var worker = new BackgroundWorker())
				{
					worker.WorkerReportsProgress = true;
					worker.WorkerSupportsCancellation = true;
					worker.DoWork += doWork;
					// при завершении рабочий поток будет выполнять метод BackgroundWorker_RunWorkerCompleted
					RunWorkerCompletedEventHandler worker_RunWorkerCompleted = BackgroundWorker_RunWorkerCompleted(progress);
					worker.RunWorkerCompleted += worker_RunWorkerCompleted;
					ProgressChangedEventHandler prog_Progress = Worker_ProgressChanged(progress);
					progress.ShowForm("Загрузка денежных операций из банковской выписки", true, this);
					// CancelAsync only sets CancellationPending. The worker observes it through
					// isCancelRequired and reports cancellation by setting e.Cancel.
					Action progress_Cancelled = () => worker.CancelAsync();
					progress.Cancelled += progress_Cancelled;
					worker.ProgressChanged += prog_Progress;

					worker.RunWorkerAsync(arg);
					// Blocks the caller until the worker finishes, pumping messages so the
					// progress form and the completion handler keep running. As a result, the
					// handlers that call this method return only after results or an error have
					// been displayed.
					while (worker.IsBusy)
						Application.DoEvents();

					// Handlers are detached before the worker is disposed, so no completion or
					// progress callback can reach this form afterwards.
					progress.Cancelled -= progress_Cancelled;
					worker.DoWork -= doWork;
					worker.RunWorkerCompleted -= worker_RunWorkerCompleted;
					worker.ProgressChanged -= prog_Progress;

				}
			}
		}
		/// <summary>
		/// Обработчик фонового события DoWork, срабатывающий при выборе файла для загрузки
		/// </summary>
		private void BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			//фоновый метод для загрузки данных из выбранного файла

			if (!(sender is BackgroundWorker worker)) return;

			//вычисляем местоположение файла
			string path = e.Argument.ToString();

			//делегат для вывода в лог прогресса
			Action<string> log = null;
			//если нужно сообщать о процессе выполнения
			if (worker.WorkerReportsProgress)
			{
				log = message => worker.ReportProgress(0, message);
			}
			//делегат, проверяющий, нужно ли выполнять отмену действия
			// ReSharper disable once PossibleUnintendedReferenceComparison
			Func<bool> isCancelRequired = () => worker.CancellationPending;

			_bankStatement.LoadStatementFromFile(path, log, isCancelRequired);

			// Checked after loading so that a cancel requested during the load marks the result as
			// cancelled rather than successful.
			if (isCancelRequired())
			{
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Обработчик фонового события DoWork, срабатывающий при получении данных с сайта СКБ
		/// </summary>
		private void BackgroundWorker_DoWork_Input(object sender, DoWorkEventArgs e)
		{
			//фоновый метод для загрузки данных из запроса выгрузки

			if (!(sender is BackgroundWorker worker)) return;

			//делегат для вывода в лог прогресса
			Action<string> log = null;
			//если нужно сообщать о процессе выполнения
			if (worker.WorkerReportsProgress)
			{
				log = message => worker.ReportProgress(0, message);
			}
			//делегат, проверяющий, нужно ли выполнять отмену действия
			// ReSharper disable once PossibleUnintendedReferenceComparison
			Func<bool> isCancelRequired = () => worker.CancellationPending;

			string inputText = e.Argument.ToString();
			_bankStatement.LoadStatementFromContent(inputText, log, isCancelRequired);

			if (isCancelRequired())
			{
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Обработчик события RunWorkerCompleted, срабатывающий при выборе файла для загрузки
		/// </summary>
		private RunWorkerCompletedEventHandler BackgroundWorker_RunWorkerCompleted(IProgress2 progress)
		{
			//после выполнения фоновой задачи
			return (sender, e) =>
			{
				// Delay pumps messages instead of sleeping, so the UI keeps repainting for 200 ms
				// before the progress form closes.
				Delay(200);
				progress.CloseForm();
				FormLoadingBankStatement_RunWorkerCompleted(e);
			};
		}

		/// <summary>
		/// Обработка завершения работы фоновой задачи
		/// </summary>
		private void FormLoadingBankStatement_RunWorkerCompleted(RunWorkerCompletedEventArgs e)
		{
			if (e.Error != null) //если есть ошибка
			{
				DisplayError(e.Error);
				return;
			}

			if (e.Cancelled) //если произошла отмена
			{
				DisplayCanceled();
				return;
			}

			DisplayResults(); //если нет ошибки и не было отмены
		}

		/// <summary>
		/// Обработчик события ProgressChanged, срабатывающий при обработке выгрузки запроса с сайта СКБ
		/// </summary>
		private ProgressChangedEventHandler Worker_ProgressChanged(IProgress2 progress)
		{
			return delegate (object o, ProgressChangedEventArgs e)
			{
				var arg = e.UserState?.ToString();
				if (arg != null)
				{
					progress.AddMessageToLog(arg);
				}
			};
		}

		/// <summary>
		/// Задержка в указанное количество миллисекунд
		/// </summary>
		private void Delay(int ms)
		{
			// A negative delay returns at once. A zero delay never enters the loop.
			if (ms < 0) return;
			Stopwatch sw = Stopwatch.StartNew();
			while (sw.ElapsedMilliseconds < ms)
			{
				Application.DoEvents();
			}
			sw.Stop();
		}
		/// <summary>
		/// Выводит информацию об итогах обработки файла выписки или выгрузки запроса
		/// </summary>
		private void DisplayResults()
		{
			_operationDataSet = PrepareDataSet();

			FillDataSet(_operationDataSet, _bankStatement.OperationsList);

			var acc = GetAccount();

			if (acc != null)
			{
				// An account that is found but has an empty AccountId is treated as having no
				// purpose assigned. The form shows a warning and closes in that case, just as it
				// does when no account matches.
				if (acc.AccountId != Guid.Empty)
				{
					// Номер счета не пустой, если счет есть в базе
					string accountType = _bankStatement.GetAccountTypeTitle(acc.AccountType);
					txtAccountNumber.Text = $"{acc.BankName} - {acc.PaymentAccount}        {accountType}";

					lblLoadedOperations.Text = _bankStatement.GetStatementSummary();
					lblLoadedOperations.Visible = true;

					if (_operationDataSet != null && _operationDataSet.Tables[0].Rows.Count > 0)
					{
						DisplayData();

						DisplayColorSums();

						DisplayStatuses();

						HideLoadingMessage();

						ShowExtractsMessage(acc.BankName);
					}
					else
					{
						HideLoadingMessage();
						Alert.Info(this, "Не удалось распознать записи о доходах/расходах");
					}
				}
				else
				{
					DisplayWarningOperationCreated();
					HideLoadingMessage();
					Close();
				}
			}
			else
			{
				DisplayNoAccountFound();
				HideLoadingMessage();
				Close();
			}
		}

		/// <summary>
		/// Вывести сообщение о возможности подключения к скб
		/// </summary>
		private void ShowExtractsMessage(string bankName)
		{
			// The Sovcombank hint and button apply only to statements loaded from a file.
			// Online-loaded content sets _input, which suppresses them.
			if (String.IsNullOrEmpty(_input))
			{
				if (bankName.ToUpper().Contains("СОВКОМБАНК"))
				{
					// Если это выписка из Совкомбанка и она не отправлена online,
					// то показать ссылку на форму запросов выписок тоже
					buttonOpenSkbExtracts.Visible = true;

					// Показать сообщение, если разрешено
					if (noShowExtractsMessageFlag)
					{
						noShowExtractsMessageFlag = false;
						Alert.Info(this, "Банковские выгрузки по счетам Совкомбанка можно получать используя специальный пункт меню\r\n\r\n" +
								  " Импорт | Запросы выписок по счетам");
					}
				}
			}
		}

		/// <summary>
		/// Выводит информацию об ошибке обработки файла выписки или выгрузки запроса
		/// </summary>
		private void DisplayError(Exception error)
		{
			// очищаем поле, показывающее загружаемые данные
			_operationDataSet = PrepareDataSet();
			FillDataSet(_operationDataSet, new List<BankStatementRow>());

			Alert.Error("Ошибка при загрузке банковской выписки", error);

			HideLoadingMessage();
		}

		private void DisplayCanceled()
		{
			_operationDataSet = PrepareDataSet();
			FillDataSet(_operationDataSet, new List<BankStatementRow>());
			txtPath.Text = String.Empty;
			txtAccountNumber.Text = String.Empty;
			HideLoadingMessage();
		}

		/// <summary>
		/// Отобразить на таблице операций сообщение о ходе загрузки
		/// </summary>
		private void ShowLoadingMessage(string message)
		{
			dgvBankStatementData.Enabled = false;
			cancelButton.Enabled = false;
			detailsFromFirstButton.Enabled = false;
			applyButton.Enabled = false;
			btnSelectPath.Enabled = false;
			txtPath.Enabled = false;

			// Разместить сообщение в середине таблицы и показать его
			pnlLoadingMessage.Top = dgvBankStatementData.Height / 2 - pnlLoadingMessage.Height / 2;
			pnlLoadingMessage.Left = dgvBankStatementData.Width / 2 - pnlLoadingMessage.Width / 2;

			lblLoadingMessage.Text = message;

			// Разместить метку в середине панели и показать ее
			lblLoadingMessage.Top = pnlLoadingMessage.Height / 2 - lblLoadingMessage.Height / 2;
			lblLoadingMessage.Left = pnlLoadingMessage.Width / 2 - lblLoadingMessage.Width / 2;

			pnlLoadingMessage.Visible = true;
		}

		/// <summary>
		/// Убрать с таблицы операций сообщение о ходе загрузки файла
		/// </summary>
		private void HideLoadingMessage()
		{
			pnlLoadingMessage.Visible = false;

			// Buttons are enabled based on the grid contents, so after an error or cancel, which
			// leaves the table empty, import and detail actions stay disabled.
			applyButton.Enabled = dgvBankStatementData.Rows.Count > 0;
			detailsFromFirstButton.Enabled = dgvBankStatementData.Rows.Count > 0;
			showDetailsButton.Enabled = dgvBankStatementData.SelectedRows.Count > 0;

			dgvBankStatementData.Enabled = true;
			btnSelectPath.Enabled = true;
			cancelButton.Enabled = true;
			txtPath.Enabled = true;
		}

		/// <summary>
		/// Вывести информацию о ненайденном счете 
		/// </summary>
		private void DisplayNoAccountFound()
		{
			StringBuilder message = new StringBuilder();

			message.AppendFormat("Банковский счёт \"{0}\", из банковской выписки, ",
				_bankStatement.AccountNumber);
			message.Append("не найден в списке банковских счетов должника.");
			message.AppendLine();
			message.AppendLine();
			message.AppendFormat("Создайте счёт \"{0}\" на форме свойств предприятия, на вкладке счета",
				_bankStatement.AccountNumber);
			message.Append(" и запустите форму импорта банковской выписки повторно.");
			Alert.Warning(this, message.ToString());
		}

		/// <summary>
		/// Вывести информацию об отсутствии назначения у счете 
		/// </summary>
		private void DisplayWarningOperationCreated()
		{
			StringBuilder message = new StringBuilder();

			message.AppendFormat("Банковский счёт \"{0}\", из банковской выписки, ",
				_bankStatement.AccountNumber);
			message.Append("существует, но по нему не задано назначение.");
			message.AppendLine();
			message.AppendLine();
			message.AppendFormat("Задайте назначение для счёта \"{0}\" на форме свойств предприятия, на вкладке счета",
				_bankStatement.AccountNumber);
			message.Append(" и запустите форму импорта банковской выписки повторно.");
			Alert.Warning(this, message.ToString());
		}

		/// <summary>
		/// Обработчик события нажатия кнопки ОК
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			if (dgvBankStatementData.Rows.Count == 0)
			{
				Alert.Warning(this, "Загрузите банковскую выписку из файла");
				return;
			}

			var acc = GetAccount();
			if (acc != null)
			{
				try
				{
					// Обновление и добавление проверенных данных
					_settings.ImportOperations(_bankStatement.OperationsList, acc);
					DialogResult = DialogResult.OK;
				}
				catch (Exception exp)
				{
					Alert.Error(exp.Message, exp);
				}
			}

			// Close runs even when no account is found or the import fails, so the user must
			// reopen the form to retry.
			Close();
		}

		/// <summary>
		/// Обработчик события нажатия кнопки продолжить и перейти к следующей выписке (режим обработки всех выписок)
		/// </summary>
		private void buttonProcessGoNext_Click(object sender, EventArgs e)
		{
			if (dgvBankStatementData.Rows.Count == 0)
			{
				return;
			}

			var acc = GetAccount();
			if (acc != null)
			{
				try
				{
					// Обновление и добавление проверенных данных
					_settings.ImportOperations(_bankStatement.OperationsList, acc);
					// Yes tells the caller to continue to the next statement. OK from btnOK_Click
					// means a single import. If the import throws, DialogResult is left unchanged
					// and the form still closes.
					DialogResult = DialogResult.Yes;
				}
				catch (Exception exp)
				{
					Alert.Error(exp.Message, exp);
				}
			}

			Close();
		}

		/// <summary>
		/// Создать таблицу данных для отображения операций
		/// </summary>
		public DataSet PrepareDataSet()
		{
			DataSet supExpenceDataSet = new DataSet();
			DataTable tableChecked = new DataTable("BankStatementData");
			supExpenceDataSet.Reset();
			tableChecked.Columns.Add("date", typeof(DateTime));
			tableChecked.Columns.Add("number", typeof(string));
			tableChecked.Columns.Add("sum", typeof(string));
			tableChecked.Columns.Add("name", typeof(string));
			tableChecked.Columns.Add("purpose", typeof(string));
			// A non-nullable int is used because the grid cannot bind independent nullable fields.
			// Every row must therefore carry a status value.
			tableChecked.Columns.Add("status", typeof(int)); // DataGridView не умеет выводить независимые nullable поля
			tableChecked.Columns.Add("statusText", typeof(string));
			tableChecked.Columns.Add("category", typeof(string));
			tableChecked.Columns.Add("subcategory", typeof(string));

			supExpenceDataSet.Tables.Add(tableChecked);

			return supExpenceDataSet;
		}

		/// <summary>
		/// Наполняет таблицу данных для вывода информации
		/// </summary>
		private void FillDataSet(DataSet OperationDataSet, List<BankStatementRow> sExpenceDataSet)
		{
			// One row is created ahead and reused until it is added, then replaced with a fresh
			// one. The final NewRow is never added, so it does not count towards the table's rows.
			DataRow dRow = OperationDataSet.Tables["BankStatementData"].NewRow();
			foreach (BankStatementRow checkData in sExpenceDataSet)
			{
				dRow["number"] = checkData.Number;
				dRow["purpose"] = checkData.PaymentPurpose;
				dRow["name"] = !String.IsNullOrWhiteSpace(checkData.ContactName)
					? checkData.ContactName
					: checkData.DocumentContactName;
				dRow["date"] = checkData.PaymentDate;
				// Outgoing payments are shown negated, so the sign of the displayed amount carries
				// the income or expense direction that DisplayColorSums relies on.
				decimal sum = checkData.IsIncome ? checkData.Sum : decimal.MinusOne * checkData.Sum;
				// Formats with invariant culture and then swaps separators, so -1234.5 becomes
				// "-1,234.50", then "-1 234.50", then "-1 234,50". The swap order matters:
				// replacing "." first would turn the decimal comma into a space as well.
				dRow["sum"] = sum.ToString("N2", CultureInfo.InvariantCulture).Replace(",", " ").Replace(".", ",");

				dRow["status"] = (int)checkData.Status;
				dRow["statusText"] = String.Empty;
				dRow["category"] = checkData.Category;
				dRow["subcategory"] = checkData.SubCategory;

				OperationDataSet.Tables["BankStatementData"].Rows.Add(dRow);
				dRow = OperationDataSet.Tables["BankStatementData"].NewRow();
			}
		}

		private void DisplayData()
		{
			//показать операции в таблице

			try
			{
				dgvBankStatementData.DefaultCellStyle.Font = new Font("Tahoma", 9.25F);
				dgvBankStatementData.RowHeadersWidth = 23;
				dgvBankStatementData.ColumnHeadersHeight = 43;
				dgvBankStatementData.RowHeadersDefaultCellStyle.Font = new Font("Tahoma", 9.75F);
				dgvBankStatementData.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised;
				dgvBankStatementData.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised;
				dgvBankStatementData.DataSource = this._operationDataSet.Tables["BankStatementData"];

				DisplayColumns();
			}
			catch (Exception e)
			{
				// Any styling or binding failure is rethrown wrapped, keeping the original as the
				// inner exception.
				throw new Exception("Ошибка при установке стилей таблицы", e);
			}

		}

		/// <summary>
		/// Метод устанавливает параметры отображения данных в таблице операций
		/// </summary>
		private void DisplayColumns()
		{
			//скрыть и привести к общему виду столбцы
			foreach (DataGridViewColumn column in dgvBankStatementData.Columns)
			{
				column.Visible = false;
				// Sorting would reorder the grid rows away from OperationsList and break the index
				// mapping used in DisplayStatus and ReloadInfo.
				column.SortMode = DataGridViewColumnSortMode.NotSortable;
			}

			//настроить столбцы для показа
			var date = dgvBankStatementData.Columns["date"];
			SetVisibleColumn(date, "Дата", 1, DataGridViewContentAlignment.TopCenter);
			date.Width = 74;

			var number = dgvBankStatementData.Columns["number"];
			SetVisibleColumn(number, "№ платёжного поручения", 2, DataGridViewContentAlignment.TopCenter);
			number.Width = 74;

			var debt = dgvBankStatementData.Columns["sum"];
			SetVisibleColumn(debt, "Сумма", 3, DataGridViewContentAlignment.TopRight);
			debt.Width = 110;

			var name = dgvBankStatementData.Columns["name"];
			SetVisibleColumn(name, "Контрагент", 4, DataGridViewContentAlignment.TopLeft);
			name.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			// These three fill weights split the leftover width roughly into thirds among
			// counterparty, purpose and action.
			name.FillWeight = (float)0.33;

			var purpose = dgvBankStatementData.Columns["purpose"];
			SetVisibleColumn(purpose, "Назначение платежа", 5, DataGridViewContentAlignment.TopLeft);
			purpose.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			purpose.FillWeight = (float)0.33;

			var statusText = dgvBankStatementData.Columns["statusText"];
			SetVisibleColumn(statusText, "Действия по учёту записей в базе LORDATEC", 6, DataGridViewContentAlignment.TopLeft);
			statusText.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			statusText.FillWeight = (float)0.34;

		}

		void SetVisibleColumn(DataGridViewColumn column, String name, int index, DataGridViewContentAlignment align)
		{
			column.Visible = true;
			column.HeaderText = name;
			column.DisplayIndex = index;
			column.ReadOnly = true;
			column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			column.DefaultCellStyle.Alignment = align;
		}

		/// <summary>
		/// Пометка ячеек Сумма цветом в зависимости от её положительности или отрицательности
		/// </summary>
		private void DisplayColorSums()
		{
			//установка цвета для сумм
			foreach (DataGridViewRow row in dgvBankStatementData.Rows)
			{
				// The "sum" text uses a space as the thousands separator and a comma as the
				// decimal mark, so the result of parsing it depends on the current culture. Only
				// rows that parse get coloured, and a zero or negative value gets the negative
				// colour.
				if (double.TryParse(row.Cells["sum"].Value.ToString(), out double result))
				{
					if (result > 0)
					{
						row.Cells["sum"].Style.ForeColor = _positiveSumColor;
						row.Cells["sum"].Style.SelectionForeColor = _positiveSumColor;
					}
					else
					{
						row.Cells["sum"].Style.ForeColor = _negativeSumColor;
						row.Cells["sum"].Style.SelectionForeColor = _negativeSumColor;
					}
				}
			}
		}

		/// <summary>
		/// Пометка ячеек действия цветом и описанием в зависимости от статуса
		/// </summary>
		private void DisplayStatuses()
		{
			foreach (DataGridViewRow row in dgvBankStatementData.Rows)
			{
				DisplayStatus(row);
			}
		}

		/// <summary>
		/// Пометка ячейки действия цветом и описанием в зависимости от статуса
		/// </summary>
		private void DisplayStatus(DataGridViewRow row)
		{
			if (int.TryParse(row.Cells["status"].Value.ToString(), out int value))
			{
				int index = row.Index;
				// The grid row index is used directly as the index into OperationsList. This holds
				// only while the grid shows one row per operation in the same order, which is why
				// every column is made NotSortable.
				var desc = OperationStatusFormatter.GetStatusMessage(_bankStatement.OperationsList[index]);
				if (desc != null)
				{
					row.Cells["statusText"].Value = desc.Text;
					row.Cells["statusText"].Style.BackColor = desc.Color;
					row.Cells["statusText"].Style.ForeColor = desc.ForegroundColor;
					row.Cells["statusText"].Style.SelectionBackColor = desc.Color;
					row.Cells["statusText"].Style.SelectionForeColor = desc.ForegroundColor;
				}
			}
		}

		/// <summary>
		/// Показать детали обработки выбранной операции
		/// </summary>
		private void btnShowDetails_Click(object sender, EventArgs e)
		{
			if (dgvBankStatementData.SelectedRows.Count > 0)
			{
				//получаем номер выделенной строчки(записи) из операций
				int index = dgvBankStatementData.SelectedRows[0].Index;

				//вызываем всплывающее окошко
				ShowDetails(index);

				// Обновить отображаемые сведения (возможно, что после показа деталей запись была исправлена,
				// поэтому требуется перерисовка)
				ReloadInfo();
			}
		}

		/// <summary>
		/// Показать детали обработки выбранной операции
		/// </summary>
		private void dgvBankStatementData_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			//получаем номер выделенной строчки(записи) из операций
			int index = e.RowIndex;

			// A row index of -1 means the header was double-clicked, which has no operation to
			// show.
			if (index == -1) { return; }

			//вызываем всплывающее окошко
			ShowDetails(index);

			// Обновить отображаемые сведения (возможно, что после показа деталей запись была исправлена,
			// поэтому требуется перерисовка)
			ReloadInfo();
		}

		/// <summary>
		/// Показать детали обработки операции
		/// </summary>
		private void ShowDetails(int index)
		{
			var acc = GetAccount();
			// GetAccount returns null when no account matches, and this line dereferences the
			// result directly. It is reached only from grid actions, which require rows that
			// DisplayResults shows only after an account was found.
			if (acc.DebtorAccountId == Guid.Empty || acc.AccountId == Guid.Empty)
			{
				return;
			}
			var op = _bankStatement.OperationsList;
			using (var dlg = new OperationConfirmForm(new BankImportState()
			{
				BankOperation = _conn,
				OperationList = op,
				OperationIndex = index,
				ManProcId = _manprocId,
				AccountInfo = acc,
				BankStatementBridge = _bridge,
				ConnectedOutcomeSums = _bankStatement.SelectedConnectOutcomeSums,
				ConnectedClaimSums = _bankStatement.SelectedConnectClaimSums,
			}))
			{
				dlg.ShowDialog(this);
			}
		}

		/// <summary>
		/// Получить сведения о счете банка
		/// </summary>
		private BankAccountInfo GetAccount()
		{
			string accNumber = _bankStatement.AccountNumber;
			if (_bankStatement.DebtorAccounts != null)
				return _bankStatement.DebtorAccounts.FirstOrDefault(g => g.PaymentAccount == accNumber);
			return null;
		}

		/// <summary>
		/// Обновить отображаемые сведения 
		/// </summary>
		private void ReloadInfo()
		{
			for (int i = 0; i < _bankStatement.OperationsList.Count; i++)
			{
				BankStatementRow operation = _bankStatement.OperationsList[i];

				// Writes by position i into both the DataTable and the grid rows. This assumes
				// both still hold exactly as many rows as OperationsList, in the same order, as
				// FillDataSet built them.
				_operationDataSet.Tables[0].Rows[i]["status"] = (int)operation.Status;
				_operationDataSet.Tables[0].Rows[i]["name"] = !String.IsNullOrWhiteSpace(operation.ContactName)
					? operation.ContactName
					: operation.DocumentContactName;

				DisplayStatus(dgvBankStatementData.Rows[i]);
			}

			lblLoadedOperations.Text = _bankStatement.GetStatementSummary();
		}

		private void btnDetailsFromFirst_Click(object sender, EventArgs e)
		{
			if (dgvBankStatementData.Rows.Count == 0)
			{
				return;
			}

			ShowDetails(0);

			// Обновить отображаемые сведения (возможно, что после показа деталей запись была исправлена,
			// поэтому требуется перерисовка)
			ReloadInfo();
		}

		private void buttonOpenSkbExtracts_Click(object sender, EventArgs e)
		{
			// Закрыть форму загрузки банковской выписки
			DialogResult = System.Windows.Forms.DialogResult.Retry;
			Close();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private IBankStatementBridge _bridge;
	}
}
