/*
 * Edits four outcomes of a financial analysis through drop-down lists, plus free text for another
 * source of costs. The outcomes are whether funds are sufficient, whether solvency can be
 * recovered, what to petition the court for, and the source of costs. The constructor binds each
 * list to a static array that pairs enum values with display text, then calls UpdateUI. LoadFrom
 * copies a Результаты into the lists, and SaveTo writes the selections back. The petition list
 * holds readable_to entries, so the target procedure travels with the choice.
 */
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Domain.FA;

namespace GARTARO.Data.CS.FA.Forms
{
    public partial class FormResultsOfFA : Form
    {
        #region Constructors
        /// <summary>
        /// Procedure type given to the constructor; it is used only to pick the next procedure for
        /// the default answers.
        /// </summary>
        private readonly Тип_процедуры T;
        /// <summary>
        /// Defaults to РД; a null debtor name leaves the title with a trailing space.
        /// </summary>
        public FormResultsOfFA(OBVEVO.Domain.FA.Тип_процедуры тип_процедуры = Тип_процедуры.РД, string Наименование_должника = null)
        {
            InitializeComponent();

            T = тип_процедуры;
            Text = Text + " " + Наименование_должника;
            BindItems<OBVEVO.Domain.FA.Средств>(comboBox_Средств, assetsItems);
            BindItems(comboBox_Востановить, recoveryItems);
            BindItems<OBVEVO.Domain.FA.Ходатайствовать>(comboBox_Ходатайствовать, petitionItems);
            BindItems(comboBox_Источник, sourceItems);
            UpdateUI();
        }

        /// <summary>
        /// Overwrites every outcome field of res, including перейти_к, with the current selections;
        /// callers use it after the dialog returns OK.
        /// </summary>
        public void SaveTo(OBVEVO.Domain.FA.Результаты res)
        {
            res.средств = GetTo<OBVEVO.Domain.FA.Средств>(comboBox_Средств);
            res.восстановить = GetTo<OBVEVO.Domain.FA.Восстановить>(comboBox_Востановить);
            res.ходатайствовать = GetTo<OBVEVO.Domain.FA.Ходатайствовать>(comboBox_Ходатайствовать);
            res.источник = GetTo<OBVEVO.Domain.FA.Источник>(comboBox_Источник);
            res.другой_источник = textBox_Другой_источник.Text;
            // With nothing selected, the target procedure falls back to Н.
            var selected = (readable_to)comboBox_Ходатайствовать.SelectedItem;
            res.перейти_к = selected == null ? Тип_процедуры.Н : selected.Procedure;
        }
        public void LoadFrom(OBVEVO.Domain.FA.Результаты res)
        {
            SetTo(comboBox_Средств, res.средств);
            SetTo(comboBox_Востановить, res.восстановить);
            // The procedure is passed as well because several petition entries share О_переходе_к_процедуре and
            // differ only by procedure.
            SetTo(comboBox_Ходатайствовать, res.ходатайствовать,res.перейти_к);
            SetTo(comboBox_Источник, res.источник);
            textBox_Другой_источник.Text = res.другой_источник;
        }
        #endregion

