namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Bridge for the debtor region dialog. Models travel as JSON strings.
    /// </summary>
    public interface IEditDebtorRegionExternalcs
    {
        string GetRegionInfoModel();

        /// <summary>
        /// Сохраняем модель с выбранными регионами
        /// </summary>
        void SaveEditRegionDebtor(string model);

        /// <summary>
        /// Закрыть окно 
        /// </summary>
        void CloseForm(string sumItogo);
    }
}
