namespace OBVEVO.Domain.Appointments
{
    /// <summary>
    /// Статус задачи
    /// </summary>
    public enum TaskStatuses
    {
        Unknown=0,

        /// <summary>
        /// К исполнению - задачу можно передать ‘В работе’ или "выполнено"
        /// </summary>
        Todo=1,

        /// <summary>
        /// В работе - задачу можно передать ‘Выполнена’
        /// </summary>
        InProgress=2,

        /// <summary>
        /// Выполнено - задачу можно вернуть ‘К исполнению’
        /// </summary>
        Done=3,

    }
}