        #region Constant objects
        /// <summary>
        /// In each array, the first entry is the undecided value, and its text is a question.
        /// </summary>
        internal static readonly readable<Средств>[] assetsItems = new readable<Средств>[]
        {
            new readable<OBVEVO.Domain.FA.Средств>(Средств.Неопределено, "достаточно или недостаточно?" ),
            new readable<OBVEVO.Domain.FA.Средств>(Средств.Достаточно, "достаточно"),
            new readable<OBVEVO.Domain.FA.Средств>(Средств.Недостаточно, "недостаточно"),
        };
        internal static readonly readable<Восстановить>[] recoveryItems = new readable<Восстановить>[]
        {
            new readable<OBVEVO.Domain.FA.Восстановить>(Восстановить.Неопределено, "возможно или невозможно?"),
            new readable<OBVEVO.Domain.FA.Восстановить>(Восстановить.Возможно, "возможно"),
            new readable<OBVEVO.Domain.FA.Восстановить>(Восстановить.Невозможно, "невозможно"),
        };
        internal static readonly readable<Источник>[] sourceItems = new readable<Источник>[]
        {
            new readable<OBVEVO.Domain.FA.Источник>(Источник.Неопределено, "средства должника или другие?"),
            new readable<OBVEVO.Domain.FA.Источник>(Источник.Средства_должника, "средства должника"),
            new readable<OBVEVO.Domain.FA.Источник>(Источник.Не_средства_должника, "НЕ средства должника"),
        };
        /// <summary>
        /// The four О_переходе_к_процедуре entries are told apart only by the procedure type. The first four
        /// entries carry Н as the procedure.
        /// </summary>
        internal static readonly readable_to[] petitionItems = new readable_to[]
        {
            new readable_to(Ходатайствовать.Неопределено, Тип_процедуры.Н, "о переходе к другой процедуре или завершении текущей?"),
            new readable_to(Ходатайствовать.Нет, Тип_процедуры.Н, "Нет, ходатайствавать о чём то нецелесообразно"),
            new readable_to(Ходатайствовать.О_продлении_текущей_процедуры, Тип_процедуры.Н, "о продлении текущей процедуры"),
            new readable_to(Ходатайствовать.О_завершении_процедуры, Тип_процедуры.Н, "о завершении процедуры"),
            new readable_to(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.ВУ, "о переходе к процедуре наблюдения"),
            new readable_to(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.КП, "о признании должника банкротом и переходе к процедуре конкурсного производства"),
            new readable_to(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РД, "о переходе к процедуре реструктуризация долгов"),
            new readable_to(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РИ, "о признании гражданина банкротом и переходе к процедуре реализации имущества"),
        };

        /// <summary>
        /// Display wrapper: a ComboBox shows ToString, so the list shows text while Value keeps the
        /// enum.
        /// </summary>
        public class readable<T>
        {
            internal readable(T v, string t)
            {
                this.Value = v;
                this.text = t;
            }
            internal readonly T Value;
            internal readonly string text;
            public override string ToString() { return text; }
        }
        /// <summary>
        /// Adds the procedure type, so entries that share one Ходатайствовать value remain
        /// distinct.
        /// </summary>
        public class readable_to:readable<Ходатайствовать>
        {
            internal readable_to(Ходатайствовать v,Тип_процедуры p, string t) : base(v, t) { this.Procedure = p; }
            internal readonly Тип_процедуры Procedure;
        }
        #endregion

        #region Update UI
        /// <summary>
        /// The form load and every list change re-run UpdateUI, so the UI follows the current
        /// selections.
        /// </summary>
        private void FormResultsOfFA_Load(object sender, System.EventArgs e) { UpdateUI(); }
        private void comboBox_Средств_SelectedIndexChanged(object sender, System.EventArgs e) { UpdateUI(); }
        private void comboBox_Востановить_SelectedIndexChanged(object sender, System.EventArgs e) { UpdateUI(); }
        private void comboBox_Ходатайствовать_SelectedIndexChanged(object sender, System.EventArgs e) { UpdateUI(); }
        private void comboBox_Источник_SelectedIndexChanged(object sender, System.EventArgs e) { UpdateUI(); }
        /// <summary>
        /// Presets: enough funds, recovery impossible, a petition to move to the procedure that
        /// follows T, and the debtor's own funds as the source.
        /// </summary>
        private void button_По_умолчанию_Click(object sender, System.EventArgs e)
        {
            SetTo(comboBox_Средств, Средств.Достаточно);
            SetTo(comboBox_Востановить, Восстановить.Невозможно);
            SetTo(comboBox_Ходатайствовать, Ходатайствовать.О_переходе_к_процедуре,Результаты.Следующая_процедура(T));
            SetTo(comboBox_Источник, Источник.Средства_должника);
        }
        #endregion

