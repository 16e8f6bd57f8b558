/*
 * Dialog that holds one publication record, and optionally the procedure list of a package, for a
 * local HTML page to edit. Its state lives in props, simpleMessages and isPackage:
 * SerializePublication and HasMultiple read them, and EditPublicationJson lets the user pick a
 * newspaper. ApplyJson replaces props from JSON and raises the saved handler, which may call
 * SetPublication to load the next record into the same open dialog and re-navigate the page.
 * PublicationSavedEventArgs carries the record, a flag and the procedure list to that handler.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using Dialogs;
using Newtonsoft.Json;

namespace App.Forms
{
    /// <summary>
    /// Окно ввода свойств публикации в средстве массовой информации.
    /// </summary>
    [ComVisible(true)]
    public class MassMediaPublicationForm : BrowserFormBase
    {
        private const string htmlFileName = "massMediaPublicationProps.index.html";
        #region FIELDS
        private readonly Guid objectId;

        /// <summary>
        /// Свойства публикации.
        /// </summary>
        private PublicationRecord props;

        /// <summary>
        /// Список процедур пакета.
        /// </summary>
        private List<ProcedureDetail> simpleMessages;

        /// <summary>
        /// Признак того, что идет работа с пакетом объявлений.
        /// </summary>
        private bool isPackage;

        /// <summary>
        /// Multicast delegate combined by AddSaved and RemoveSaved; while it is empty, ApplyJson
        /// raises nothing.
        /// </summary>
        private PublicationChangedHandler savedHandler;

        private IContainer components;
        #endregion
        #region ACCESSORS
        public void AddSaved(PublicationChangedHandler handler)
        {
            savedHandler += handler;
        }

        public void RemoveSaved(PublicationChangedHandler handler)
        {
            savedHandler -= handler;
        }

        /// <summary>
        /// Свойства публикации.
        /// </summary>
        public PublicationRecord HookContextMenu()
        {
            // The current record, replaced by ApplyJson, EditPublicationJson and SetPublication.
            return props;
        }

        public Guid GetPublicationId()
        {
            return objectId;
        }

        #endregion
        #region CONSTRUCTORS

        /// <summary>
        /// Конструктор формы.
        /// </summary>
        public MassMediaPublicationForm(PublicationRecord aBankruptProps, Guid aObjectId)
        {
            objectId = aObjectId;
            props = aBankruptProps;
            this.simpleMessages = null;
            this.isPackage = false;

            this.InitializeComponent();

            this.webBrowser.ScriptErrorsSuppressed = false;
        }


        /// <summary>
        /// Конструктор формы.
        /// </summary>
        public MassMediaPublicationForm(PublicationRecord aBankruptProps, Guid aObjectId, List<ProcedureDetail> aSimpleMessages)
        {
            objectId = aObjectId;
            props = aBankruptProps;
            this.simpleMessages = aSimpleMessages;
            // A package needs more than one procedure, so a list of one counts as a single
            // publication. The list must not be null.
            this.isPackage = aSimpleMessages.Count > 1;

            this.InitializeComponent();

            this.webBrowser.ScriptErrorsSuppressed = false;
        }
        #endregion

        #region METHODS

        public string SerializePublication()
        {
            return JsonConvert.SerializeObject(this.HookContextMenu());
        }

        public bool HasMultiple()
        {
            return this.isPackage;
        }

        /// <summary>
        /// The flag that reaches PublicationSavedEventArgs is isNewTags, not the form's isPackage,
        /// so GetIsSelected on the event returns what the caller passed here.
        /// </summary>
        public void ApplyJson(string json_string, bool isNewTags)
        {
            this.props = JsonConvert.DeserializeObject<PublicationRecord>(json_string);

            savedHandler?.Invoke(this, new PublicationSavedEventArgs(this.props, isNewTags, this.simpleMessages));
        }

        /// <summary>
        /// PublicationService.EditPublication returns the same record, changed when the user
        /// confirms a newspaper and unchanged on cancel, so on cancel props keeps its values.
        /// </summary>
        public string EditPublicationJson()
        {
            PublicationRecord props = PublicationService.EditPublication(this.HookContextMenu(), this);
            this.props = props;
            return JsonConvert.SerializeObject(this.props);
        }

        /// <summary>
        /// устанавливает реквизиты объявления
        /// </summary>
        public void SetPublication(PublicationRecord aProps, bool aIsPackage, List<ProcedureDetail> aSimpleMessages)
        {
            props = aProps;
            isPackage = aIsPackage;
            this.simpleMessages = aSimpleMessages;

            // Calling the Load handler navigates the page again, so it is rebuilt against the new
            // record and list.
            OnPaintForm(this, null);
        }
        #endregion
        #region EVENT HANDLERS

        /// <summary>
        /// Обработчик события загрузки формы.
        /// </summary>
        private void OnPaintForm(object sender, EventArgs e)
        {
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
            this.ClientSize = new Size(704, 361);
            this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Location = new Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.EWm();
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.EWN();
            this.Load += new EventHandler(this.OnPaintForm);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Signature of the saved callback; the sender is the form that raises it.
        /// </summary>
        public delegate void PublicationChangedHandler(object sender, PublicationSavedEventArgs e);
    }
}

namespace Dialogs
{
    /// <summary>
    /// Аргументы события, связанного с параметрами публикации.
    /// </summary>
    public class PublicationSavedEventArgs : EventArgs
    {
        /// <summary>
        /// Параметры публикации.
        /// </summary>
        private PublicationRecord props;

        /// <summary>
        /// Задает признак работы с пакетом сообщений.
        /// </summary>
        private bool isPackage;

        /// <summary>
        /// The procedures the form held when ApplyJson ran.
        /// </summary>
        public List<ProcedureDetail> Entries;

        /// <summary>
        /// Параметры публикации.
        /// </summary>
        public PublicationRecord GetPublication()
        {
            return props;
        }

        public void SetPublication(PublicationRecord value)
        {
            props = value;
        }

        /// <summary>
        /// Returns the constructor's isPackage argument, which the form fills from ApplyJson's
        /// isNewTags.
        /// </summary>
        public bool GetIsSelected()
        {
            return this.isPackage;
        }

        public void SetIsSelected(bool value)
        {
            this.isPackage = value;
        }

        /// <summary>
        /// Конструктор класса.
        /// </summary>
        public PublicationSavedEventArgs(PublicationRecord props, bool isPackage, List<ProcedureDetail> aSimpleMessages)
        {
            this.props = props;
            this.isPackage = isPackage;
            this.Entries = aSimpleMessages;
        }
    }
}
