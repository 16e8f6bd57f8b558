namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
	/// <summary>
	/// Реализация этапа обработки. Состоит в загрузке и сохранении объявлений ЕФРСБ по должникам.
	/// </summary>
	internal class LoadEfrsbMessagesStage : BaseStage, IProgressEstimate
    {
		#region Fields

		/// <summary>
		/// Substring match for the stage's start message, which also carries a count.
		/// </summary>
		private const string updateTase = "Загрузка и сохранение объявлений ЕФСРБ по должникам (количество должников";
		/// <summary>
		/// Compared with ==, so only this exact text counts as a completed substage.
		/// </summary>
		private const string dataEFSRBTradeUpdatedError = "..Загрузка объявлений ЕФРСБ по должникам успешно завершена.";
		private const long defaultTime = 5000000;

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
		/// <param name="subStagesNum">Количество подэтапов.</param>
		public LoadEfrsbMessagesStage(int subStagesNum)
		{
			procCount = subStagesNum;
			stageTimer = new DataTransferStageTimer(defaultTime);
			procNum = 0;
			SetBaseProgressToSyncedProgress();
			UpdateTime();
		}

		/// <summary>
		/// Обработчик сообщений о ходе выполнения этапа обработки.
		/// Увеличивает счётчик завершённых подэтапов на 1.
		/// </summary>
		/// <param name="message">
		/// Сообщение, описывающее процесс, переданные в containerCallback-функцию.
		/// </param>
		public void EstimateProgress(string message)
        {
			if (message.Contains(updateTase))
            {
				UpdateStageTimer();
            }
			else if (message == dataEFSRBTradeUpdatedError)
			{
				// Estimate and progress use the old procNum, and the increment happens afterwards.
				// The first completion therefore still shows 0% and reports procCount + 1
				// substages left.
				SetBaseProgressToSyncedProgress();
				UpdateTime();
				procNum++;
			}
		}
	}
}
