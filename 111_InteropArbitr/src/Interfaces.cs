using System;
using System.Windows.Forms;

namespace Interop.Arbitr
{
	/// <summary>
	/// Enum that describes the actions process
	/// </summary>
	public enum ActionStatus
	{
		/// <summary>
		/// Stages of one action, from not run through check and process scripts to error or
		/// completion.
		/// </summary>
		NonExecuted,
		CheckScriptBeforeExecution,
		ProcessSciptExecution,
		CheckScriptExecution,
		ProcessScriptExecComplete,
		ActionError,
		ActionProcComplete
	}
	
	/// <summary>
	/// Launch moment
	/// </summary>
	public enum LaunchMonent
	{
		/// <summary>
		/// Whether a rule runs before or after the script.
		/// </summary>
		BeforeScriptExecition,
		AfterScriptExecution,
	}
	
	/// <summary>
    ///  Number of launches
    /// </summary>
	public enum LaunchCount
	{
		LaucnhOnce,
		LaunchManyTimes,
	}
	
	/// <summary>
    ///  RuleState
    /// </summary>
	public enum RuleState
	{
		/// <summary>
		/// Progress state of a single rule.
		/// </summary>
		NonExecuted,
		Execution,
		ExecitionComplete,
	}
	
	/// <summary>
    ///  SctiptsTyps
    /// </summary>
	public enum ScriptTypes
	{
		/// <summary>
		/// Selects the resource suffix in ScriptLoader.LoadScriptByType.
		/// </summary>
		ProcessScript,
		CheckScript,
		EmptyType
	}
}
