using System.Linq;

namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
	/// <summary>
	/// Этап обработки данных, состоящий в обновлении судебных актов.
	/// </summary>
	internal class UpdateCourtActsStage : BaseStage, IProgressEstimate
	{
		#region Fields

		/// <summary>
		/// Matched as a prefix substring, because the debtor or procedure name follows it in the
		/// message.
		/// </summary>
		private const string updatingCourtActs = "Обновляем судебные акты для";
		private const string loadingCourtActsError = "Возникла проблема при загрузке перечня судебных актов";
		private const string courtActsUpdated = "Закончили обновление судебных актов для";
		private const long defaultTime = 150000000;

		#endregion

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
		/// Базовый конструктор.
		/// </summary>
		/// <param name="procedureNum">Количество обрабатываемых процедур.</param>
		public UpdateCourtActsStage(int procedureNum)
		{
			procCount = procedureNum;
			stageTimer = new DataTransferStageTimer(defaultTime);
			// A loading error counts as finishing the procedure, so progress keeps moving after a
			// failure.
			baseMessages = new string[] { courtActsUpdated, loadingCourtActsError };
			SetBaseProgressToSyncedProgress();
			UpdateTime();
		}

		/// <summary>
		/// Обработчик сообщений о ходе выполнения этапа обработки.
		/// </summary>
		/// <param name="message">
		/// Сообщение, описывающее процесс, переданные в containerCallback-функцию.
		/// </param>
		public void EstimateProgress(string message)
		{
			if (message.Contains(updatingCourtActs))
			{
				// The procedure ordinal is the text before the first ")".
				var value = message.Substring(0, message.IndexOf(")"));
				int.TryParse(value, out procNum);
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
