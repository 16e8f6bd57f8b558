/*
 * A wizard step that lets the user choose an import source type, a source file and a set of saved
 * import settings, then hands the result back through SaveSettings. Saved settings are files
 * ending in ".import.settings.xml" in PathToSettings: FillRecentSettings loads them into items and
 * sorts them newest first, and FillRecentSettingsListbox shows them with tab padding so the middle
 * parts of the titles line up. Choosing a source type, typing a path, picking a list entry or
 * loading a settings file each leads to LoadSettings, which pushes one SettingsBase into the path
 * box, the option check boxes and the combo box. SelectedStoredSettings and its file name are the
 * state shared between list selection and SaveSettings, which takes them and clears them. The
 * option check boxes are built once from m_settings.options, and each one keeps its Option in Tag
 * so the two can be matched both ways.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using System.IO;

using log4net;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Summary description for Step_FileName.
    /// </summary>
    public partial class Step_FileName : System.Windows.Forms.UserControl
    {
        private static readonly ILog _logger = LogManager.GetLogger(typeof(Step_FileName));

        #region список настроек импорта
        /// <summary>
        /// When non-empty, FillRecentSettingsListbox selects the stored entries whose file_name
        /// equals this path; if none matches, it copies the path into the file box instead.
        /// </summary>
        public static string SourceFile = string.Empty;

        /// <summary>
        /// Pairs a loaded SettingsBase with the settings file it came from, and formats the
        /// settings' title for the stored-settings list box.
        /// </summary>
        public class RecentSettingsListboxItem
        {
            #region поля
            /// <summary>
            /// полный путь к файлу сохранённых настроек
            /// </summary>
            internal string FileName;

            /// <summary>
            /// сохранённые настройки
            /// </summary>
            internal SettingsBase Settings;

            /// <summary>
            /// Suffix shared by every settings file name: it is the search pattern in
            /// FillRecentSettings, the open-dialog filter, and the tail of names made by
            /// CreateNewSettingsFileName.
            /// </summary>
            public const string UnfinishedFileName = ".import.settings.xml";

            /// <summary>
            /// для сортировки списка
            /// </summary>
            internal DateTime _LastUsed = DateTime.Now;

            /// <summary>
            /// для красивого вывода списка выбора источников (число табуляций перед и после средней части заголовка)
            /// </summary>
            internal int LeftMargin = 1;
            /// <summary>
            /// Both margins are tab counts inserted around the middle part of the title;
            /// RecentSettingsListboxItemFormatter.CreateSpaces recomputes them for a whole list.
            /// </summary>
            internal int RightMargin = 1;

            #endregion

            /// <summary>
            /// The sort key keeps its default of the construction time.
            /// </summary>
            public RecentSettingsListboxItem(SettingsBase s, string p)
            {
                Settings = s;
                FileName = p;
            }

            /// <summary>
            /// может присутствовать готовое поле по ктр сортировать: LastUsed
            /// </summary>
            /// <param name="s"></param>
            /// <param name="p"></param>
            /// <param name="lastUsed"></param>
            public RecentSettingsListboxItem(SettingsBase s, string p, DateTime lastUsed)
            {
                Settings = s;
                FileName = p;
                _LastUsed = lastUsed;
            }

            /// <summary>
            /// Rebuilds the title by replacing its first two tabs with LeftMargin and RightMargin
            /// tabs; for example, "A\tB\tC" with LeftMargin 2 and RightMargin 1 becomes
            /// "A\t\tB\tC".
            /// </summary>
            public override string ToString()
            {
                string title = Settings.TitleForRecentUsedList;

                int posSeparator = title.IndexOf('\t');
                // With no tab, posSeparator is -1 and this search starts at 0, so it also returns
                // -1 and the title comes back unchanged.
                int posSeparator2 = title.IndexOf('\t', posSeparator + 1);

                // A title with fewer than two tabs is returned as it is, and its margins have no
                // effect.
                if (posSeparator2 == -1) // для старых файлов, до введения форматирования списка настроек
                    return title;
                else
                {
                    //вставить в начало и конец табуляцию так, чтобы расстояния до тире были равными
                    StringBuilder res = new StringBuilder(title.Substring(0, posSeparator));

                    for (int i = 0; i < LeftMargin; i++)
                        res.Append("\t");

                    res.Append(title.Substring(posSeparator + 1, posSeparator2 - posSeparator - 1));

                    for (int i = 0; i < RightMargin; i++)
                        res.Append("\t");

                    res.Append(title.Substring(posSeparator2 + 1));

                    return res.ToString();
                }
            }
        }

        /// <summary>
        /// для сортировки списка
        /// </summary>
        private class RecentSettingsListboxItemComparer : IComparer
        {
            public int Compare(object x, object y)
            {
                RecentSettingsListboxItem rsliX = (RecentSettingsListboxItem)x;
                RecentSettingsListboxItem rsliY = (RecentSettingsListboxItem)y;

                // Subtracting X from Y sorts newest first: an item used later than another gets a
                // negative result and comes earlier. Math.Sign turns the long difference into -1,
                // 0 or 1.
                return Math.Sign(rsliY._LastUsed.Ticks - rsliX._LastUsed.Ticks);
            }
        }

        /// <summary>
        /// исключительно для вставки табуляции чтоб дата добавок стояли ровно друг под другом
        /// </summary>
        private class RecentSettingsListboxItemFormatter
        {
            /// <summary>
            /// CreateSpaces stores these for GetMargins, so GetMargins only works after a
            /// CreateSpaces call has set them.
            /// </summary>
            private static Graphics graphics;
            private static Font font;

            /// <summary>
            /// Gives every item the left and right tab counts that line up the starts of its middle
            /// and last parts with the longest prefix and middle in the list. For example, if
            /// prefixes span 2 and 3 tab widths, the widest is 3: the first item gets LeftMargin 2
            /// and the second gets LeftMargin 1.
            /// </summary>
            public static void CreateSpaces(Graphics graphics, Font font, IList items)
            {
                RecentSettingsListboxItemFormatter.graphics = graphics;
                RecentSettingsListboxItemFormatter.font = font;

                int maxx, maxy;

                // Starting at 1 means a list made only of items without two tabs still ends up
                // with margins of 1.
                maxx = maxy = 1;

                //обнуление
                foreach (RecentSettingsListboxItem rsli in items)
                {
                    // GetMargins measures ToString output, which already contains the margins;
                    // resetting them to single tabs first makes the first two tabs mark exactly
                    // the prefix and the middle part.
                    rsli.LeftMargin = 1;
                    rsli.RightMargin = 1;
                }

                //расчёт
                foreach (RecentSettingsListboxItem rsli in items)
                {
                    int x, y;

                    GetMargins(rsli, out x, out y);

                    if (x > maxx)
                        maxx = x;

                    if (y > maxy)
                        maxy = y;
                }

                //установка
                foreach (RecentSettingsListboxItem rsli in items)
                {
                    int x, y;
                    GetMargins(rsli, out x, out y);

                    // Each item's own measurement is taken before its own margins change here, so
                    // it still sees single tabs.
                    rsli.LeftMargin = maxx - x + 1;
                    rsli.RightMargin = maxy - y + 1;
                }
            }

            /// <summary>
            /// Measures how many tab widths the prefix and the middle part take, rounded up; a
            /// title without two tabs counts as 1 and 1.
            /// </summary>
            private static void GetMargins(RecentSettingsListboxItem rsli, out int x, out int y)
            {
                string span = rsli.ToString();

                int tab1 = span.IndexOf('\t');
                int tab2 = span.IndexOf('\t', tab1 + 1);

                if (tab1 == -1 || tab2 == -1)
                {
                    x = 1;
                    y = 1;
                    return;
                }

                string pref = span.Substring(0, tab1);
                string post = span.Substring(tab1 + 1, tab2 - tab1 - 1);

                StringFormat strfmt = new StringFormat();
                CharacterRange[] range = new CharacterRange[] { new CharacterRange(0, pref.Length) };
                strfmt.SetMeasurableCharacterRanges(range);

                // The layout rectangle is the string's own measured size, so the single measured
                // range covers the whole prefix.
                RectangleF rect_pref = new RectangleF(new PointF(0, 0), graphics.MeasureString(pref, font));
                Region[] regions = graphics.MeasureCharacterRanges(pref, font, rect_pref, strfmt);

                float sindent = regions[0].GetBounds(graphics).Width;

                range[0] = new CharacterRange(0, post.Length);
                strfmt.SetMeasurableCharacterRanges(range);

                RectangleF rect_post = new RectangleF(new PointF(0, 0), graphics.MeasureString(post, font));
                regions = graphics.MeasureCharacterRanges(post, font, rect_post, strfmt);

                float eindent = regions[0].GetBounds(graphics).Width;

                // One tab's width is rounded up to whole pixels. With a tab of 28 and a prefix of
                // 60 pixels, x is ceil(60/28) = 3.
                float tabsize = (int)Math.Ceiling(graphics.MeasureString("\t", font).Width);

                x = (int)Math.Ceiling(sindent / tabsize);
                y = (int)Math.Ceiling(eindent / tabsize);
            }
        }
        #endregion

        #region поля
        /// <summary>
        /// The settings object this step was built for: it supplies the source types, the option
        /// list and the concrete type used to load settings files.
        /// </summary>
        public SettingsBase m_settings = null;

        private System.ComponentModel.Container components = null;

        /// <summary>
        /// The stored settings picked in the list or loaded from a file, with the settings file
        /// they belong to; SaveSettings hands both out and resets them.
        /// </summary>
        SettingsBase SelectedStoredSettings = null;
        string SettingsFileNameOfSelectedStoredSettings = "";
        /// <summary>
        /// Starts as the executable's folder; DataLoad replaces it before the list is refilled.
        /// </summary>
        string PathToSettings = Path.GetDirectoryName(Application.ExecutablePath);

        /// <summary>
        /// LoadSettings sets the login from the loaded settings and always clears the password.
        /// </summary>
        string LoginName = "";
        string Password = "";

        /// <summary>
        /// RecentSettingsListboxItem objects in sorted order; FillRecentSettingsListbox copies them
        /// into the list box, and RefreshRecentSettingsList searches them.
        /// </summary>
        ArrayList items = new ArrayList();
        #endregion

        /// <summary>
        /// Resolves through whatever control is pnl's parent at the moment, so it is null unless
        /// that control implements IStepAssembly.
        /// </summary>
        protected IStepAssembly StepAssembly { get { return pnl.Parent as IStepAssembly; } }

        /// <summary>
        /// When settings is null, the combo box, the stored-settings list and the option check
        /// boxes all stay empty.
        /// </summary>
        public Step_FileName(SettingsBase settings)
        {
            InitializeComponent();
            m_settings = settings;
            if (m_settings != null)
            {
                // The combo box is filled before the stored settings are listed, because list
                // selection and LoadSettings read and set the selected source type.
                this.cboxSourceType_Initialize();
                this.FillRecentSettings();
                this.CreateCheckBoxes(gboxSettings, m_settings.options);
            }
        }

        /// <summary>
        /// Puts the step at its start once the wizard holds its import settings: the first source
        /// type is selected and the settings' help link is shown.
        /// </summary>
        public void FirstPosition()
        {
            // Selecting index 0 from code does not raise SelectionChangeCommitted, so the file
            // dialog that ResetSelectedSourceType would open does not appear here.
            if (cboxSourceType.Items.Count > 0)
                cboxSourceType.SelectedIndex = 0;
            RunGetHelpLink();
        }

        /// <summary>
        /// Shows the help link with the import settings' text when that text is present; it never
        /// hides the link again.
        /// </summary>
        internal void RunGetHelpLink()
        {
            if (StepAssembly != null && StepAssembly.ImportSettings != null)
            {
                if (!string.IsNullOrEmpty(StepAssembly.ImportSettings.TextLinkHelp))
                {
                    linkHelp.Visible = true;
                    linkHelp.Text = StepAssembly.ImportSettings.TextLinkHelp;
                }
            }
        }

        /// <summary>
        /// Adds every possible source type in order and leaves the first one selected.
        /// </summary>
        private void cboxSourceType_Initialize()
        {
            cboxSourceType.Items.Clear();
            foreach (TypeSpecification te in m_settings.Possibilities)
            {
                cboxSourceType.Items.Add(te);
                if (cboxSourceType.SelectedItem == null)
                    cboxSourceType.SelectedItem = te;
            }
        }

       

        #region Clean Up Any Resources Being Used
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region код
        /// <summary>
        /// Диалог выбора файла который будем импортить 
        /// </summary>
        public void BrowseFileName()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                StringBuilder sbf = new StringBuilder();

                // The built filters come first, and "Все файлы|*.*" is added after them, so its
                // index is one past the last built filter.
                int iFilterIndexExtension = BuildDialogFilter(sbf);

                sbf.Append("Все файлы|*.*");

                dlg.Filter = sbf.ToString();
                dlg.FilterIndex = iFilterIndexExtension;

                // The dialog opens in the folder of the path already typed, if there is one.
                dlg.InitialDirectory = string.IsNullOrEmpty(txtFilePath.Text) ? string.Empty : Path.GetDirectoryName(txtFilePath.Text);
                dlg.Title = "Открыть файл";
                dlg.RestoreDirectory = true;
                dlg.Multiselect = false;

                if (dlg.ShowDialog() == DialogResult.OK)
                    txtFilePath.Text = dlg.FileName;
            }
        }

        /// <summary>
        /// Строит фильтр диалога выбора файла по доступным файловым типам источников
        /// </summary>
        /// <param name="sbf">POut. Строка для диалога фильра</param>
        /// <returns>Индекс фильтра для текущего расширения</returns>
        private int BuildDialogFilter(StringBuilder sbf)
        {
            // 0 is returned when no file type matches the current extension.
            int iFilterIndexExtension = 0;
            int iFilterIndex = 1;  //индексы фильтров начинаются с 1

            string strExtension;
            // An empty path takes the extension of the selected source type, which must then be a
            // FileTypeSpecification; otherwise the extension comes from the typed path, without
            // its dot and in upper case.
            if (txtFilePath.Text == "")
            {
                strExtension = ((FileTypeSpecification)SelectedTypeSpecification).Extension;
            }
            else
            {
                string extensionFromDialog = Path.GetExtension(txtFilePath.Text);
                if (extensionFromDialog == null || extensionFromDialog == string.Empty)
                {
                    strExtension = string.Empty;
                }
                else
                    strExtension = extensionFromDialog.Substring(1).ToUpper();
            }

            foreach (TypeSpecification ts in m_settings.Possibilities)
            {
                if (ts is FileTypeSpecification)
                {
                    FileTypeSpecification fts = (FileTypeSpecification)ts;
                    // A pair of description and extension that is already in the filter is
                    // skipped, so it neither gets a second entry nor takes up an index.
                    if (sbf.ToString().IndexOf(string.Format("{0}|*.{1}|", fts.DialogString, fts.Extension.ToLower())) == -1)
                    {
                        sbf.AppendFormat("{0}|*.{1}|", fts.DialogString, fts.Extension.ToLower());
                        // The comparison is exact and case-sensitive against fts.Extension. For
                        // example, with "D1|*.csv|D2|*.xls|" built and a path ending ".xls",
                        // strExtension is "XLS" and the result is 2 when that type's Extension is
                        // "XLS".
                        if (strExtension == fts.Extension)
                            iFilterIndexExtension = iFilterIndex; //текущая закладка
                        iFilterIndex++;
                    }
                }
            }
            return iFilterIndexExtension;
        }


        #endregion

        #region события
        private void Step_FileName_Enter(object sender, System.EventArgs e)
        {
            // The file dialog opens every time the step receives focus with a file source type.
            if (SelectedTypeSpecification is FileTypeSpecification)
                BrowseFileName();
        }

        private void btnChooseFile_Click(object sender, System.EventArgs e)
        {
            if (SelectedTypeSpecification is FileTypeSpecification)
            {
                this.BrowseFileName();
            }
        }

       

        /// <summary>
        /// Only shows the file panel for a file source type; it never hides it.
        /// </summary>
        private void EnableForChangeFileType()
        {
            if (SelectedTypeSpecification is FileTypeSpecification)
            {
                pnlFile.Visible = true;
            }
        }

        /// <summary>
        /// Runs when the user commits a new source type: it clears the path and the stored file
        /// name, asks for a file when the type is a file type, and hides the file panel for other
        /// types except app1CTypeSpecification, whose panel visibility stays as it was.
        /// </summary>
        private void ResetSelectedSourceType()
        {
            // Clearing the box raises TextChanged, which refreshes the list selection against an
            // empty path.
            txtFilePath.Clear();

            SettingsFileNameOfSelectedStoredSettings = "";

            if (SelectedTypeSpecification is FileTypeSpecification)
            {
                pnlFile.Visible = true;
                BrowseFileName();
            }
            else if (!(SelectedTypeSpecification is app1CTypeSpecification)) //for not-File source types hide file name textbox
            {
                pnlFile.Visible = false;
            }
            // Selects the stored entry that matches the new path and type, if there is one, and
            // loads its settings.
            RefreshRecentSettingsList(txtFilePath.Text, SelectedSourceType);
        }

        private void cboxSourceType_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            this.ResetSelectedSourceType();
        }

        /// <summary>
        /// Strips characters forbidden in file names while keeping backslash and colon, so full
        /// paths survive. Setting Text again re-raises this event only when characters were
        /// removed, and the second pass finds nothing more to strip.
        /// </summary>
        private void txtFilePath_TextChanged(object sender, System.EventArgs e)
        {
            // вырезать запрещенные символы в имени файла
            StringBuilder sb = new StringBuilder();
            IList<char> wrongSymbols = new List<char>();

            wrongSymbols.Add('/');
            wrongSymbols.Add('?');
            wrongSymbols.Add('*');
            wrongSymbols.Add('"');
            wrongSymbols.Add('>');
            wrongSymbols.Add('<');
            wrongSymbols.Add('|');

            string text = txtFilePath.Text;
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (wrongSymbols.Contains(c))
                {
                    continue;
                }
                else
                    sb.Append(c);
            }

            txtFilePath.Text = sb.ToString();


            // указать правильный тип источника
            string sourceExtension = !Path.HasExtension(txtFilePath.Text)
                ? ""
                : Path.GetExtension(txtFilePath.Text).Substring(1).ToUpper();

            foreach (TypeSpecification ts in m_settings.Possibilities)
            {
                if (ts is FileTypeSpecification)
                {
                    FileTypeSpecification fts = (FileTypeSpecification)ts;
                    // Switches the source type to the one whose extension matches the typed file,
                    // only when it differs from the current one or the current one is not a file type.
                    if (sourceExtension == fts.Extension &&
                        (!(cboxSourceType.SelectedItem is FileTypeSpecification) ||
                        ((FileTypeSpecification)cboxSourceType.SelectedItem).Extension != fts.Extension))
                    {
                        // Setting SelectedItem from code does not raise SelectionChangeCommitted,
                        // so ResetSelectedSourceType does not run and the typed path is kept.
                        cboxSourceType.SelectedItem = fts;
                        break;
                    }
                }
            }
            // Picks the stored settings recorded for this exact path and the now selected type.
            this.RefreshRecentSettingsList(txtFilePath.Text, SelectedSourceType);
        }

        /// <summary>
        /// Keeps the two note-writing options from both being turned on: checking either one
        /// disables the other, matched through the check box Name, which CreateCheckBox sets to the
        /// option name.
        /// </summary>
        private void checkBox_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox ch = (CheckBox)sender;

            if (ch.Name == "Не записывать в примечания информацию об источнике импорта")
            {
                // The loop casts every control in the group box to CheckBox; CreateCheckBoxes
                // fills the box with check boxes only.
                foreach (CheckBox chFile in gboxSettings.Controls)
                {
                    if (chFile.Name == "Записывать в примечания полный путь к файлу")
                    {
                        chFile.Enabled = !ch.Checked;
                        // The clicked box stays enabled unless the other box is checked.
                        ch.Enabled = !chFile.Checked;
                    }
                }
            }
            else if (ch.Name == "Записывать в примечания полный путь к файлу")
            {
                foreach (CheckBox chFile in gboxSettings.Controls)
                {
                    if (chFile.Name == "Не записывать в примечания информацию об источнике импорта")
                    {
                        chFile.Enabled = !ch.Checked;
                        ch.Enabled = !chFile.Checked;
                    }
                }
            }

        }

        /// <summary>
        /// обновление списка выбора сохранённых настроек 
        /// сортировка списка, выбор текущих настроек в списке
        /// сохраняет примененные настройки для текущего пути.
        /// соединяет файл импорта с сохраненными для него настройками.
        /// </summary>
        /// <param name="sourceFileName">путь к загруженному файлу настроек</param>
        private void SwitchToFileNameAndSettingName(string sourceFileName)
        {
            // If the list already has an entry for the same source file and type, that entry takes
            // the loaded settings and is reselected, and no new settings file is written.
            foreach (RecentSettingsListboxItem rsli in items)
                if (rsli.Settings.file_name == SelectedStoredSettings.file_name &&
                    rsli.Settings.type == SelectedStoredSettings.type)
                {
                    //редактируются в файле последние настройки
                    rsli.Settings = this.SelectedStoredSettings;
                    RefreshRecentSettingsList(rsli.Settings.file_name, rsli.Settings.type);
                    LoadSettings(SelectedStoredSettings);
                    return;
                }

            // Otherwise the loaded file is copied into PathToSettings under a fresh name, so later
            // saves go to the copy and not to the file the user opened.
            SettingsFileNameOfSelectedStoredSettings = CreateNewSettingsFileName();
            File.Copy(sourceFileName, SettingsFileNameOfSelectedStoredSettings, true);

            RecentSettingsListboxItem rsl = new RecentSettingsListboxItem(SelectedStoredSettings,
                SettingsFileNameOfSelectedStoredSettings, new FileInfo(SettingsFileNameOfSelectedStoredSettings).LastAccessTimeUtc);
            items.Add(rsl);

            // Sorting keeps the newest-first order that FillRecentSettings sets up.
            items.Sort(new RecentSettingsListboxItemComparer());

            FillRecentSettingsListbox();

            //устанавливает выбор в списке на текущий элемент
            RefreshRecentSettingsList(rsl.Settings.file_name, rsl.Settings.type);
        }

        /// <summary>
        /// устанавливает выбор в списке на текущий элемент
        /// </summary>
        /// <param name="file_name"></param>
        /// <param name="type"></param>
        private void RefreshRecentSettingsList(string file_name, SourceType type)
        {
            // Selects the first listed entry whose source type and file name both match, and loads
            // its settings; when none matches, the selection and state stay as they are.
            foreach (RecentSettingsListboxItem rsli in items)
            {
                if (rsli.Settings.type == type && rsli.Settings.file_name == file_name &&
                    lboxStoredSettings.Items.Contains(rsli))
                {
                    // Setting SelectedItem raises SelectedIndexChanged, which already sets
                    // SelectedStoredSettings and loads the settings once before the explicit load
                    // below.
                    lboxStoredSettings.SelectedItem = rsli;
                    SettingsFileNameOfSelectedStoredSettings = rsli.FileName;
                    LoadSettings(rsli.Settings);
                    break;
                }
            }
        }



        private void lnkLoadSettings_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                // The filter shows only files ending with the shared settings suffix, plus all
                // files.
                dlg.Filter = string.Format("Настройки импорта контрагентов|*{0}|Все файлы|*.*", RecentSettingsListboxItem.UnfinishedFileName);
                dlg.InitialDirectory = this.PathToSettings;
                dlg.Title = "Открыть файл c настройками импорта контрагентов";
                dlg.RestoreDirectory = true;
                dlg.Multiselect = false;

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    string SettingsFileName = dlg.FileName;

                    try
                    {
                        // The file is read as the concrete settings type of m_settings; on failure
                        // the error is logged and shown, and nothing in the step changes.
                        SelectedStoredSettings = SettingsBase.Load(SettingsFileName, m_settings.GetType());
                    }
                    catch (Exception ex)
                    {
                        string message = string.Format("Не могу прочитать файл с настройками импорта контрагентов\r\n{0}", SettingsFileName);
                        _logger.Error(message, ex);
                        OBVEVO.Common.Alert.Error(this, message, ex);
                        return;
                    }

                    // A path already typed takes the place of the path stored in the file, and the
                    // stored columns are dropped.
                    if (txtFilePath.Text.Length != 0) SelectedStoredSettings.file_name = txtFilePath.Text;
                    SelectedStoredSettings.columns = new System.Collections.ArrayList();

                    LoadSettings(SelectedStoredSettings);

                    SwitchToFileNameAndSettingName(SettingsFileName);
                }
            }
        }

        private void pnl_Resize(object sender, System.EventArgs e)
        {
            // Stretches the list box down to the top of the load-settings link: with the link top
            // at 401 and the list top at 328, the height becomes 73.
            lboxStoredSettings.Size = new Size(lboxStoredSettings.Width, lnkLoadSettings.Top - lboxStoredSettings.Top);
        }

        /// <summary>
        /// Clears the stored selection first, so an empty selection or an entry without settings
        /// leaves nothing to hand to SaveSettings.
        /// </summary>
        private void lboxStoredSettings_SelectedIndexChanged(object sender, EventArgs e)
        {
            RecentSettingsListboxItem rsli = lboxStoredSettings.SelectedItem as RecentSettingsListboxItem;

            SelectedStoredSettings = null;
            SettingsFileNameOfSelectedStoredSettings = "";

            if (rsli != null && rsli.Settings != null)
            {
                SelectedStoredSettings = rsli.Settings;
                SettingsFileNameOfSelectedStoredSettings = rsli.FileName;
                this.LoadSettings(SelectedStoredSettings);
                
            }
        }


        /// <summary>
        /// Загружает выбранные сохранённые настройки и переходит к следующему шагу мастера
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lboxStoredSettings_DoubleClick(object sender, System.EventArgs e)
        {
            // The handler ignores its arguments, so passing nulls only reloads the selected entry.
            this.lboxStoredSettings_SelectedIndexChanged(null, null);

            ListBox lb = (ListBox)sender;
            // Expects the list box's panel to be hosted directly by a WizardBase; with any other
            // parent this cast throws.
            OBVEVO.Common.CS.UI.Dialogs.WizardBase wb = (OBVEVO.Common.CS.UI.Dialogs.WizardBase)lb.Parent.Parent;
            wb.m_ButtonNext.PerformClick();
        }

        #region код
        /// <summary>
        /// Fills the caller's settings from the step. A pending stored selection replaces the
        /// settings reference and names its file, and is then cleared so a later call does not use
        /// it again. In either case the source type, the path and each option's Checked and Enabled
        /// state are then written into the settings.
        /// </summary>
        public void SaveSettings(ref SettingsBase settings, ref string SettingsFileName, ref bool saveSettings)
        {
            saveSettings = cboxSaveSettings.Checked;
            string login = this.LoginName;
            string password = this.Password;
            
            if (SelectedStoredSettings != null)
            {
                settings = SelectedStoredSettings;
                SettingsFileName = SettingsFileNameOfSelectedStoredSettings;

                SelectedStoredSettings = null;
                SettingsFileNameOfSelectedStoredSettings = "";
            }

            settings.type = this.SelectedSourceType;
            settings.file_name = txtFilePath.Text;

            foreach (CheckBox ckb in gboxSettings.Controls)
            {
                // Each check box is matched to its option by Equals against the Option kept in its
                // Tag; a check box with no matching option is skipped.
                Option option = settings.options.ListOptions
                    .FirstOrDefault(o => o.Equals((Option)ckb.Tag));
                if(option != null)
                {
                    option.Checked = ckb.Checked;
                    option.Enabled = ckb.Enabled;
                }
            }

        }
        #endregion
        public void LoadSettings(SettingsBase settings)
        {
            // The login name is taken from the settings argument, and the password is always
            // cleared.
            this.LoginName = settings.login_name;
            this.Password = string.Empty;
            
            // This runs while the old source type is still selected; setting the path may raise
            // TextChanged and change the type, and the type from the settings is set last so that
            // it wins.
            this.EnableForChangeFileType();
            txtFilePath.Text = settings.file_name;

            foreach (CheckBox ckb in gboxSettings.Controls)
            {
                // Check boxes take the state of the options they match, and boxes without a
                // matching option keep their current state.
                Option option = settings.options.ListOptions
                    .FirstOrDefault(o => o.Equals((Option)ckb.Tag));
                if (option != null)
                {
                    ckb.Checked = option.Checked;
                    ckb.Enabled = option.Enabled;
                }
            }

            SelectedSourceType = settings.type;
        }



        /// <summary>
        /// Rebuilds the group box with one check box per option, in the order of ListOptions.
        /// </summary>
        private void CreateCheckBoxes(GroupBox gboxToAdd, OptionsBase options)
        {
            gboxToAdd.Controls.Clear();
            for (int i = 0; i < options.ListOptions.Length; i++)
            {
                Option option = options.ListOptions[i];
                CheckBox ch = CreateCheckBox(option, i);
                gboxToAdd.Controls.Add(ch);
            }
        }

        /// <summary>
        /// Создат объект (Галочку вкл./выкл. чек-бокс для доп. опций импорта)
        /// </summary>
        /// <param name="option"></param>
        /// <param name="i"></param>
        /// <returns></returns>
        private CheckBox CreateCheckBox(Option option, int i)
        {
            CheckBox ch = new CheckBox();
            ch.FlatStyle = FlatStyle.System;
            // Boxes are stacked 20 pixels apart, starting at y = 20: index 0 at 20, index 1 at 40.
            ch.Location = new Point(16, (i + 1) * 20);
            ch.Name = option.Name;
            ch.Checked = option.Checked;
            ch.AutoSize = true;
            ch.TabIndex = i;
            ch.Text = option.Name;
            // Tag carries the Option so that SaveSettings and LoadSettings can find it again.
            ch.Tag = option;

            ch.Enabled = option.Enabled;

            ch.CheckedChanged += new System.EventHandler(this.checkBox_CheckedChanged);
            return ch;
        }

        /// <summary>
        /// проверяет, что все необходимые данные введены
        /// </summary>
        /// <returns></returns>
        public bool ValidateNext()
        {
            // Only file source types need a check: the path must name an existing file, and every
            // other type passes.
            if (typeof(FileTypeSpecification).IsAssignableFrom(SelectedTypeSpecification.GetType()))
            {
                string s_FileName = txtFilePath.Text;

                if (!(System.IO.File.Exists(s_FileName)))
                {
                    MessageBox.Show("Выберите файл!", "Недостаточно данных", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
            }
            return true;
        }


        /// <summary>
        /// загружает список сохранённых настроек из указанного каталога
        /// </summary>
        /// <param name="PathToSettings"></param>
        public void DataLoad(string PathToSettings)
        {
            this.PathToSettings = PathToSettings;
            this.FillRecentSettings();
            pnlFile.Visible = true;
        }

        
        /// <summary>
        /// отдает/ставит активный(выделенный) тип источника импорта 
        /// </summary>
        public SourceType SelectedSourceType
        {
            get
            {
                // Reads the type from the selected TypeSpecification.
                TypeSpecification ts = (TypeSpecification)cboxSourceType.SelectedItem;
                return ts.type;
            }
            set
            {
                // Selects the first item with the given type; a type that no item has leaves the
                // selection unchanged, and setting SelectedIndex from code does not raise
                // SelectionChangeCommitted.
                for (int i = 0; i < cboxSourceType.Items.Count; i++)
                {
                    if (((TypeSpecification)cboxSourceType.Items[i]).type == value)
                    {
                        cboxSourceType.SelectedIndex = i;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// отдает активный(выделенный) источник импорта (обьект) 
        /// </summary>
        public TypeSpecification SelectedTypeSpecification
        {
            get
            {
                return (TypeSpecification)cboxSourceType.SelectedItem;
            }
        }

        /// <summary>
        /// Обновляет список истории запускаемых настроек в текущем каталоге
        /// для текущего типа
        /// </summary>
        public void FillRecentSettings()
        {
            // Only the top level of PathToSettings is searched for files with the settings suffix.
            string[] sers = Directory.GetFiles(PathToSettings, "*" + RecentSettingsListboxItem.UnfinishedFileName);

            items.Clear();

            foreach (string ser in sers)
            {
                SettingsBase settings = null;
                try
                {
                    // A file that cannot be read as the settings type is logged and left out of
                    // the list.
                    settings = SettingsBase.Load(ser, m_settings.GetType());
                }
                catch (Exception ex)
                {
                    string message = string.Format("can not load settings from file \"{0}\"", ser);
                    _logger.Error(message, ex);
                }

                if (settings != null)
                {
                    // Entries read from disk are sorted by their last write time.
                    items.Add(new RecentSettingsListboxItem(settings, ser, new FileInfo(ser).LastWriteTimeUtc));
                }
            }

            items.Sort(new RecentSettingsListboxItemComparer());

            this.FillRecentSettingsListbox();
        }


        /// <summary>
        /// генерирует новое имя файла настроек
        /// </summary>
        public string CreateNewSettingsFileName()
        {
            // The name is built from the current day, month, year, 12-hour clock hour, minutes and
            // seconds, followed by the settings suffix.
            string currentDate = DateTime.Now.ToString("dd-MM-yyyy_hh-mm-ss");
            string settingsFileName = string.Format("{0}{1}", currentDate, RecentSettingsListboxItem.UnfinishedFileName);
            string fileName = Path.Combine(PathToSettings, settingsFileName);
            if (!File.Exists(fileName))
            {
                return fileName;
            }
            else
            {
                // If that name is taken, suffixes _0 to _9 are tried and the first free one is
                // returned; after ten tries the name with suffix _9 is returned.
                for (int i = 0; i < 10; i++)
                {
                    settingsFileName = string.Format("{0}_{1}{2}", currentDate, i, RecentSettingsListboxItem.UnfinishedFileName);
                    fileName = Path.Combine(PathToSettings, settingsFileName);
                    if (!File.Exists(fileName))
                        return fileName;
                }
                return fileName;
            }
        }

        /// <summary>
        /// заполняет список ранее вводимым настройками для выбора
        /// </summary>
        private void FillRecentSettingsListbox()
        {
            // The selection is remembered because clearing the items drops it and raises
            // SelectedIndexChanged, which resets the stored selection.
            RecentSettingsListboxItem selected = lboxStoredSettings.SelectedItem as RecentSettingsListboxItem;

            lboxStoredSettings.Items.Clear();

            // Margins are worked out with the list box's own font, so the tab padding matches how
            // the titles are drawn.
            RecentSettingsListboxItemFormatter.CreateSpaces(lboxStoredSettings.CreateGraphics(),
                lboxStoredSettings.Font, items);

            foreach (RecentSettingsListboxItem rsli in items)
            {
                lboxStoredSettings.Items.Add(rsli);
                // The loop does not stop at a match, so the last entry that equals the old
                // selection or matches SourceFile ends up selected.
                if (rsli == selected || rsli.Settings.file_name == SourceFile)
                {
                    lboxStoredSettings.SelectedItem = rsli;
                }
            }

            // Putting SourceFile in the path box raises TextChanged, which picks the matching
            // source type and refreshes the list selection.
            if (lboxStoredSettings.SelectedItem == null && SourceFile != string.Empty)
            {
                txtFilePath.Text = SourceFile;
            }
        }



        #endregion

        /// <summary>
        /// Runs the help command from the import settings, when it is set, through the shell.
        /// </summary>
        private void linkHelp_Click(object sender, EventArgs e)
        {
            if (StepAssembly != null && StepAssembly.ImportSettings != null 
                && !string.IsNullOrEmpty(StepAssembly.ImportSettings.CmdLinkHelp))
            {
                System.Diagnostics.Process.Start(StepAssembly.ImportSettings.CmdLinkHelp);
                
            }

        }

        

       
    }

}
