/*
 * Living wage form calls: load the model, open the work category, dependents and regulation
 * dialogs, return the total and per-group sums through BtnOk, or close.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface ILivingWageMinimumExternal
    {
        string GetLivingWageModel();

        string OpenDeptorWorkCategory(string debtorType);

        string OpenDependetsDeptorProps(string infoDependents);

        void OpenReglamentURL(string url);
        /// <summary>
        /// Передаём в лист возвращаемую модель
        /// </summary>
        void BtnOk(string sum, string emploableSum, string pensionerSum, string kidsSum);

        void CloseForm();
    }
}
