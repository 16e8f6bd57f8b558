using System;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.VisualBasic.CompilerServices;

using OBVEVO.Domain.Efrsb;

using App.Resources;
using Dialogs2;

namespace App.Storage
{
    /// <summary>
    /// Предоставляет элементы управления и методы для настройки отображения соответствующей информации о НАУ.
    /// </summary>
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class EfrsbMessageSettingsDialog : Form
    {
        /// <summary>
        /// Load fires only when the form is shown, after both constructors have finished.
        /// LoadFromSettings therefore sees the settings passed by the caller.
        /// </summary>
        private EfrsbMessageSettingsDialog() : base()
        {
            // Инициализация формы.
            this.Load += OnFormLoad;
            // This default instance keeps Settings() non-null when the public constructor receives
            // null.
            this._settings = new EfrsbMessageSettingsInfo();
            // Инициализация компонентов.
            this.InitializeComponent();
        }

        /// <summary>
        /// Создает форму для настройки отображения соответствующей информации о НАУ.
        /// </summary>
        /// <param name="settings">Отображаемые данные.</param>
        public EfrsbMessageSettingsDialog(EfrsbMessageSettingsInfo settings) : this()
        {
            // A null argument keeps the default instance. Otherwise the caller's object is edited
            // in place, so the caller sees the saved flags.
            if (settings != null) {
                this._settings = settings;
            }
        }

        /// <summary>
        /// Обновляет описания для запроса контекстной справки.
        /// </summary>
        private void UpdateHelpImages()
        {
            try {
                PbHeaderHelp().Image = ImageResources.LoadIcon(StringTable.BhA());
                PbDateNextCourtHearingHelp().Image = ImageResources.LoadIcon(StringTable.BhA());
            }
            catch(Exception ex) {
                // A failed icon load is swallowed, so the dialog still opens, just without help
                // icons.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Устанавливает данные в элементы управления формы из модели данных.
        /// </summary>
        private void LoadFromSettings()
        {
            CbTelephoneAU().Checked = Settings().ShowTelephoneAU;
            CbFaxAU().Checked = Settings().ShowFaxAU;
            CbMobilePhoneAU().Checked = Settings().ShowMobilePhoneAU;
            CbEMailAU().Checked = Settings().ShowEMailAU;
            CbDateNextCourtHearing().Checked = Settings().ShowDateNextCourtHearing;
        }

        /// <summary>
        /// Устанавливает данные из элементов управления формы в модель данных.
        /// </summary>
        private void SaveToSettings()
        {
            // This must stay the exact mirror of LoadFromSettings, pairing each checkbox with the
            // same flag.
            Settings().ShowTelephoneAU = CbTelephoneAU().Checked;
            Settings().ShowFaxAU       = CbFaxAU().Checked;
            Settings().ShowMobilePhoneAU = CbMobilePhoneAU().Checked;
            Settings().ShowEMailAU = CbEMailAU().Checked;
            Settings().ShowDateNextCourtHearing = CbDateNextCourtHearing().Checked;
        }

        private void OnFormLoad(object sender, EventArgs e)
        {
            // Установить данные в элементы управления формы.
            this.LoadFromSettings();
            // Обновить описание для запроса контекстной справки.
            this.UpdateHelpImages();
        }

        private void BtnSave_Click(object sender, EventArgs e)
        {
            // The button's DialogResult is OK, so the form closes after this runs. Cancel writes
            // nothing back.
            this.SaveToSettings();
        }

        private void HelpPicture_MouseClick(object sender, MouseEventArgs e)
        {
            // Only a left click reopens the tip. Other buttons do nothing.
            if (e.Button == MouseButtons.Left) {
                var control = (Control)sender;
                if (control != null) {
                    // Only pictures that have tooltip text registered react. Both help pictures
                    // get theirs in InitializeComponent.
                    string text = this.TtHelp().GetToolTip(control);
                    if (!string.IsNullOrEmpty(text)) {
                        // Скрывает подсказку, предотвращая проблемы с отображением.
                        this.TtHelp().Hide(this);
                        // Явно отображает подсказку в необходимом месте.
                        checked {
                            // Checked arithmetic makes an overflow of the offset throw instead of
                            // wrapping. The tip appears 10 px right of and below the cursor and
                            // stays for 10000 ms, the same as AutoPopDelay.
                            this.TtHelp().Show(text, control, e.X + 10, e.Y + 10, 10000);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The hover tip uses the default position, unlike the click tip.
        /// </summary>
        private void HelpPicture_MouseHover(object sender, EventArgs e)
        {
            var control = (Control)sender;
            if (control != null) {
                string text = this.TtHelp().GetToolTip(control);
                if (!string.IsNullOrEmpty(text)) {
                    // Явно отображает подсказку в необходимом месте.
                    this.TtHelp().Show(text, control);
                }
            }
        }

        private void HelpPicture_MouseLeave(object sender, EventArgs e)
        {
            // Скрывает подсказку.
            this.TtHelp().Hide(this);
        }
    }
}
