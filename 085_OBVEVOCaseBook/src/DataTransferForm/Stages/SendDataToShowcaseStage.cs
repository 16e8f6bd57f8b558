using System.Linq;

namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
	/// <summary>
	/// Этап обработки данных, отвечающий за отправку данных на витрину.
	/// </summary>
	internal class SendDataToShowcaseStage : BaseStage, IProgressEstimate
    {
		#region Fields

		private const string preparingData = "Готовим данные";
		private const string dataSentToShowcase = "..данные успешно отправлены на витрину.";
		private const string dataMarkedActualOnShowcase = "..успешно отметили на витрине что данные актуальны.";
		private const string errorSendingDataToShowcase = "Произошла ошибка при отправке данных на витрину по причине:";
		private const string errorPreparingDataForShowcase = "при подготовке данных для отправки на витрину";
		private const long defaultTime = 10000000;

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
		/// <param name="proceduresNum">Количество обрабатываемых процедур.</param>
		public SendDataToShowcaseStage(int proceduresNum)
		{
			// Every message here closes one procedure's timing sample, including the two error
			// texts.
			baseMessages = new string[] { errorSendingDataToShowcase, dataMarkedActualOnShowcase, dataSentToShowcase, errorPreparingDataForShowcase };
			stageTimer = new DataTransferStageTimer(defaultTime);

			procCount = proceduresNum;
			// With procNum at 1 the constructor estimates all procCount procedures as remaining:
			// average × (procCount − 1 + 1).
			procNum = 1;
			UpdateTime();
			// Called before anything is timed, so Stop only resets the stopwatch and the estimate
			// uses the default sample alone.
			SetBaseProgressToSyncedProgress();
		}

		/// <summary>
		/// Обработчик сообщений о ходе выполнения этапа обработки.
		/// </summary>
		/// <param name="message">
		/// Сообщение, описывающее процесс, переданные в containerCallback-функцию.
		/// </param>
		public void EstimateProgress(string message)
        {
			if (message.Contains(preparingData))
			{
				// The procedure ordinal is the text before the first ")" in the "Готовим данные"
				// message.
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
