/*
 * A dialog that edits one DebtorHeir through a heir search web page shown in the inherited
 * MainWebBrowser. The page reads the heir and search settings as JSON, runs subdivision searches
 * by name, and opens the address editor via EditAddress, which round-trips a heir address through
 * the modal AddressDialog2. When the page sends the edited heir back, ApplyHeirJson replaces
 * _selectedHeir, sets DialogResult to OK and calls StartJobs. Esc in the form or the browser calls
 * StartJobs without touching the heir.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily.Heirs;
using OBVEVO.Domain.Search;
using Addresses;
using App.Contracts;
using App.Dialogs2;
using App.Resources;
using App.Views;
using Bankruptcy.Core;

namespace App.Heirs
{
    /// <summary>
    /// Makes the class's public members visible to COM.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class HeirAddressDialog : BrowserFormBase, IClientRegistry, IConfigReader
    {
        #region Fields

        /// <summary>
        /// Выбранный наследник
        /// </summary>
        private DebtorHeir _selectedHeir;

        /// <summary>
        /// Адрессер.
        /// </summary>
        private SubdivisionSearch _adresser;

        private IContainer components;

        /// <summary>
        /// Настройки для поиска.
        /// </summary>
        private SearchSettings _searchSettings = new SearchSettings();

        #endregion // Fields

        #region Properties

        /// <summary>
        /// Возвращает выбранного наследника.
        /// </summary>
        public new DebtorHeir HookContextMenu()
        {
            // Declared with new, so it hides the base member of the same name and returns the heir
            // currently held by the dialog.
            return _selectedHeir;
        }

        /// <summary>
        /// Возвращает настройки для поиска.
        /// </summary>
        public SearchSettings GetSettings()
        {
            // Unless SetSettings is called, this is an empty SearchSettings created with the
            // field.
            return _searchSettings;
        }

        /// <summary>
        /// Задает настройки для поиска.
        /// </summary>
        public void SetSettings(SearchSettings value)
        {
            _searchSettings = value;
        }

        #endregion // Properties

        #region Methods

        public HeirAddressDialog(DebtorHeir selectedHeir)
        {
            // A null heir is rejected before any control is created.
            if (selectedHeir == null)
            {
                throw new ArgumentNullException(StringTable.SelectedHeirParameter());
            }

            InitializeComponent();
            _selectedHeir = selectedHeir;
        }

        public string EditAddress(string address)
        {
            // Maps the page's heir address onto the editor's Address: Region becomes Subject and
            // AAddress becomes Street. A region code of 77 becomes "77", and null becomes an empty
            // string.
            HeirAddress gettedAddress = JsonConvert.DeserializeObject<HeirAddress>(address);

            Address addressPrepared = new Address
            {
                PostIndex = gettedAddress.PostIndex,
                Subject = gettedAddress.Region,
                City = gettedAddress.City,
                Street = gettedAddress.AAddress,
                RegionCode = gettedAddress.RegionCode == null ? string.Empty : gettedAddress.RegionCode + string.Empty,
            };

            AddressDialog2 addressForm = new AddressDialog2(addressPrepared, null);

            // On cancel the address is returned re-serialized with its original values.
            if (addressForm.ShowDialog(this) == DialogResult.OK)
            {
                gettedAddress.PostIndex = addressForm.HookContextMenu().PostIndex;
                gettedAddress.Region = addressForm.HookContextMenu().Subject;
                gettedAddress.City = addressForm.HookContextMenu().City;
                gettedAddress.AAddress = addressForm.HookContextMenu().Street;
                int regionCode = 0;
                // A code that does not parse as an integer, including an empty one, is stored as
                // null.
                if (int.TryParse(addressForm.HookContextMenu().RegionCode, out regionCode))
                {
                    gettedAddress.RegionCode = regionCode;
                }
                else
                {
                    gettedAddress.RegionCode = null;
                }
            }

            return JsonConvert.SerializeObject(gettedAddress);
        }

        public string SerializeHeir()
        {
            string json = JsonConvert.SerializeObject(HookContextMenu());
            // Returns the heir currently held, which after ApplyHeirJson is the page's version.
            return JsonConvert.SerializeObject(HookContextMenu());
        }

        public void ApplyHeirJson(string heir)
        {
            // Replaces the heir object entirely with the page's JSON; the constructor's instance
            // is no longer referenced.
            _selectedHeir = JsonConvert.DeserializeObject<DebtorHeir>(heir);
            DialogResult = DialogResult.OK;
            StartJobs();
        }

        public string ReadConfig(string lastName, string firstName = null)
        {
            // Created on the first search with the token current at that moment; a later
            // SetSettings does not change the token of this instance.
            if (_adresser == null)
            {
                _adresser = new SubdivisionSearch(GetSettings().Token);
            }

            return JsonConvert.SerializeObject(_adresser.Search(lastName, firstName));
        }

        public string SerializeSearchSettings()
        {
            // The page reads the same settings object that ReadConfig takes its token from.
            return JsonConvert.SerializeObject(GetSettings());
        }

        private void SearchForm_KeyDown(object sender, KeyEventArgs e)
        {
            // Esc goes straight to StartJobs, leaving DialogResult and the heir unchanged.
            if (e.KeyCode == Keys.Escape)
            {
                StartJobs();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion // Methods

        #region Event handlers

        /// <summary>
        /// Выполняет действия при загрузке формы
        /// </summary>
        /// <param name="sender">Ссылка на источник сообщения</param>
        /// <param name="e">Аргументы сообщения</param>
        private void SearchForm_Load(object sender, EventArgs e)
        {
            // Script errors on the page are shown rather than hidden.
            MainWebBrowser.ScriptErrorsSuppressed = false;

            MainWebBrowser.Navigate(AppPaths.CombineWithBase(StringTable.HeirSearchPage()));
            // The browser handler is attached on Load, and Esc later detaches it again.
            MainWebBrowser.PreviewKeyDown += new PreviewKeyDownEventHandler(SearchForm_PreviewKeyDown);
            base.HookContextMenu();
        }

        /// <summary>
        /// Обработчик события PreviewKeyDown
        /// </summary>
        /// <param name="sender">Ссылка на источник сообщения</param>
        /// <param name="e">Аргументы сообщения</param>
        private void SearchForm_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // Removing with a new delegate instance works because delegates compare equal by
                // target and method.
                MainWebBrowser.PreviewKeyDown -= new PreviewKeyDownEventHandler(SearchForm_PreviewKeyDown);
                StartJobs();
            }
        }

        #endregion // Event handlers

        /// <summary>
        /// Sets only the form's own properties and its Load and KeyDown handlers; the browser
        /// control is not created here.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            //SearchForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(714, 401);
            this.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SearchForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Поиск";
            this.Load += new System.EventHandler(this.SearchForm_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.SearchForm_KeyDown);
            this.ResumeLayout(false);
        }
    }
}
