/*
 * Wraps the rows of one procedure, manager and debtor with a message type, so that message text
 * and a file name can be produced on demand. Generation is delegated to controller classes, which
 * receive the current property values at call time. Settings come from the caller or are loaded
 * from the procedure row.
 */
using Classifiers;
using Interop.Elrolor.Controller;
using OBVEVO.Data;
using OBVEVO.Domain.Efrsb;
using log4net;

namespace Interop.Elrolor.MessageAdapters
{
    public class BaseMessageAdapter
    {
        public Model.MessageType MessageType { get; set; }

        public Model.ArbitralDecreeType ArbitralDecreeType { get; set; }

        public EfrsbMessageSettingsInfo EfrsbMessageSettingsInfo { get; set; }

        public ManagerProcedureDS.ManagerProcedureRow ManProcRow { get; set; }

        public ManagerDS.ManagerRow ManagerRow { get; set; }

        public DeptorDS.DeptorRow DebtorRow { get; set; }

        public BaseMessageAdapter(
            Model.MessageType messageType,
            ManagerProcedureDS.ManagerProcedureRow manProcRow,
            ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow debtorRow,
            Model.ArbitralDecreeType arbitralDecreeType = Model.ArbitralDecreeType.None,
            EfrsbMessageSettingsInfo efrsbMessageSettingsInfo = null)
        {
            MessageType = messageType;
            ManProcRow = manProcRow;
            ManagerRow = managerRow;
            DebtorRow = debtorRow;
            ArbitralDecreeType = arbitralDecreeType;
            // A null argument makes the settings load from manProcRow.
            EfrsbMessageSettingsInfo = efrsbMessageSettingsInfo ?? MessageSettingsFactory.LoadFromProcedure(manProcRow);
        }

        public virtual string GetMessageText()
            => MessageTextGenerationController.GetMessageTextForEFRSB(MessageType, ArbitralDecreeType, EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow);

        /// <summary>
        /// The name depends only on the message type and decree type, with special characters
        /// stripped so it can be used as a file name.
        /// </summary>
        public virtual string GetGetFileNameToSave()
            => ControllerEFRSB.GetFileNameToSave(MessageType, ArbitralDecreeType).ClearFileNameFromSpecialCharacters();

        public virtual void UpdateEfrsbMessageSettingsInfo(EfrsbMessageSettingsInfo info)
        {
            EfrsbMessageSettingsInfo = info;
            // Writing the JSON into the row keeps the stored settings in step with the property;
            // without it, the row would still hold the old settings.
            ManProcRow.efrsb_message_settings_json = info.GetJson();
        }

        #region Log

        public static ILog _log = LogManager.GetLogger(typeof(BaseMessageAdapter));

        #endregion
    }
}
