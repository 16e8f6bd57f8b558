using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using GARTARO.Data.CS.CourtContact.CourtSync.Common;
using System.Windows.Forms;
using System.Windows.Input;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment
{
    /// <summary>
    /// Commands bound from the repayment control; each command is built on first read and then
    /// reused.
    /// </summary>
    public class MassPaymentCommands
    {
        private readonly IMassRepaymentVM _viewModel;
        private readonly Form _window;

        private ICommand _repaymentClaimsCmd;
        private ICommand _closeWindow;

        /// <summary>
        /// MassPaymentCommands
        /// </summary>
        /// <param name="viewModel">Модель представления создания массовых погашений</param>
        /// <param name="window">Окно, где отображается форма для массового погашения</param>
        public MassPaymentCommands(IMassRepaymentVM viewModel, Form window)
        {
            _viewModel = viewModel;
            _window = window;
        }

        /// <summary>
        /// Создать массовое погошение по РТУ
        /// </summary>
        public ICommand RepaymentClaimsCmd
        {
            // Repayment is delegated to whichever view model was passed in, by building or by
            // claims.
            get { return _repaymentClaimsCmd ?? (_repaymentClaimsCmd = new Command(() => _viewModel.RepaymentClaims())); }
        }

        /// <summary>
        /// Закрыть окно, где отображается форма для массового погашения
        /// </summary>
        public ICommand CloseWindow
        {
            // Closing the form ends the whole dialog, including the hosted WPF control.
            get { return _closeWindow ?? (_closeWindow = new Command(() => _window.Close())); }
        }
    }
}
