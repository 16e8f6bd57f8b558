/*
 * Defines the contract for running a report's generation with progress reporting. Subscribers get
 * init, update, per-step and finish events. The step total is registered and then adjusted, DoStep
 * counts each step, and IsInterrupted lets the worker poll whether to stop.
 */
using System;
using System.Windows.Forms;

namespace OBVEVO.Reports.CS.ReportLib
{
	public delegate void GenerationEventHandler(object sender, GenerationEventArgs e);

	/// <summary>
	/// RegisterProcess должен вызываться обязательно, до любого использования прогресса: До Generate.
	/// </summary>
	public interface IGenerationController
	{
		event GenerationEventHandler GenerationInit;
		event GenerationEventHandler GenerationUpdate;
		event EventHandler GenerationStep;
		event EventHandler GenerationFinish;
		void RegisterProcess(int nsteps);
		void UpdateProcess(int nsteps);

		bool IsInterrupted();
		bool Generate();
		bool Generate(Form parentForm);
		void DoStep();
	}
}
