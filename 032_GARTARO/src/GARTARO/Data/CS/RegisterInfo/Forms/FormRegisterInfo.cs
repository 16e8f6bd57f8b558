/*
 * Dialog listing register entries in an HTML page, ten per page, with optional procedure and
 * appointment filters, deletion by id, and creation or update of an entry from incoming mail.
 * Paging and filtering go to RegisterInfoController and come back as JSON. Opening mail goes
 * through the injected bridge, and the returned mail row decides whether a new entry is added or
 * an existing one is updated. Height is fitted to small screens in the constructor and clamped to
 * the owner's screen on load.
 */
using Newtonsoft.Json;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GARTARO.Data.CS.RegisterInfo.BO;
using GARTARO.Data.CS.RegisterInfo.Contollers;
using GARTARO.Data.CS.RegisterInfo.Models;
using static OBVEVO.Data.MailDS;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using System;
using Interop.Datamart;
using OBVEVO.Data;

namespace GARTARO.Data.CS.RegisterInfo.Forms
{
	/// <summary>
	/// Форма "Параметры регистрации"
	/// </summary>
	[ComVisible(true)]
	public class FormRegisterInfo : WebBrowserFormBase
    {
        const string _path = "massiveRegisterProps.index.html";
        /// <summary>
        /// Page size passed to every listing call.
        /// </summary>
        const int ROWS_COUNT_ON_PAGE = 10;
        private readonly Guid _userId;
        /// <summary>
        /// Bridge supplied by the creator and used only to open incoming mail.
        /// </summary>
        IMailInBridge m_bridge;
        private IContainer components = null;

        public FormRegisterInfo(IMailInBridge bridge, Guid userId)
		{
			InitializeComponent();
            ResizeForm();
			m_bridge = bridge;
			WebBrowser.ScriptErrorsSuppressed = false;
            _userId = userId;
        }

        private void ResizeForm()
        {
            // On a screen whose working area is 720 pixels high or less the form is made 20 pixels
            // shorter than that area, so 720 gives 700; taller screens keep the designed size.
            if (Screen.FromControl(this).WorkingArea.Height <= 720)
            {
                Height = Screen.FromControl(this).WorkingArea.Height - 20;
            }
        }

        /// <summary>
        /// Уменьшив размер формы
        /// </summary>
        void FormResize()
        {
            // Without an owner nothing changes; otherwise each dimension is cut down to the
            // owner's screen working area, so a height of 681 on a 650-pixel area becomes 650.
            if (Owner != null)
            {
                Rectangle workingArea = Screen.FromControl(Owner).WorkingArea;
                int height = Size.Height;
                int width = Size.Width;
                if (height > workingArea.Height)
                {
                    height = workingArea.Height;
                }
                if (width > workingArea.Width)
                {
                    width = workingArea.Width;
                }
                Size = new Size(width, height);
            }
        }

        /// <summary>
        /// Заполнение DataGrid'а регистрациями
        /// </summary>
        public string GetData(int page)
        {
            var list = RegisterInfoController.GetAllRegisteres(page, ROWS_COUNT_ON_PAGE);
            return JsonConvert.SerializeObject(list);
        }

        /// <summary>
        /// Заполнение DataGrid'а регистрациями с учётом фильтров
        /// </summary>
        public string GetDataWithFilters(int page, string procedureFilter, string appointmentFilter)
        {
            var list = RegisterInfoController.GetAllRegisteresByFilters(page, procedureFilter, appointmentFilter, ROWS_COUNT_ON_PAGE);
            return JsonConvert.SerializeObject(list);
        }

        /// <summary>
        /// Удаление регистрации по id
        /// </summary>
        /// <param name="registerIdStr"></param>
        public void DeleteRegistrationById(string registerIdStr)
        {
            // A string that does not parse leaves registerId as Guid.Empty, which is still passed
            // on to the delete.
            Guid.TryParse(registerIdStr, out Guid registerId);
            RegisterInfoController.DeleteFromDB(registerId);
        }

        /// <summary>
		///  Открыть входящую корреспонденцию и сохранить данные в БД (Таблица massivereg)
		/// </summary>
		/// <returns> Параметры регистрации - MassiveRegisterModel </returns>
		public string OpenIncomingCorrespondenceForm(string manProcIdStr, string mailIdStr)
        {
            if (!Guid.TryParse(manProcIdStr, out Guid manProcId))
            {
                throw new ArgumentException("Невалидный идентификатор процедуры");
            }
            Guid mailId;
            // A null mail id means new mail is to be created: the id becomes Guid.Empty and a
            // statistic event is sent first. A non-null id must parse or the method throws.
            if (mailIdStr != null)
            {
                if (!Guid.TryParse(mailIdStr, out mailId))
                {
                    throw new ArgumentException("Невалидный идентификатор входящего");
                }
            }
            else
            {
                mailId = Guid.Empty;
                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, manProcId,
                    DMStatisticSections.CreateMailInFromFormRegisterInfo);
            }

            // When no mail row comes back nothing is saved and the JSON text null is returned.
            var mailRow = m_bridge.OpenMailIn(manProcId, mailId, _userId, this);

            MassiveRegisterModel regModel = null;
            if (mailRow != null)
            {
                // New mail becomes a new register entry; existing mail reuses the Id of its stored
                // entry so the update targets that record.
                if (mailId == Guid.Empty)
                {
                    regModel = RegisterInfoController.ConvertMailInRowIntoMassiveRegister(mailRow, manProcId);
                    RegisterInfoController.AddToDB(regModel);
                }
                else
                {
                    var itemRegModel = MassiveRegisterBO.GetRegisterByItemId(mailRow.mail_id);
                    regModel = RegisterInfoController.ConvertMailInRowIntoMassiveRegister(mailRow, manProcId);
                    regModel.Id = itemRegModel.Id;
                    // If the appointment is unchanged nothing is written, and a null reference,
                    // not JSON text, is returned.
                    if (itemRegModel.Appointment.Equals(regModel.Appointment))
                    {
                        return null;
                    }
                    else
                    {
                        RegisterInfoController.UpdateInDB(regModel);
                    }
                }
            }
            return JsonConvert.SerializeObject(regModel);
        }

        private void FormRegisterInfo_Load(object sender, EventArgs e)
        {
            FormResize();
            WebBrowser.Navigate(PathHelper.GetPath(_path));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            BackColor = Color.White;
            ClientSize = new Size(911, 681);
            Font = new Font("Tahoma", 8.25F);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Location = new Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormRegisterInfo";
            Text = "Параметры регистрации";
            Load += new EventHandler(FormRegisterInfo_Load);
            ResumeLayout(false);
        }
    }
}
