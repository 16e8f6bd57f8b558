/*
 * A link label that opens the postal service credentials dialog when clicked. The RPAuthData
 * object it holds is updated in place, and HasChanges records whether the last click changed any
 * of the five credential fields. Owner and Bridge are passed to the controller unchanged, and the
 * caller sets them.
 */
namespace GARTARO.Data.CS.Managers.RPAuthData
{
    using System;
    using System.Windows.Forms;
    using OBVEVO.Domain.Manager;

    /// <summary>
    /// Ссылка с данными сервиса "Отправка"
    /// </summary>
    public class LinkRPAuthData : LinkLabel
    {
        /// <summary>
        /// Бизнес-объект
        /// </summary>
        private ManagerRPAuthData _rpAuthData;

        /// <summary>
        /// Владелец.
        /// </summary>
        private IWin32Window _owner;

        /// <summary>
        /// Мост.
        /// </summary>
        private IRPAuthBridge _bridge;

        private bool _hasChanges;

        /// <summary>
        /// Владелец.
        /// </summary>
        public IWin32Window Owner
        {
            get
            {
                return _owner;
            }
            set
            {
                _owner = value;
            }
        }

        /// <summary>
        /// Мост.
        /// </summary>
        public IRPAuthBridge Bridge
        {
            get
            {
                return _bridge;
            }
            set
            {
                _bridge = value;
            }
        }

        public ManagerRPAuthData RPAuthData
        {
            get
            {
                // The data is created on first read, so OnClick always passes a non-null model to
                // the controller.
                return _rpAuthData ?? (_rpAuthData = new ManagerRPAuthData());
            }
            set
            {
                _rpAuthData = value;
            }
        }

        public bool HasChanges
        {
            get
            {
                return _hasChanges;
            }
        }

        public LinkRPAuthData()
        {
            InitialiseComponent();
        }

        protected override void OnClick(EventArgs e)
        {
            // On cancel the controller returns the same object it was given. The comparisons below
            // then find no difference, HasChanges becomes false, and the assignments copy each
            // value onto itself.
            var data = rPAuthDataController.EditRPAuthData(RPAuthData, Bridge, Owner, isShowDocsButton: true);

            // Only these five fields are compared, so HasChanges reflects the last click only; a
            // click that changes nothing resets it to false.
            _hasChanges = RPAuthData.Login != data.Login ||
                RPAuthData.Password != data.Password ||
                RPAuthData.Token != data.Token ||
                RPAuthData.ApiId != data.ApiId ||
                RPAuthData.ApiToken != data.ApiToken;
            RPAuthData.Login = data.Login;
            RPAuthData.Password = data.Password;
            RPAuthData.Token = data.Token;
            RPAuthData.ApiId = data.ApiId;
            RPAuthData.ApiToken = data.ApiToken;
        }

        /// <summary>
        /// Контроллер данных сервиса "Отправка"
        /// </summary>
        private RPAuthDataController rPAuthDataController = new RPAuthDataController();

        private void InitialiseComponent()
        {
            SuspendLayout();

            TabStop = true;
            Text = "Указать данные сервиса \"Отправка\" Почты России";

            ResumeLayout(false);
        }
    }
}