        #region Designer
        private System.ComponentModel.IContainer components = null;
        private Label label1_1;
        private Label label1_2;
        private ComboBox comboBox_Средств;
        private Label label2;
        private ComboBox comboBox_Востановить;
        private Label label3;
        private ComboBox comboBox_Ходатайствовать;
        private Label label4;
        private ComboBox comboBox_Источник;
        private TextBox textBox_Другой_источник;
        private Button button_По_умолчанию;
        private Button button_Сохранить;
        private Button button_Отмена;
        private ErrorProvider errorProvider;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Сохранить and Отмена carry DialogResult OK and Cancel and serve as the accept and cancel
        /// buttons, so Enter or Esc closes the dialog without a handler; the selections reach a
        /// Результаты only through SaveTo.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.label1_1 = new System.Windows.Forms.Label();
            this.label1_2 = new System.Windows.Forms.Label();
            this.comboBox_Средств = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.comboBox_Востановить = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.comboBox_Ходатайствовать = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.comboBox_Источник = new System.Windows.Forms.ComboBox();
            this.textBox_Другой_источник = new System.Windows.Forms.TextBox();
            this.button_По_умолчанию = new System.Windows.Forms.Button();
            this.button_Сохранить = new System.Windows.Forms.Button();
            this.button_Отмена = new System.Windows.Forms.Button();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // label1_1
            // 
            this.label1_1.AutoSize = true;
            this.label1_1.Location = new System.Drawing.Point(12, 12);
            this.label1_1.Name = "label1_1";
            this.label1_1.Size = new System.Drawing.Size(288, 13);
            this.label1_1.TabIndex = 0;
            this.label1_1.Text = "1. Средств должника для покрытия судебных расходов";
            // 
            // label1_2
            // 
            this.label1_2.AutoSize = true;
            this.label1_2.Location = new System.Drawing.Point(71, 25);
            this.label1_2.Name = "label1_2";
            this.label1_2.Size = new System.Drawing.Size(229, 13);
            this.label1_2.TabIndex = 1;
            this.label1_2.Text = "и расходов на выплату вознаграждения АУ";
            // 
            // comboBox_Средств
            // 
            this.comboBox_Средств.BackColor = System.Drawing.SystemColors.Window;
            this.comboBox_Средств.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_Средств.ForeColor = System.Drawing.SystemColors.WindowText;
            this.comboBox_Средств.FormattingEnabled = true;
            this.comboBox_Средств.Items.AddRange(new object[] {
            "достаточно или недостаточно?",
            "достаточно",
            "недостаточно"});
            this.comboBox_Средств.Location = new System.Drawing.Point(306, 22);
            this.comboBox_Средств.Name = "comboBox_Средств";
            this.comboBox_Средств.Size = new System.Drawing.Size(267, 21);
            this.comboBox_Средств.TabIndex = 3;
            this.comboBox_Средств.SelectedIndexChanged += new System.EventHandler(this.comboBox_Средств_SelectedIndexChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 56);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(254, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "2. Восстановить платёжеспособность должника";
            // 
            // comboBox_Востановить
            // 
            this.comboBox_Востановить.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_Востановить.FormattingEnabled = true;
            this.comboBox_Востановить.Items.AddRange(new object[] {
            "возможно или невозможно?",
            "возможно",
            "невозможно"});
            this.comboBox_Востановить.Location = new System.Drawing.Point(306, 53);
            this.comboBox_Востановить.Name = "comboBox_Востановить";
            this.comboBox_Востановить.Size = new System.Drawing.Size(267, 21);
            this.comboBox_Востановить.TabIndex = 4;
            this.comboBox_Востановить.SelectedIndexChanged += new System.EventHandler(this.comboBox_Востановить_SelectedIndexChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 100);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(329, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "3. Целесообразно ходатайствовать перед арбитражным судом";
            // 
            // comboBox_Ходатайствовать
            // 
            this.comboBox_Ходатайствовать.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_Ходатайствовать.FormattingEnabled = true;
            this.comboBox_Ходатайствовать.Items.AddRange(new object[] {
            "о признании гражданина банкротом и введении процедуры реализации имущества гражданина",
            "об утверждении плана реструктуризации долгов гражданина",
            "о завершении дела о банкротстве"});
            this.comboBox_Ходатайствовать.Location = new System.Drawing.Point(44, 116);
            this.comboBox_Ходатайствовать.Name = "comboBox_Ходатайствовать";
            this.comboBox_Ходатайствовать.Size = new System.Drawing.Size(529, 21);
            this.comboBox_Ходатайствовать.TabIndex = 5;
            this.comboBox_Ходатайствовать.SelectedIndexChanged += new System.EventHandler(this.comboBox_Ходатайствовать_SelectedIndexChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(12, 156);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(220, 13);
            this.label4.TabIndex = 7;
            this.label4.Text = "4. Источник покрытия судебных расходов";
            // 
            // comboBox_Источник
            // 
            this.comboBox_Источник.AutoCompleteCustomSource.AddRange(new string[] {
            "средства должника",
            "не средства должника"});
            this.comboBox_Источник.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_Источник.FormattingEnabled = true;
            this.comboBox_Источник.Items.AddRange(new object[] {
            "средства должника",
            "не средства должника, а"});
            this.comboBox_Источник.Location = new System.Drawing.Point(306, 153);
            this.comboBox_Источник.Name = "comboBox_Источник";
            this.comboBox_Источник.Size = new System.Drawing.Size(267, 21);
            this.comboBox_Источник.TabIndex = 6;
            this.comboBox_Источник.SelectedIndexChanged += new System.EventHandler(this.comboBox_Источник_SelectedIndexChanged);
            // 
            // textBox_Другой_источник
            // 
            this.textBox_Другой_источник.Location = new System.Drawing.Point(44, 180);
            this.textBox_Другой_источник.Name = "textBox_Другой_источник";
            this.textBox_Другой_источник.Size = new System.Drawing.Size(529, 20);
            this.textBox_Другой_источник.TabIndex = 7;
            // 
            // button_По_умолчанию
            // 
            this.button_По_умолчанию.Location = new System.Drawing.Point(12, 226);
            this.button_По_умолчанию.Name = "button_По_умолчанию";
            this.button_По_умолчанию.Size = new System.Drawing.Size(160, 23);
            this.button_По_умолчанию.TabIndex = 0;
            this.button_По_умолчанию.Text = "Заполнить по умолчанию";
            this.button_По_умолчанию.UseVisualStyleBackColor = true;
            this.button_По_умолчанию.Click += new System.EventHandler(this.button_По_умолчанию_Click);
            // 
            // button_Сохранить
            // 
            this.button_Сохранить.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.button_Сохранить.Location = new System.Drawing.Point(417, 226);
            this.button_Сохранить.Name = "button_Сохранить";
            this.button_Сохранить.Size = new System.Drawing.Size(75, 23);
            this.button_Сохранить.TabIndex = 1;
            this.button_Сохранить.Text = "Сохранить";
            this.button_Сохранить.UseVisualStyleBackColor = true;
            // 
            // button_Отмена
            // 
            this.button_Отмена.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.button_Отмена.Location = new System.Drawing.Point(498, 226);
            this.button_Отмена.Name = "button_Отмена";
            this.button_Отмена.Size = new System.Drawing.Size(75, 23);
            this.button_Отмена.TabIndex = 2;
            this.button_Отмена.Text = "Отмена";
            this.button_Отмена.UseVisualStyleBackColor = true;
            // 
            // errorProvider
            // 
            this.errorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
            this.errorProvider.ContainerControl = this;
            // 
            // FormResultsOfFA
            // 
            this.AcceptButton = this.button_Сохранить;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.button_Отмена;
            this.ClientSize = new System.Drawing.Size(606, 267);
            this.Controls.Add(this.button_Отмена);
            this.Controls.Add(this.button_Сохранить);
            this.Controls.Add(this.button_По_умолчанию);
            this.Controls.Add(this.textBox_Другой_источник);
            this.Controls.Add(this.comboBox_Источник);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.comboBox_Ходатайствовать);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.comboBox_Востановить);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.comboBox_Средств);
            this.Controls.Add(this.label1_2);
            this.Controls.Add(this.label1_1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormResultsOfFA";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Результаты финансового состояния должника";
            this.Load += new System.EventHandler(this.FormResultsOfFA_Load);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
