using System.Linq;

namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
	/// <summary>
	/// Этап обработки данных, состоящий в добавлении задач в раздел "Планирование" по объявлениям ЕФРСБ.
	/// </summary>
	internal class AddPlanningTasksStage : BaseStage, IProgressEstimate
	{
		#region Fields

		/// <summary>
		/// This message is compared with ==, so it must match exactly, unlike the end messages,
		/// which use Contains.
		/// </summary>
		private const string addingTasks = "Добавляем задачи в разделе \"Планирование\" по объявлениям ЕФРСБ";
		private const string noMessagesForTasks = "..нет объявлений ЕФРСБ для создания задач.";
		private const string tasksAdded = "..задачи успешно добавлены в раздел планирование.";
		private const long defaultTime = 2000000;

		#endregion

		/// <summary>
		/// Базовый конструктор.
		/// </summary>
		/// <param name="proceduresNum">Количество обрабатываемых процедур.</param>
		public AddPlanningTasksStage(int proceduresNum)
		{
			procCount = proceduresNum;
			baseMessages = new string[] { noMessagesForTasks, tasksAdded };
			// Counting starts from 0 because each start message increments the counter, rather
			// than carrying an ordinal.
			procNum = 0;
			stageTimer = new DataTransferStageTimer(defaultTime);
			// Initial estimate is average × (procCount − 0 + 1), which is one procedure more than
			// procCount.
			SetBaseProgressToSyncedProgress();
			UpdateTime();
		}

		/// <summary>
		/// Прогресс (процент от 0 до 100) выполнения стадии обработки.
		/// </summary>
		public int Progress
		{
			get
			{
				return _progress;
			}

			protected set
			{
				_progress = value;
			}
		}

		/// <summary>
		/// Оставшееся время выполнения стадии обработки.
		/// </summary>
		public long RemainTime
		{
			get
			{
				return remainTime;
			}

			protected set
			{
				remainTime = value;
			}
		}

		/// <summary>
		/// Обработчик сообщений о ходе выполнения этапа обработки.
		/// Увеличивает счётчик обработанных процедур на 1.
		/// </summary>
		/// <param name="message">
		/// Сообщение, описывающее процесс, переданные в containerCallback-функцию.
		/// </param>
		public void EstimateProgress(string message)
		{
			if (message == addingTasks)
			{
				// The count increases when a procedure starts, so progress already includes the
				// procedure in flight.
				procNum++;
				UpdateStageTimer();
			}
			else if (baseMessages.Any(s => message.Contains(s)))
			{
				SetBaseProgressToSyncedProgress();
				UpdateTime();
			}
		}
	}
}
