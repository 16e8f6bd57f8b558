/*
 * Host for the step-by-step import: a parsing flag, settings, conflict resolver and home, a wait
 * indicator, advancing steps, and the next-button text.
 */
namespace GALRIRIX.Economic.Import
{
	public interface IStepAssembly
	{
		bool ParsingStarted {get; set;}
		IImportSettings ImportSettings {get; set;}
		IResolver ConflictResolver {get; set;}
		IHomeBase Home { get; }

		void ShowWaiter();
		void HideWaiter();

		void ClickNextStep();

		void SetNextButtonText();

		StepAssemblyBase.Step Next_ForChoosedSourceBatch();
	}
}
