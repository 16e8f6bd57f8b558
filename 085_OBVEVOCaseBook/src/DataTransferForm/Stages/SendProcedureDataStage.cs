using System.Linq;

namespace OBVEVO.CaseBook.DataTransferForm.Stages
{
	/// <summary>
	/// Этап обработки данных, отвечающий за передачу данных по процедурам.
	/// </summary>
	internal class SendProcedureDataStage : BaseStage, IProgressEstimate
    {
		#region Fields

		private const string passingDataToStoreTase = "Передаём данные по процедуре";
		private const string sentToShowcase = "..Отправка прошла успешно.";
		private const string errorSendingObjectsToDataShowcase = "..Ошибка при отправке объектов на витрину данных с целью подготовки к торгам.";
		private const string errorWorkingWithDatabaseTase = "..Ошибка при работе с базой данных.";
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
		public SendProcedureDataStage(int proceduresNum)
		{
			procCount = proceduresNum;
			baseMessages = new string[] { sentToShowcase, errorSendingObjectsToDataShowcase, errorWorkingWithDatabaseTase };
			stageTimer = new DataTransferStageTimer(defaultTime);
		}

		/// <summary>
		/// Обработчик сообщений о ходе выполнения этапа обработки.
		/// </summary>
		/// <param name="message">Сообщение, описывающее процесс.</param>
		public void EstimateProgress(string message)
        {
			if (message.Contains(passingDataToStoreTase))
			{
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
