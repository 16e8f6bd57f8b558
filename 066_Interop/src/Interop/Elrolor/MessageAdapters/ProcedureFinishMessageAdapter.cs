using OBVEVO.Data;
using OBVEVO.Domain.ManagerProcedure;

using Interop.Elrolor.Controller;
using Interop.Elrolor.Model;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщений о судебных актах по итогам процедуры с учетом сведений о ее завершении.
    /// </summary>
    public class ProcedureFinishMessageAdapter : BaseMessageAdapter
    {
        /// <summary>
        /// Сведения о завершении процедуры.
        /// </summary>
        public ManagerProcedureFinishModel ProcedureFinish { get; set; }

        public ProcedureFinishMessageAdapter(MessageType messageType
            , ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow
            , ManagerProcedureFinishModel procedureFinish, ArbitralDecreeType arbitralDecreeType)
            : base(messageType, manProcRow, managerRow, debtorRow, arbitralDecreeType, null)
        {
            ProcedureFinish = procedureFinish;
        }

        /// <summary>
        /// The finish record is used only when the act and the finish status agree (termination and
        /// a finished production, a refused release and a completed procedure with the release not
        /// accepted, the end of restructuring or of the sale of property and a completed procedure);
        /// otherwise the text is the one of the act alone.
        /// </summary>
        public override string GetMessageText()
        {
            var status = ProcedureFinish?.ProcedureFinishStatus;
            switch (ArbitralDecreeType)
            {
                case ArbitralDecreeType.ArbitralDecree8:
                    if (status == ProcedureFinishStatus.ProductionFinished)
                        return MessageTextGenerationController.GetProcedureProductionFinishMessageWithProcedureFinish(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, ProcedureFinish);
                    break;
                case ArbitralDecreeType.ArbitralDecree24:
                    if (status == ProcedureFinishStatus.Completed && ProcedureFinish.ReleaseType == ReleaseType.NotAccepted)
                        return MessageTextGenerationController.GetProcedureNotReleaseMessageWithProcedureFinish(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, ProcedureFinish);
                    break;
                case ArbitralDecreeType.ArbitralDecree21:
                case ArbitralDecreeType.ArbitralDecree25:
                    if (status == ProcedureFinishStatus.Completed)
                        return MessageTextGenerationController.GetProcedureCompleteMessageWithProcedureFinish(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, ProcedureFinish);
                    break;
            }

            return base.GetMessageText();
        }
    }
}
