/*
 * A variant of the subject-import wizard. StepAssemblyGARTARO replaces the first-step option list
 * with a fixed set of five and uses an extended column-format step. That step's context menu
 * groups parsers into usual, address, name, passport, tax, bank and smart sections.
 * WizardFormGARTARO builds and homes the assembly in its constructor, sets
 * SubjectUtil.isFullAddressed, then runs base.Init. CreateImportWizard hands back that prebuilt
 * assembly.
 */
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Common;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.UI;
using GALRIRIX.Economic.Subjects.Smart;

namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// Сборка всех шагов
	/// </summary>
    public class StepAssemblyGARTARO : StepAssembly
	{
        /// <summary>
        /// This class's own settings field; the Settings override below uses it instead of the one
        /// in StepAssembly.
        /// </summary>
        private Settings m_Settings;

        #region overrides

        /// <summary>
        /// Настройки
        /// </summary>
        protected override SettingsBase Settings
        {
            get
            {
                // Built by CreateSettings on first read. StepAssembly.Create_Step_FileName reads
                // this property, so its NotShowOptUpdateContragents filter applies to this list
                // too.
                if (m_Settings == null)
                    m_Settings = CreateSettings();

                return m_Settings;
            }
            set
            {
                m_Settings = value as Settings;
            }
        }
        #endregion


		#region конструкторы
		/// <summary>
		/// Конструктор
		/// </summary>
		public StepAssemblyGARTARO()
        {
       }
		/// <summary>
		/// Конструктор
		/// </summary>
        /// <param name="import_settings">Основные настройки процесса импорта</param>
		public StepAssemblyGARTARO( ImportSettings import_settings ) : base( import_settings )
		{
		}
		#endregion
		
		/// <summary>
		/// Создание доп. настроек
		/// </summary>
		protected Settings CreateSettings()
		{
			// ListOptions is replaced wholesale with the five options below. The cast expects
			// settings.options to be an Options instance.
			Settings settings = new Settings();
			Options options = (Options)settings.options;
			
			//	создадим список опций
			settings.options.ListOptions = new Option[]{ options.OptDoNotCheckDuplicates,
														options.OptVerboseOutput,
														options.OptDoNotNoteImportSource,
														options.OptWriteAbsolutePathForFile,
														options.OptUpdateContragents};
			return settings;
		}
		#region overrides

		protected override Step_FormatForColumnsBase Create_Step_FormatForColumns()
		{
			return new Step_FormatForColumnsGARTARO();
		}
		#endregion
	}

    /// <summary>
    /// Шаг 3
    /// Назначения формата колонкам мы используем расширенную версию шага 3
    /// </summary>
    public class Step_FormatForColumnsGARTARO : Step_FormatForColumns
    {
        /// <summary>
        /// хранит информацию о наличии типа Address в колонке
        /// </summary>
        private bool HasTypeAddress = false;
        /// <summary>
        /// хранит информацию о наличии типа ФИО в колонке
        /// </summary>
        private bool HasTypeName = false;

        /// <summary>
        /// Обращение к общему далее ресурсу
        /// </summary>
        public override PredefinedBase PredefinedIns
        {
            // Predefined formats come from the shared Predefined.Instance.
            get { return Predefined.Instance; }
        }

        protected Settings Settings
        {
            // Reads the base m_Settings through "as", so it is null when those settings are not a
            // Settings.
            get { return m_Settings as Settings; }
        }

        /// <summary>
        /// метод вызова контекстного меню на колонке
        /// </summary>
        /// <param name="ctrl"> ссылка на вызывающий грид </param>
        /// <param name="icol"> колонка </param>
        /// <param name="pos"> позиция вызова </param>
        protected override void RunContextMenuForColumnNumber(Control ctrl, int icol, System.Drawing.Point pos)
        {
            // Selects the column in both the format grid and the preview grid, so the menu acts on
            // the column the user sees highlighted.
            ColumnFormatBase objForColumnSelector = (ColumnFormatBase)m_Settings.columns[icol];
            gridFormatSelectRow(icol);
            gridPreviewSelectColumn(icol);

            //	Создаем контекстное меню
            ContextMenu menu = new ContextMenu();

            // Disabled headers serve as captions inside the menu.
            MenuItem submenu = new MenuItem("Обычные форматы:");
            submenu.Enabled = false;
            
            menu.MenuItems.Add(submenu);

            foreach (ICellParser odata in Predefined.UsualParsers)
            {
                // NameToFormat parsers are left out of the usual list; name formats get their own
                // "ФИО" submenu.
                if (!(odata is NameToFormat))
                    menu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));
            }

            //	формат данных об адресе
            submenu = new MenuItem("Данные об адресе:");
            

            foreach (ICellParser odata in Predefined.AddressShortParsers)
                submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));

            MenuItem separator = new MenuItem("-");
            submenu.MenuItems.Add(separator);

            // HasTypeAddress takes NotContainsType as is. HasTypeName is true when any of the
            // three NotContainsName calls for "Имя", "Фамилия" or "Отчество" does not return true.
            HasTypeAddress = this.NotContainsType(objForColumnSelector.Parsers, "Address");
            HasTypeName = this.NotContainsName(objForColumnSelector.Parsers, "Имя") != true ||
                this.NotContainsName(objForColumnSelector.Parsers, "Фамилия") != true ||
                this.NotContainsName(objForColumnSelector.Parsers, "Отчество") != true;
            // AddressReal entries are left out of the address submenu.
            foreach (ICellParser odata in Predefined.DataFor)
                if (!(odata is AddressReal))
                    submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));

            menu.MenuItems.Add(submenu);

            //	формат данных о ФИО
            submenu = new MenuItem("ФИО:");

            foreach (ICellParser odata in Predefined.NamesParsers)
                submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));

            separator = new MenuItem("-");
            submenu.MenuItems.Add(separator);

            foreach (ICellParser odata in Predefined.NamesForParser)
                submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));

            menu.MenuItems.Add(submenu);
     
            //	Формат Паспортных данных
            submenu = new MenuItem("Паспортные данные:");

            foreach (ICellParser odata in Predefined.PassportDataParsers)
                submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));

            menu.MenuItems.Add(submenu);
            //	формат Реквизиты организации
            submenu = new MenuItem("Реквизиты организации:");
            foreach (ICellParser odata in Predefined.RussianTaxInfoShortParsers)
                submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));
            menu.MenuItems.Add(submenu);

            //	Банковские реквизиты
            submenu = new MenuItem("Банковские реквизиты:");
            foreach (ICellParser odata in Predefined.BankAccountParser)
                submenu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));
            menu.MenuItems.Add(submenu);

            submenu = new MenuItem("Умные правила распознавания:");
            submenu.Enabled = false;
            // BarBreak starts a new menu column, so the smart parsers appear beside the other
            // formats.
            submenu.BarBreak = true;
            menu.MenuItems.Add(submenu);
            
            
            foreach (ICellParser odata in Predefined.SmartParsers)
                menu.MenuItems.Add(CreateMenuItem(odata, objForColumnSelector.Parsers));


            // Moves the popup 30 pixels up from the requested position before showing it.
            pos.Y -= 30;
            menu.Show(ctrl, pos);
        }

        /// <summary>
        /// Editing a column's formats opens the same context menu through the overload that takes
        /// only the column index.
        /// </summary>
        protected override void EditFormatsForColumnNumber(int icol)
        {
            RunContextMenuForColumnNumber(icol);
        }
    }
	
    public class WizardFormGARTARO : WizardFormBase
    {
        private WizardBase StepAssemblyGARTAROAssembly = null;
        public WizardFormGARTARO(ImportSettings import_settings)
            : base(import_settings, false)
        {
            // The assembly is built and homed before base.Init, so CreateImportWizard can return a
            // ready assembly.
            StepAssemblyGARTARO asm = new StepAssemblyGARTARO(ImportSettings);
            asm.SetHome(ImportSettings);
            StepAssemblyGARTAROAssembly = asm;
            // Set through the SubjectUtil type, so it applies to every use of SubjectUtil in the
            // process, not only this form.
            SubjectUtil.isFullAddressed = true;
            base.Init();
        }


        //	Создать сборку шагов
        protected override WizardBase CreateImportWizard()
        {
            return StepAssemblyGARTAROAssembly;
        }
    }
}
