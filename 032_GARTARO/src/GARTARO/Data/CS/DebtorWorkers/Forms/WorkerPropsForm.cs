/*
 * A WinForms dialog hosts the WPF worker properties control in an ElementHost. Static factories
 * build a WorkerPropsViewModel for four cases: a new worker, a new worker from a contact, an
 * existing model, or a worker id. They also set the window title. The view model becomes the
 * control's DataContext and is disposed when the form closes.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using GARTARO.Data.CS.DebtorWorkers.WorkerProps;
using System;
using System.Windows.Forms;

namespace GARTARO.Data.CS.DebtorWorkers.Forms
{
	public partial class WorkerPropsForm : Form
	{
		WorkerPropsViewModel _dataContext;

		#region CreateByModel

		public static WorkerPropsForm CreateWorker(Guid debtorId, bool supportIsActive)
		{
			// Guid.Empty as the contact id is what distinguishes a plain new worker from
			// CreateWorkerBasedContact.
			return new WorkerPropsForm(WorkerPropsViewModel.CreateByDebtorId(debtorId, Guid.Empty, supportIsActive))
			{
				Text = "Новый работник",
			};
		}

		public static WorkerPropsForm CreateByModel(Worker worker, bool supportIsActive)
		{
			return new WorkerPropsForm(WorkerPropsViewModel.CreateByWorker(worker, supportIsActive))
			{
				Text = string.Format("Свойства работника - {0} {1} {2}", worker.LastName, worker.FirstName, worker.MiddleName)
			};
		}

		public static WorkerPropsForm CreateWorkerBasedContact(Guid debtorId, Guid contactId, bool supportIsActive)
		{
			return new WorkerPropsForm(WorkerPropsViewModel.CreateByDebtorId(debtorId, contactId, supportIsActive))
			{
				Text = "Новый работник",
			};
		}

		public static WorkerPropsForm UpdateWorker(Guid workerId, bool supportIsActive)
		{
			var dataContext = WorkerPropsViewModel.CreateById(workerId, supportIsActive);

			return new WorkerPropsForm(dataContext)
			{
				Text = string.Format("Свойства работника - {0} {1} {2}", dataContext.Model.LastName, dataContext.Model.FirstName, dataContext.Model.MiddleName)
			};
		}

		private WorkerPropsForm(WorkerPropsViewModel DataContext)
		{
			// The view model receives the hosting window before the control is created.
			DataContext.CurrentWindow = this;

			_dataContext = DataContext;

			InitializeComponent();

			// WorkerProps is created inside InitializeComponent, so it can only be assigned after
			// that call.
			WorkerProps.DataContext = DataContext;

			// When the flag is not set, the element's visibility is left unchanged.
			if (DataContext.SupportIsNotActive)
			{
				WorkerProps.SupportNotActive.Visibility = System.Windows.Visibility.Visible;
			}
		}

		#endregion

		private void WorkerPropsForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Closing ends the view model's lifetime, so the form cannot be shown again with the
			// same view model.
			_dataContext.Dispose();
		}
	}
}
