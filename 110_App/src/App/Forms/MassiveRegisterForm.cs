/*
 * Dialog that loads a local HTML page for browsing and updating register entries through
 * RegisterService. Its public methods take and return strings: the paging and filtering methods
 * return a ProcedureRegisters page of ten entries as JSON, and ShowPage removes an entry by id.
 * ShowErrorMessage runs the document printer for a message, then adds a new register entry or
 * updates the existing one. On Load the form is clamped to the owner's screen and the page is
 * navigated.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Calendar2;
using App.Data4;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using CreditorRegistry;
using Dialogs;
using Newtonsoft.Json;

namespace App.Forms
{
    /// <summary>
    /// Форма регистрации пакетных сообщений.
    /// </summary>
    [ComVisible(true)]
    public class MassiveRegisterForm : BrowserFormBase
    {
        private const string htmlFileName = "massiveRegisterProps.index.html";
        /// <summary>
        /// Page size passed to both paging queries.
        /// </summary>
        private const int _LimitMessages = 10;
        #region FIELDS

        private readonly Guid caOwnerId;

        private IDocumentPrinter massProps;

        private IContainer components;

        #endregion
        #region CONSTRUCTORS

        /// <summary>
        /// Конструктор формы.
        /// </summary>
        public MassiveRegisterForm(IDocumentPrinter aProps, Guid aCaOwnerId)
        {
            this.InitializeComponent();
            InitializeDesign();
            this.massProps = aProps;
            this.webBrowser.ScriptErrorsSuppressed = false;
            this.caOwnerId = aCaOwnerId;
        }

        private void InitializeDesign()
        {
            var currentScreen = Screen.FromControl(this);

            // On short screens the form is shrunk to leave a margin: a 720-pixel working area
            // gives a height of 700.
            if (currentScreen.WorkingArea.Height <= 720)
            {
                Height = Screen.FromControl(this).WorkingArea.Height - 20;
            }
        }
        #endregion

        #region OPERATIONS
        /// <summary>
        /// Width and height are clamped separately to the owner's screen working area, so a form
        /// wider than an 800-pixel area becomes 800 wide. Without an owner nothing changes.
        /// </summary>
        private void NormalizeFormAppearance()
        {
            if (this.Owner != null)
            {
                var owner_screen = Screen.FromControl(this.Owner);
                var owner_screen_bounds = owner_screen.WorkingArea;
                var form_width = this.Size.Width;
                var form_height = this.Size.Height;

                if (form_height > owner_screen_bounds.Height)
                {
                    form_height = owner_screen_bounds.Height;
                }

                if (form_width > owner_screen_bounds.Width)
                {
                    form_width = owner_screen_bounds.Width;
                }

                this.Size = new Size(form_width, form_height);
            }
        }

        public string GetPageJson(int iPageNumber)
        {
            return (JsonConvert.SerializeObject(RegisterService.GetPage(iPageNumber, _LimitMessages)));
        }

        public string GetFilteredPageJson(int iPageNumber, string sNumber, string sName)
        {
            return (JsonConvert.SerializeObject(RegisterService.GetFilteredPage(iPageNumber, sNumber, sName, _LimitMessages)));
        }


        public void ShowPage(string id)
        {
            Guid _id;
            // An unparsable id leaves _id as Guid.Empty, and the delete is still issued with that
            // value.
            Guid.TryParse(id, out _id);
            RegisterService.DeleteRecordById(_id);
        }

        /// <summary>
        /// Returns a null reference when an existing entry's Appointment is unchanged, and the JSON
        /// text "null" when the printer returns no row. An invalid message id throws, and a null
        /// aOtherId means a new entry.
        /// </summary>
        public string ShowErrorMessage(string messageId, string aOtherId)
        {
            RegisterEntry _props = null;

            Guid _messageId;
            if (!Guid.TryParse(messageId, out _messageId))
            {
                throw new ArgumentException("Не корректный идентификатор сообщения!");
            }
            Guid _otherId;
            if(aOtherId != null)
            {
                if (!Guid.TryParse(aOtherId, out _otherId))
                {
                    throw new ArgumentException("Не корректный другой идентификатор сообщения!");
                }
            }
            else
            {
                _otherId = Guid.Empty;
                // Only for a new entry is the message passed to ControlPersonCache under
                // DocumentCode.Dd before printing.
                ControlPersonCache.A().ProcessById(DbConnectionManager.Connection, _messageId, DocumentCode.Dd, null);
            }

            IncomingMailDataSet.IncomingMailRow bo_loadedItem = this.massProps.Print(_messageId, _otherId, this.caOwnerId, this);
            if (bo_loadedItem != null)
            {
                if (_otherId == Guid.Empty)
                {
                    // The new entry is stored through RegisterService.DeleteRecord, which hands it
                    // to the repository's InsertProfile.
                    _props = RegisterService.BuildRecord(bo_loadedItem, _messageId);
                    RegisterService.DeleteRecord(_props);
                }
                else
                {
                    RegisterEntry other = RecordRepository.GetProfileById(bo_loadedItem.A);
                    _props = RegisterService.BuildRecord(bo_loadedItem, _messageId);
                    // Reusing the stored entry's Id makes UpdateRecord write to that row instead
                    // of under the fresh id from BuildRecord.
                    _props.Id = other.Id;
                    if (other.Appointment.Equals(_props.Appointment))
                    {
                        return null;
                    }
                    RegisterService.UpdateRecord(_props);
                }
            }

            return JsonConvert.SerializeObject(_props);
        }

        #endregion

        #region EVENT HANDLERS

        /// <summary>
        /// Обработчик события загрузки формы.
        /// </summary>
        private void OnPaintForm(object sender, EventArgs e)
        {
            this.NormalizeFormAppearance();
            this.webBrowser.Navigate(AppPaths.CombineWithBase(htmlFileName));
        }
        #endregion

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
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.ClientSize = new Size(911, 681);
            this.Font = new Font(StringTable.bs(), 8.25F);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Location = new Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.EWP();
            this.Text = StringTable.EWp();
            this.Load += new EventHandler(this.OnPaintForm);
            this.ResumeLayout(false);
        }
    }
}
