namespace Interop.Elrolor
{
	/// <summary>
	///  Этапы дейстия
	/// </summary>
	public enum ElrolorActionStatus
	{
		/// <summary> Не выполнено </summary>
		NonExecuted = 0,
		/// <summary> Выполнить проверочный скрипт </summary>
		CheckScriptBeforeExecution = 1,
		/// <summary> Выполнить основной скрипт </summary>
		ProcessScriptExecution = 2,
		/// <summary> Выполнить провероточный скрипт (после роцесса) </summary>
		CheckScriptExecutionAfterProcess = 3,
		/// <summary> Действие выполнено </summary>
		ActionExecuted = 4,
		/// <summary> Действие не выполнено </summary>
		ActionError = 5
	}

	/// <summary> Тип скрпта</summary>
	public enum ScriptTypes
	{
		/// <summary> Основной скрипт </summary>
		ProcessScript = 0,
		/// <summary> Провероочный скрипт</summary>
		CheckScript = 1,
		/// <summary>Пустой (заглушка)</summary>
		EmptyType = 2
	}
}
