namespace Interop.Mimelio.Subsidiary
{
    using System;
    using System.Threading;
    using Model;

    /// <summary>
    /// Представляет инструменты для работы с <see cref="ControlPersonTaskData" />.
    /// </summary>
    public class ControlPersonTaskDataHelper
    {
        /// <summary>
        /// Ожидает сбора данных о КДЛ на стороне сервиса Пробили.ру.
        /// </summary>
        /// <remarks>
        /// Выполняет запрос раз в десять секунд.
        /// Если за весь отведённый интервал времени данные не готовы по каким-то причинам, то будет сгенерировано исключение <see cref="Exception"/>.
        /// </remarks>
        /// <param name="client">Клиент для взаимодействия с API.</param>
        /// <param name="taskId">Индентификатор задачи запроса сбора данных.</param>
        /// <param name="attempts">Количество попыток запроса статуса.</param>
        /// <returns>Данные о задаче запроса сбора данных.</returns>
        /// <exception cref="NotSupportedException">В случае вызова из потока STA.</exception>
        /// <exception cref="Exception">В случае, когда сбор данных не выполнен по какой-то причине.</exception>
        public ControlPersonTaskData WaitUntilMimelioTaskComplete(ControlPersonAPI client, uint taskId, int attempts = 3)
        {
            // Sleeping here would block an STA (UI) thread for up to 20 s with the default three
            // attempts.
            if (Thread.CurrentThread.GetApartmentState() == ApartmentState.STA)
            {
                string msg = "Не поддерживается вызов из потока STA. Вызовите метод из фонового потока.";
                throw new NotSupportedException(msg);
            }

            // Zero or a negative number falls back to the default of three attempts.
            if (attempts <= 0)
            {
                attempts = 3;
            }

            ControlPersonTaskData taskData = null;
            var repeatPeriod = TimeSpan.FromSeconds(10);

            do
            {
                // Skips the wait only on the first pass when attempts starts at 3; with any other
                // starting value every request, including the first, waits 10 s.
                if (attempts < 3)
                {
                    Thread.Sleep(repeatPeriod);
                }

                taskData = client.GetTaskStatus(taskId);
                attempts--;
            }
            while (attempts > 0 && IsTaskInWork(taskData));

            // GetTaskStatus can return null for a JSON body of "null", and this line then throws
            // NullReferenceException.
            if (taskData.StatusId == ControlPersonTaskStatuses.Complete)
            {
                return taskData;
            }

            switch (taskData.StatusId)
            {
                case ControlPersonTaskStatuses.Error:
                    throw new Exception($"Сбор данных КДЛ с идентификатором {taskData.Id} завершился ошибкой. Ошибка: \"{taskData.Error}\"");

                case ControlPersonTaskStatuses.Delete:
                    throw new Exception($"Данные последнего сбора данных КДЛ с идентификатором {taskData.Id} были удалены.");

                default:
                    throw new Exception($"Сбор данных КДЛ с идентификатором {taskData.Id} находится в обработке.");
            }
        }

        /// <summary>
        /// Проверяет, находится ли задача в очереди, выполняется или только что создана.
        /// </summary>
        /// <param name="taskData">Данные о задаче запроса сбора данных.</param>
        /// <returns>Значение, определяющее, находится ли задача в очереди, выполняется или только что создана.</returns>
        public bool IsTaskInWork(ControlPersonTaskData taskData)
        {
            return taskData.StatusId == ControlPersonTaskStatuses.Create
                || taskData.StatusId == ControlPersonTaskStatuses.Wait
                || taskData.StatusId == ControlPersonTaskStatuses.Work;
        }
    }
}
