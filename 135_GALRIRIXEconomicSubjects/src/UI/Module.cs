using System;
using System.Drawing;
using System.Windows.Forms;
using GARTARO.Common;
using GALRIRIX.Economic.Subjects.UI.Icons;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Holds one set of natural-person and one set of legal-person name controls; subclasses decide
	/// how a mode switch shows them. Init must run before any other member, otherwise both fields
	/// are null.
	/// </summary>
	public abstract class ANameControls
	{
        /// <summary>Контролы физика.</summary>
        protected INaturalNameControls ctlsNaturalName;

        /// <summary>Контролы юрика.</summary>
        protected ILegalNameControls ctlsLegalName;

        /// <summary>Установить режим юрика для контролов.</summary>
        public abstract void SetLegalPersonMode();

        /// <summary>Установить режим физика для контролов.</summary>
        public abstract void SetNaturalPersonMode();

        /// <summary>Инициализвция контролами.</summary>
        public void Init(INaturalNameControls ctlsNaturalName, ILegalNameControls ctlsLegalName)
        {
            this.ctlsNaturalName = ctlsNaturalName;
            this.ctlsLegalName = ctlsLegalName;
        }

        /// <summary>Загрузка данных.</summary>
        /// <param name="em">Ноиенклатурная еденица из которой мы грузим данные.</param>
        public void DataLoad(ISubject em)
        {
            // Both sets load from the same subject before the mode is chosen. Where both wrap the
            // same text boxes, as in LabeledNameControl, whatever the legal set writes overwrites
            // what the natural set wrote.
            System.Type type = em.Type;
            ctlsNaturalName.DataLoad(em);
            ctlsLegalName.DataLoad(em);

            // The mode follows the subject's Type, so loading also switches labels and handlers. A
            // type implementing both interfaces gets natural mode; a type implementing neither
            // leaves the previous mode in place.
            SetModeForType(type);
        }

        /// <summary>Установить режим для типа.</summary>
        /// <param name="type">Тип.</param>
        public void SetModeForType(System.Type type)
        {
            ///Если это физик то устанавливаем режим физика.
            if (typeof(INaturalPerson).IsAssignableFrom(type))
                SetNaturalPersonMode();
            else
                ///Если не физик то устанавливаем режим юрика.
                if (typeof(ILegalPerson).IsAssignableFrom(type))
                    SetLegalPersonMode();
        }

        /// <summary>Сохранение данных.</summary>
        /// <param name="em">Ноиенклатурная еденица в которую мы сохраняем данные.</param>
        public void DataSave(ISubject em)
        {
            ///Если это физик вызываем ему сохранение.
            if (typeof(INaturalPerson).IsAssignableFrom(em.Type))
                ctlsNaturalName.DataSave((INaturalPerson) em);
            else
                ///Если юрик вызываем ему сохранение.
                if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
                    ctlsLegalName.DataSave((ILegalPerson) em);
        }

        /// <summary>ReadOnly.</summary>
        public bool ReadOnly
        {
            set
            {
                // Applied to both sets, so the read-only state still holds after a later mode
                // switch.
                ctlsNaturalName.ReadOnly = value;
                ctlsLegalName.ReadOnly   = value;
            }
        }
	}
	#region NameControls
	
	/// <summary>
	/// Предоставляет интерфейс действий с группой контролов для отображения имени и фамилии.
	/// </summary>
	public class NameControls : ANameControls
	{
        /// <summary>Контрол выбора юрика.</summary>
        private LegalNamePicker      m_LegalNamePicker;

        /// <summary>Контрол выбора физика.</summary>
        private NaturalNamePicker    m_NaturalNamePicker;

        /// <summary>Инициализируем контрол выбора.</summary>
        /// <param name="legalNamePicker">Контрол выьора для юрика.</param>
        /// <param name="naturalNamePicker">Контрол выьора для физика.</param>
        public void Init(LegalNamePicker legalNamePicker, NaturalNamePicker naturalNamePicker)
        {
            // Load, save and read-only go through the inner simple pickers; the outer pickers are
            // used only to toggle visibility. Both arguments must be non-null.
            base.Init(naturalNamePicker.naturalNamePickerSimple, legalNamePicker.legalNamePickerSimple);
            m_LegalNamePicker = legalNamePicker;
            m_NaturalNamePicker = naturalNamePicker;
        }

        /// <summary>Устанавливаем режим юрика.</summary>
        public override void SetLegalPersonMode()
		{
            // After either mode method exactly one of the two pickers is visible.
            m_NaturalNamePicker.Visible = false;
            m_LegalNamePicker.Visible = true;
		}

        /// <summary>Устанавливаем режим физика.</summary>
        public override void SetNaturalPersonMode()
        {
            m_NaturalNamePicker.Visible = true;
            m_LegalNamePicker.Visible = false ;
        }
	}
	#endregion

	#region LabeledNameControls
	
	/// <summary>
	/// Предоставляет интерфейс действий с группой контролов для отображения имени и фамилии, вместе надписями к ним
	/// </summary>
	public class LabeledNameControl : ANameControls
	{
		/// <summary>Label для Фамилии/Короткого имени/На имя</summary>
		protected System.Windows.Forms.Label label1;

		/// <summary>Label для Имени/Имени</summary>
		protected System.Windows.Forms.Label label2;

		/// <summary>Label для /Отчество</summary>
		protected System.Windows.Forms.Label label3;

		/// <summary>Надпись на Фамилии/Короткого имени/На имя для юрика</summary>
		protected string LegalLabelText1;

		/// <summary>Надпись на Имени/Имени для юрика</summary>
		protected string LegalLabelText2;

		/// <summary>Надпись на /Отчество для юрика</summary>
		protected string LegalLabelText3;

		/// <summary>Надпись на Фамилии/Короткого имени/На имя для физика</summary>
		protected string NaturalLabelText1;

		/// <summary>Надпись на Имени/Имени для физика</summary>
		protected string NaturalLabelText2;

		/// <summary>Надпись на /Отчество для физика</summary>
		protected string NaturalLabelText3;



		/// <summary>
		/// Проверка длины полей
		/// </summary>
        protected LengthFieldsChecker m_Checker = null;
		
		/// <summary>
		/// Leaves labels, texts and both control sets null; one of the Init overloads must run
		/// before any mode, load or save call.
		/// </summary>
		public LabeledNameControl()
		{
			
		}

        /// <summary>
        /// Инициациализация всех полей для ввода + надписи + ограничения длины полей для юрика и физика
        /// </summary>
        /// <param name="l1">Надпись на Фамилии/Короткого имени/На имя</param>
        /// <param name="ll1">Надпись на Фамилии/Короткого имени/На имя для юрика</param>
        /// <param name="ln1">Надпись на Фамилии/Короткого имени/На имя для физика</param>
        /// <param name="t1">Поле ввода для Фамилии/Короткого имени/На имя</param>
        /// <param name="l2">Надпись на Имени/Имени</param>
        /// <param name="ll2">Надпись на Имени/Имени для юрика</param>
        /// <param name="ln2">Надпись на Имени/Имени для физика</param>
        /// <param name="t2">Поле ввода для Имени/Имени</param>
        /// <param name="l3">Надпись на /Отчество</param>
        /// <param name="ll3">Надпись на /Отчество для юрика</param>
        /// <param name="ln3">Надпись на /Отчество для физика</param>
        /// <param name="t3">Поле ввода для /Отчество</param>
        public LabeledNameControl(System.Windows.Forms.Label l1, string ll1, string ln1, System.Windows.Forms.TextBox t1
                                , System.Windows.Forms.Label l2, string ll2, string ln2, System.Windows.Forms.TextBox t2
                                , System.Windows.Forms.Label l3, string ll3, string ln3, System.Windows.Forms.TextBox t3)
		{
            Init(l1, ll1, ln1, t1, l2, ll2, ln2, t2, l3, ll3, ln3, t3);
		}

        /// <summary>
        /// Инициализация полей для ввода и надписей с текстами по умолчанию
        /// </summary>
        /// <param name="l1">Field label1</param>
        /// <param name="t1">Field textBox1</param>
        /// <param name="l2">Field label2</param>
        /// <param name="t2">Field textBox2</param>
        /// <param name="l3">Field label3</param>
        /// <param name="t3">Field textBox3</param>
        public LabeledNameControl(System.Windows.Forms.Label l1, System.Windows.Forms.TextBox t1
                                , System.Windows.Forms.Label l2, System.Windows.Forms.TextBox t2
                                , System.Windows.Forms.Label l3, System.Windows.Forms.TextBox t3)
        {
            Init(l1, t1, l2, t2, l3, t3);
        }

        /// <summary>
        /// Инициализировать мязыками по умолчанию:
        /// Название
        /// Фамилия
        /// Сокр. название
        /// Имя
        /// Кому
        /// Отчество
        /// </summary>
        /// <param name="l1">Field label1</param>
        /// <param name="t1">Field textBox1</param>
        /// <param name="l2">Field label2</param>
        /// <param name="t2">Field textBox2</param>
        /// <param name="l3">Field label3</param>
        /// <param name="t3">Field textBox3</param>
        public void Init(System.Windows.Forms.Label l1, System.Windows.Forms.TextBox t1
                         , System.Windows.Forms.Label l2, System.Windows.Forms.TextBox t2
                         , System.Windows.Forms.Label l3, System.Windows.Forms.TextBox t3)
        {
            // Each row gives the legal text first, then the natural one: row one is name or
            // surname, row two short name or first name, row three addressee or patronymic.
            Init(l1, "Название:",   "Фамилия:",    t1
               , l2, "Сокр. название:", "Имя:",  t2
               , l3, "Кому:", "Отчество:",         t3);
        }

        /// <summary>
        /// Инициализация всех полей для ввода + надписи + ограничения длины полей для юрика и физика
        /// </summary>
        /// <param name="l1">Надпись на Фамилии/Короткого имени/На имя</param>
        /// <param name="ll1">Надпись на Фамилии/Короткого имени/На имя для юрика</param>
        /// <param name="ln1">Надпись на Фамилии/Короткого имени/На имя для физика</param>
        /// <param name="t1">Поле ввода для Фамилии/Короткого имени/На имя</param>
        /// <param name="l2">Надпись на Имени/Имени</param>
        /// <param name="ll2">Надпись на Имени/Имени для юрика</param>
        /// <param name="ln2">Надпись на Имени/Имени для физика</param>
        /// <param name="t2">Поле ввода для Имени/Имени</param>
        /// <param name="l3">Надпись на /Отчество</param>
        /// <param name="ll3">Надпись на /Отчество для юрика</param>
        /// <param name="ln3">Надпись на /Отчество для физика</param>
        /// <param name="t3">Поле ввода для /Отчество</param>
        public void Init(System.Windows.Forms.Label l1, string ll1, string ln1, System.Windows.Forms.TextBox t1
                       , System.Windows.Forms.Label l2, string ll2, string ln2, System.Windows.Forms.TextBox t2
                       , System.Windows.Forms.Label l3, string ll3, string ln3, System.Windows.Forms.TextBox t3)
		{

            #region Самое важное

            // The natural constructor takes first, middle, last, so t1 becomes the surname box, t2
            // the first name and t3 the patronymic, matching the label order. That constructor
            // attaches Enter handlers, so FreeEvents detaches them until a mode is set.
            NaturalNameControls m_NaturalNameControls = new NaturalNameControls(t2, t3, t1);
            m_NaturalNameControls.FreeEvents();
            // Both sets wrap the same three text boxes; the mode decides which set's handlers are
            // attached and which length limits apply.
            LegalNameControls m_LegalNameControls = new LegalNameControls(t1, t2, t3);
            m_LegalNameControls.FreeEvents();

            // The mode methods and InitMaxLengthForControlsByChecker cast these fields back to
            // NaturalNameControls and LegalNameControls, so replacing them through the base Init
            // with other implementations makes those casts throw InvalidCastException.
            ctlsNaturalName = m_NaturalNameControls;
            ctlsLegalName = m_LegalNameControls;

            #endregion

            #region Контролы

            LegalLabelText1 = ll1;
            LegalLabelText2 = ll2;
            LegalLabelText3 = ll3;

            label1 = l1;
            label2 = l2;
            label3 = l3;

            NaturalLabelText1 = ln1;
            NaturalLabelText2 = ln2;
            NaturalLabelText3 = ln3;

            #endregion
        }
		
        /// <summary>Установить режим юрика для контролов.</summary>
		public override void SetLegalPersonMode()
		{
            NaturalNameControls m_NaturalNameControls = (NaturalNameControls)ctlsNaturalName;
            LegalNameControls   m_LegalNameControls   = (LegalNameControls)ctlsLegalName;

            // The other set's handlers are removed before this set's are added, since both sets
            // sit on the same text boxes.
            m_NaturalNameControls.FreeEvents();
            m_LegalNameControls.InitEvents();

            label1.Text = LegalLabelText1;
            label2.Text = LegalLabelText2;
            label3.Text = LegalLabelText3;

            // Limits are reapplied on every switch because the shared boxes still carry the
            // previous mode's MaxLength; with no checker they keep whatever limits they had.
            if (m_Checker != null)
                m_LegalNameControls.InitMaxLengthForControlsByChecker(m_Checker.legal_person_checker);
		}

        /// <summary>Установить режим физика для контролов.</summary>
        public override void SetNaturalPersonMode()
		{
            NaturalNameControls m_NaturalNameControls = (NaturalNameControls)ctlsNaturalName;
            LegalNameControls   m_LegalNameControls   = (LegalNameControls)  ctlsLegalName;

            // NaturalNameControls.InitEvents only adds handlers, so each repeated call of this
            // method attaches the natural handlers once more.
            m_NaturalNameControls.InitEvents();
            m_LegalNameControls.FreeEvents();

            label1.Text = NaturalLabelText1;
            label2.Text = NaturalLabelText2;
            label3.Text = NaturalLabelText3;

            if (m_Checker != null)
                m_NaturalNameControls.InitMaxLengthForControlsByChecker(m_Checker.natural_person_checker);
		}

        /// <summary>
        /// Инициализвция MaxLength-ов для контролов.
        /// </summary>
        /// <param name="checker">Чекер со значениями для инициализации</param>
        public void InitMaxLengthForControlsByChecker(LengthFieldsChecker checker)
        {
            // The checker is kept for later switches, but only the natural limits are applied now;
            // legal limits take effect at the next SetLegalPersonMode call. A null checker throws
            // NullReferenceException on the next line that reads it.
            m_Checker = checker;

            NaturalNameControls m_NaturalNameControls = (NaturalNameControls)ctlsNaturalName;
            LegalNameControls   m_LegalNameControls   = (LegalNameControls)ctlsLegalName;

            m_NaturalNameControls.InitMaxLengthForControlsByChecker(m_Checker.natural_person_checker);
        }
	}
	#endregion
	
	#region NaturalNamePicker
	
	/// <summary>
	/// Предоставляет интерфейс действий с группой контролов для отображения имени,отчества и фамилии физика
	/// </summary>
    public class NaturalNamePicker : System.Windows.Forms.UserControl, INaturalNameControls
    {
        /// <summary>Контрол выбора.</summary>
        public NaturalNamePickerSimple naturalNamePickerSimple;
        /// <summary>Используется функциями дизайнера.</summary>
        private System.ComponentModel.Container components = null;
        /// <summary>Для ридановки.</summary>
        private Label lblMiddleName;
        /// <summary>Для ридановки.</summary>
        private Label lblSurName;
        /// <summary>Для ридановки.</summary>
        private Label lblFirstName;

        /// <summary>Конструктор по умолчанию.</summary>
        public NaturalNamePicker()
        {
            // Требуется для поддержки конструктора форм Windows.Forms
            InitializeComponent();
        }



        #region INaturalNameControls member
        /// <summary>Загрузка данных физика.</summary>
        /// <param name="np">Физик</param>
        public void DataLoad(INaturalPerson np)
        {
            // Every member forwards to the inner simple picker; this control only adds the three
            // captions.
            naturalNamePickerSimple.DataLoad(np);
        }

        /// <summary>Загрузка данных.</summary>
        /// <param name="em">Номенклатурная еденица</param>
        public void DataLoad(ISubject em)
        {
            naturalNamePickerSimple.DataLoad(em);
        }

        /// <summary>Сохранение данных.</summary>
        /// <param name="np">Физик в который сохраняем</param>
        public void DataSave(INaturalPerson np)
        {
            naturalNamePickerSimple.DataSave(np);
        }

        /// <summary>ReadOnly.</summary>
        public bool ReadOnly
        {
            set
            {
                naturalNamePickerSimple.ReadOnly = value;
            }
        }
        #endregion

        #region Реализация системных методов формы

        /// <summary>Установка ресурсов.</summary>
        /// <param name="disposing">disposing.</param>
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

        #region Код, автоматически созданный конструктором форм Windows
        /// <summary>
        /// Captions are offset 4 px below their boxes: the picker sits at y 0 with boxes at y 0, 24
        /// and 48, and the captions at y 4, 28 and 52.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblMiddleName = new System.Windows.Forms.Label();
            this.lblSurName = new System.Windows.Forms.Label();
            this.lblFirstName = new System.Windows.Forms.Label();
            this.naturalNamePickerSimple = new NaturalNamePickerSimple();
            this.SuspendLayout();
            // 
            // lblMiddleName
            // 
            this.lblMiddleName.AutoSize = true;
            this.lblMiddleName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblMiddleName.Location = new System.Drawing.Point(4, 52);
            this.lblMiddleName.Name = "lblMiddleName";
            this.lblMiddleName.Size = new System.Drawing.Size(57, 16);
            this.lblMiddleName.TabIndex = 32;
            this.lblMiddleName.Text = "Отчество:";
            this.lblMiddleName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSurName
            // 
            this.lblSurName.AutoSize = true;
            this.lblSurName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblSurName.Location = new System.Drawing.Point(4, 4);
            this.lblSurName.Name = "lblSurName";
            this.lblSurName.Size = new System.Drawing.Size(57, 16);
            this.lblSurName.TabIndex = 30;
            this.lblSurName.Text = "Фамилия:";
            this.lblSurName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblFirstName
            // 
            this.lblFirstName.AutoSize = true;
            this.lblFirstName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblFirstName.Location = new System.Drawing.Point(4, 28);
            this.lblFirstName.Name = "lblFirstName";
            this.lblFirstName.Size = new System.Drawing.Size(30, 16);
            this.lblFirstName.TabIndex = 31;
            this.lblFirstName.Text = "Имя:";
            this.lblFirstName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // naturalNamePickerSimple
            // 
            this.naturalNamePickerSimple.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.naturalNamePickerSimple.AutoScroll = true;
            this.naturalNamePickerSimple.Location = new System.Drawing.Point(100, 0);
            this.naturalNamePickerSimple.Name = "naturalNamePickerSimple";
            this.naturalNamePickerSimple.Size = new System.Drawing.Size(36, 72);
            this.naturalNamePickerSimple.TabIndex = 33;
            // 
            // NaturalNamePicker
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.naturalNamePickerSimple);
            this.Controls.Add(this.lblMiddleName);
            this.Controls.Add(this.lblSurName);
            this.Controls.Add(this.lblFirstName);
            this.Name = "NaturalNamePicker";
            this.Size = new System.Drawing.Size(136, 72);
            this.ResumeLayout(false);

        }
        #endregion
    }
	#endregion

	#region NaturalNamePickerSimple
	
	/// <summary>
	/// Предоставляет интерфейс действий с группой контролов для отображения имени,отчества и фамилии физика
	/// без надписей
	/// </summary>
	public class NaturalNamePickerSimple : System.Windows.Forms.UserControl, INaturalNameControls
	{
		/// <summary>Класс предоставляющи интерфейс заполнения полей вывода информации.</summary>
		public NaturalNameControls m_NaturalNameControls = new NaturalNameControls();
		/// <summary>Поля ввода имени физика.</summary>
		private TextBox txtFirstName;
		/// <summary>Поля ввода фамилии физика.</summary>
		private TextBox txtLastName;
		/// <summary>Поля ввода отчества физика.</summary>
		private TextBox txtMiddleName;
		/// <summary>Используется функциями дизайнера.</summary>
		private System.ComponentModel.Container components = null;

		/// <summary>Конструктор по умолчанию.</summary>
		public NaturalNamePickerSimple()
		{
			// Требуется для поддержки конструктора форм Windows.Forms
			InitializeComponent();
			// Argument order is first, middle, last, not the on-screen order of last, first,
			// middle. Init also attaches the Enter handlers. Each box starts with MaxLength 100
			// until a checker sets other limits.
			m_NaturalNameControls.Init(txtFirstName, txtMiddleName, txtLastName);
		}



		#region INaturalNameControls member

		/// <summary>Загрузка данных физика.</summary>
		/// <param name="np">Физик.</param>
		public void DataLoad(INaturalPerson np)
		{
			m_NaturalNameControls.DataLoad(np);
		}

		/// <summary>Загрузка данных.</summary>
		/// <param name="em">Номенклатурная еденица.</param>
		public void DataLoad(ISubject em)
		{
			m_NaturalNameControls.DataLoad(em);
		}

		/// <summary>Сохранение данных.</summary>
		/// <param name="np">Физик в который сохраняем.</param>
		public void DataSave(INaturalPerson np)
		{
			m_NaturalNameControls.DataSave(np);
		}


		/// <summary>ReadOnly.</summary>
		public bool ReadOnly
		{
			set
			{
				m_NaturalNameControls.ReadOnly = value;
			}
		}

		#endregion

		#region Реализация системных методов формы

		/// <summary>Установка ресурсов.</summary>
		/// <param name="disposing">disposing.</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Код, автоматически созданный конструктором форм Windows

		/// <summary>Инициализация дизайнфера.</summary>
		private void InitializeComponent()
		{ 
            this.txtMiddleName = new System.Windows.Forms.TextBox();
            this.txtLastName = new System.Windows.Forms.TextBox();
            this.txtFirstName = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // txtMiddleName
            // 
            this.txtMiddleName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtMiddleName.Location = new System.Drawing.Point(0, 48);
            this.txtMiddleName.MaxLength = 100;
            this.txtMiddleName.Name = "txtMiddleName";
            this.txtMiddleName.Size = new System.Drawing.Size(20, 20);
            this.txtMiddleName.TabIndex = 29;
            this.txtMiddleName.Text = "";
            // 
            // txtLastName
            // 
            this.txtLastName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtLastName.Location = new System.Drawing.Point(0, 0);
            this.txtLastName.MaxLength = 100;
            this.txtLastName.Name = "txtLastName";
            this.txtLastName.Size = new System.Drawing.Size(20, 20);
            this.txtLastName.TabIndex = 27;
            this.txtLastName.Text = "";
            // 
            // txtFirstName
            // 
            this.txtFirstName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFirstName.Location = new System.Drawing.Point(0, 24);
            this.txtFirstName.MaxLength = 100;
            this.txtFirstName.Name = "txtFirstName";
            this.txtFirstName.Size = new System.Drawing.Size(20, 20);
            this.txtFirstName.TabIndex = 28;
            this.txtFirstName.Text = "";
            // 
            // NaturalNamePicker
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.txtMiddleName);
            this.Controls.Add(this.txtLastName);
            this.Controls.Add(this.txtFirstName);
            this.Name = "NaturalNamePicker";
            this.Size = new System.Drawing.Size(24, 68);
            this.ResumeLayout(false);

        }
		#endregion

		#endregion
	}
	#endregion

    #region NaturalNameControls

    /// <summary>Класс предоставляющи интерфейс заполнения полей вывода информации.</summary>
    public class NaturalNameControls: INaturalNameControls
    {
        /// <summary>Поля ввода отчества физика.</summary>
        private TextBox   txtMiddleName;
        /// <summary>Поля ввода фамилии физика.</summary>
        private TextBox   txtLastName;
        /// <summary>Поля ввода имени физика.</summary>
        private TextBox   txtFirstName;
        /// <summary>
        /// Created once in Init. FreeEvents removes them with -=, which does nothing for a handler
        /// that is not attached, so calling FreeEvents twice or before InitEvents has no effect.
        /// </summary>
        private EventHandler HandlerForMiddleName;
        private EventHandler HandlerForLastName;
        private EventHandler HandlerForFirstName;

        /// <summary>Дефолтный конструктор.</summary>
        public NaturalNameControls()
        {

        }
        /// <summary>Конструктор с параметрами по умолчанию.</summary>
        /// <param name="txtFirstName">Поля ввода имени физика.</param>
        /// <param name="txtMiddleName">Поля ввода отчества физика.</param>
        /// <param name="txtLastName">Поля ввода фамилии физика.</param>
        public NaturalNameControls(TextBox txtFirstName, TextBox txtMiddleName, TextBox txtLastName)
        {
            Init(txtFirstName, txtMiddleName, txtLastName);
        }
        /// <summary>Инициализация класса полями для ввода информации.</summary>
        /// <param name="txtFirstName">Поля ввода имени физика.</param>
        /// <param name="txtMiddleName">Поля ввода отчества физика.</param>
        /// <param name="txtLastName">Поля ввода фамилии физика.</param>
        public void Init(TextBox txtFirstName, TextBox txtMiddleName, TextBox txtLastName)
        {
            // Parameter order is first, middle, last. Init ends by attaching the Enter handlers,
            // so callers that want them detached must call FreeEvents afterwards.
            this.txtMiddleName = txtMiddleName;
            this.txtLastName = txtLastName;
            this.txtFirstName = txtFirstName;
            HandlerForMiddleName = new EventHandler(middleName_Enter);
            HandlerForLastName = new EventHandler(lastName_Enter);
            HandlerForFirstName = new EventHandler(firstName_Enter);
            InitEvents();
        }

        /// <summary>Установка максимальной длинны для полей ввода по чекеру ограничений.</summary>
        /// <param name="c">Проверка ограничений</param>
        public void InitMaxLengthForControlsByChecker(NaturalPersonLengthFieldsChecker c)
        {
            // MaxLength limits typing only; text already in a box or set from code is not cut to
            // the new limit. Zero means the system maximum, and a negative value throws
            // ArgumentOutOfRangeException.
            this.txtMiddleName.MaxLength = c.MaxLength_MiddleName;
            this.txtLastName.MaxLength = c.MaxLength_LastName;
            this.txtFirstName.MaxLength = c.MaxLength_FirstName;
        }
        /// <summary>Инициализация событий для физика.</summary>
        public void InitEvents()
        {
            // Each call adds the handlers again without removing earlier ones.
            txtLastName.Enter += HandlerForLastName;
            txtFirstName.Enter += HandlerForFirstName;
            txtMiddleName.Enter += HandlerForMiddleName;
        }
        /// <summary>Очистка событий связаных с физиком.</summary>
        public void FreeEvents()
        {
            txtLastName.Enter   -= HandlerForLastName;
            txtFirstName.Enter  -= HandlerForFirstName;
            txtMiddleName.Enter -= HandlerForMiddleName;
        }
        /// <summary>Загрузка данных в поля ввода.</summary>
        /// <param name="np">Физик.</param>
        public void DataLoad(INaturalPerson np)
        {
            // A null name shows as an empty box, since TextBox.Text turns null into an empty
            // string.
            txtFirstName.Text = np.FirstName;
            txtMiddleName.Text = np.MiddleName;
            txtLastName.Text = np.LastName;
        }

        /// <summary>Загрузка данных.</summary>
        /// <param name="em">Номенклатурная еденица из которой мы грузим.</param>
        public void DataLoad(ISubject em)
        {
            // The branch follows em.Type, not em's runtime type. Any type that is not natural,
            // including one that is neither, takes the legal branch; if em then does not implement
            // ILegalPerson, the as cast gives null and the next line throws
            // NullReferenceException.
            if (typeof(INaturalPerson).IsAssignableFrom(em.Type))
            {
                INaturalPerson np = em as INaturalPerson;
                txtFirstName.Text = np.FirstName;
                txtMiddleName.Text = np.MiddleName;
                txtLastName.Text = np.LastName;
            }
            else
            {
                ILegalPerson lp = em as ILegalPerson;
                // Legal names go as full name into the surname box and short name into the
                // first-name box, with the patronymic cleared; with the default texts of
                // LabeledNameControl these are the rows labelled name and short name.
                txtFirstName.Text = lp.ShortName;
                txtLastName.Text = lp.Name;
                txtMiddleName.Text = "";
            }
        }

        /// <summary>Сохранение данных выбранных пользователем.</summary>
        /// <param name="np">Изменяемый элемент.</param>
        public void DataSave(INaturalPerson np)
        {
            // Text is saved as typed, without trimming; an empty box saves an empty string, never
            // null.
            np.FirstName = txtFirstName.Text;
            np.MiddleName = txtMiddleName.Text;
            np.LastName = txtLastName.Text;
        }

        /// <summary>ReadOnly.</summary>
        public bool ReadOnly
        {
            set
            {
                txtFirstName.ReadOnly  = value;
                txtMiddleName.ReadOnly = value;
                txtLastName.ReadOnly   = value;
            }
        }

        /// <summary>Обработчик события ввода в поле отчество.</summary>
        private void middleName_Enter(object sender, System.EventArgs e)
        {
            txtMiddleName.Focus();
        }
        /// <summary>Обработчик события ввода в поле фамилия.</summary>
        private void lastName_Enter(object sender, System.EventArgs e)
        {
            txtLastName.Focus();
        }

        /// <summary>Обработчик события ввода в поле имя.</summary>
        private void firstName_Enter(object sender, System.EventArgs e)
        {
            txtFirstName.FindForm();
        }
    }
    #endregion

    #region TypedNamePicker
    
	/// <summary>
	/// Предоставляет интерфейс действия с группой контролов отображения типа контрагента,
	/// единого имени, фамилии, имени и отчества
	/// </summary>
	public class TypedNamePicker : System.Windows.Forms.UserControl
	{
		/// <summary>Контрол предоставляющии интерфейс выбора одного имени, фамилии, имени и огчества.</summary>
		private NamePicker namePicker;
		/// <summary>Контрол предоставляющии интерфейс выбора типа контрагента.</summary>
		private Type emType;
		/// <summary>Используется функциями дизайнера.</summary>
		private System.ComponentModel.Container components = null;

        /// <summary>Дефолтный конструктор.</summary>
        public TypedNamePicker()
		{
			// Требуется для поддержки конструктора форм Windows.Forms
			InitializeComponent();
			// Within this namespace Type is the UI control class, which is why System.Type is
			// written out in full. Subscribing after InitializeComponent keeps the handler from
			// being cleared by the ChangeEvent = null assignment inside the type control's own
			// setup.
			emType.ChangeEvent+=new EventHandler(EntityType_Change);
		}

		/// <summary>Искусственное событие смена типа контрагента.</summary>
		private void EntityType_Change(object sender,System.EventArgs e)
		{
			// The name fields follow the radio selection as soon as the user changes it, before
			// anything is saved.
			namePicker.SetModeForType(emType.CurrentType);
		}

		#region Реализация системных методов формы

		/// <summary>Установка ресурсов.</summary>
		/// <param name="disposing">disposing</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		/// <summary>Текущий тип.</summary>
		public System.Type CurrentType
		{
			get
			{
				return emType.CurrentType;
			}
		}

		/// <summary>Загрузка данных.</summary>
		/// <param name="em">Номенклатурная единица из которо загружаем.</param>
		public void DataLoad(ISubject em)
		{
			// The type control goes first: its DataLoad sets CurrentType, which raises ChangeEvent
			// when the selection changes, and then locks the type choice. The name picker then
			// loads and sets its mode from the same subject.
			emType.DataLoad(em);
			namePicker.DataLoad(em);
		}

		/// <summary>Сохранение данных.</summary>
		/// <param name="em">Номенклатурная еденицы в которую сохраняем.</param>
		public void DataSave(ISubject em)
		{
			namePicker.DataSave(em);
		}

		/// <summary>Сохранение данных.</summary>
		/// <param name="lp">Юрик в который сохраняем.</param>
		/// <param name="np">Физик в который сохраняем.</param>
		public void DataSave(ILegalPerson lp, INaturalPerson np)
		{
            // The target is chosen by the current radio selection; the other argument is not
            // passed on and may be null.
            if (typeof(INaturalPerson).IsAssignableFrom(emType.CurrentType))
                namePicker.DataSave(np);
            else
                namePicker.DataSave(lp);
		}
        
		/// <summary>Сделать доступным поля для изменения или запретить поля для редактирования.</summary>
		public bool ReadOnly
		{
			set
			{
				// Setting false re-enables both radio buttons, so the user can change the type
				// again after a load locked it.
				namePicker.ReadOnly = value;
				emType.ReadOnly = value;
			}
		}

        #region Код, автоматически созданный конструктором форм Windows

        /// <summary>Инициализация дизайнфера.</summary>
        private void InitializeComponent()
		{ 
			this.namePicker = new NamePicker();
			this.emType = new Type();

			this.SuspendLayout();
			// 
			// namePicker
			// 
			this.namePicker.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.namePicker.Location = new System.Drawing.Point(0, 52);
			this.namePicker.Name = "namePicker";
			this.namePicker.Size = new System.Drawing.Size(288, 76);
			this.namePicker.TabIndex = 0;
			// 
			// emType
			// 
			this.emType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.emType.Location = new System.Drawing.Point(0, 4);
			this.emType.Name = "emType";
			this.emType.Size = new System.Drawing.Size(288, 48);
			this.emType.TabIndex = 1;
			// 
			// TypedNamePicker
			//
			this.Controls.Add(this.emType);
			this.Controls.Add(this.namePicker);
			this.Name = "TypedNamePicker";
			this.Size = new System.Drawing.Size(288, 128);
			this.ResumeLayout(false);

		}
        #endregion
    }
	#endregion

	#region TypedSimpleNamePicker
	
	/// <summary>
	/// Предоставляет интерфейс действия с группой контролов отображения типа контрагента,
	/// единого имени, фамилии, имени и отчества без заголовков
	/// </summary>
	public class TypedSimpleNamePicker : System.Windows.Forms.UserControl
	{
		/// <summary>Контрол предоставляющии интерфейс выбора типа контрагента.</summary>
		private SimpleType simpleType;
		/// <summary>Поля для отображения информации.</summary>
		private SimpleLabeledNameControls m_SimpleLabeledNameControls = new SimpleLabeledNameControls();
		/// <summary>Метка определения типа.</summary>
		private System.Windows.Forms.Label lType;
		/// <summary>Поле ввода.</summary>
		private System.Windows.Forms.TextBox txtName3;
		/// <summary>Поле ввода.</summary>
		private System.Windows.Forms.TextBox txtName2;
		/// <summary>Поле ввода.</summary>
		private System.Windows.Forms.TextBox txtName1;
		/// <summary>Метка определения третьего атрибута третье.</summary>
		private System.Windows.Forms.Label lName3;
		/// <summary>Метка определения третьего атрибута второе.</summary>
		private System.Windows.Forms.Label lName2;
		/// <summary>Метка определения третьего атрибута первое.</summary>
		private System.Windows.Forms.Label lName1;
		/// <summary>Используется функциями дизайнера.</summary>
		private System.ComponentModel.IContainer components = null;

        /// <summary>Дефолтный конструктор.</summary>
        public TypedSimpleNamePicker()
		{
			// Требуется для поддержки конструктора форм Windows.Forms
			InitializeComponent();
			// Boxes are passed in screen order, so with the default texts row one is name or
			// surname, row two short name or first name, row three addressee or patronymic. This
			// Init leaves both handler sets detached until a mode is chosen.
			m_SimpleLabeledNameControls.Init(lName1, this.txtName1, lName2, this.txtName2, lName3, this.txtName3);
			// Subscribed after the designer set ChangeEvent to null, so the initial natural
			// selection raises nothing and the labels show their designer texts until a type
			// change or DataLoad.
			simpleType.ChangeEvent+=new EventHandler(EntityType_Change);
		}

        /// <summary>Проинициализировать ограничения для полей.</summary>
        /// <param name="c">Класс проверяющий ограниич7ения.</param>
        public void InitMaxLengthForControlsByChecker(LengthFieldsChecker c)
        {
            // Only the natural limits apply at once; legal limits follow on the next switch to
            // legal mode.
            m_SimpleLabeledNameControls.InitMaxLengthForControlsByChecker(c);
        }

        /// <summary>Искусственное событие - смена типа контрагента.</summary>
        private void EntityType_Change(object sender,System.EventArgs e)
		{
			m_SimpleLabeledNameControls.SetModeForType(simpleType.CurrentType);
		}

		/// <summary>Текущий тип.</summary>
		public System.Type CurrentType
		{
			get
			{
				return simpleType.CurrentType;
			}
		}

		/// <summary>Загрузка данных.</summary>
		/// <param name="s">Номенклатурная еденица из которой гузим.</param>
		public void DataLoad(ISubject s)
		{
			// CurrentType is set first, raising ChangeEvent on a change and switching labels; then
			// the names load and the mode is set again from s. The type choice stays locked
			// afterwards.
			simpleType.DataLoad(s);
			m_SimpleLabeledNameControls.DataLoad(s);
		}

		/// <summary>Сохранение данных.</summary>
		/// <param name="s">Номенклатурная елинца в которую сохраняем.</param>
		public void DataSave(ISubject s)
		{
			// The target follows s.Type, not the radio selection.
			m_SimpleLabeledNameControls.DataSave(s);
		}

		/// <summary>ReadOnly.</summary>
		public bool ReadOnly
		{
			set
			{
                // Read-only leaves the checked radio button enabled and disables the other.
                simpleType.ReadOnly = value;
				m_SimpleLabeledNameControls.ReadOnly = value;
			}
		}

		#region Код, автоматически созданный конструктором форм Windows

		/// <summary>Освобождения ресурсов.</summary>
		/// <param name="disposing">Очищать ли ресурсы или нет</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
            this.lType = new System.Windows.Forms.Label();
            this.txtName3 = new System.Windows.Forms.TextBox();
            this.txtName2 = new System.Windows.Forms.TextBox();
            this.txtName1 = new System.Windows.Forms.TextBox();
            this.lName3 = new System.Windows.Forms.Label();
            this.lName2 = new System.Windows.Forms.Label();
            this.lName1 = new System.Windows.Forms.Label();
            this.simpleType = new SimpleType();
            this.SuspendLayout();
            // 
            // lType
            // 
            this.lType.AutoSize = true;
            this.lType.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lType.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lType.Location = new System.Drawing.Point(11, 9);
            this.lType.Name = "lType";
            this.lType.Size = new System.Drawing.Size(97, 13);
            this.lType.TabIndex = 50;
            this.lType.Text = "Тип контрагента:";
            // 
            // txtName3
            // 
            this.txtName3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName3.Location = new System.Drawing.Point(123, 85);
            this.txtName3.Name = "txtName3";
            this.txtName3.Size = new System.Drawing.Size(260, 20);
            this.txtName3.TabIndex = 66;
            // 
            // txtName2
            // 
            this.txtName2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName2.Location = new System.Drawing.Point(123, 61);
            this.txtName2.Name = "txtName2";
            this.txtName2.Size = new System.Drawing.Size(260, 20);
            this.txtName2.TabIndex = 65;
            // 
            // txtName1
            // 
            this.txtName1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName1.Location = new System.Drawing.Point(123, 38);
            this.txtName1.Name = "txtName1";
            this.txtName1.Size = new System.Drawing.Size(260, 20);
            this.txtName1.TabIndex = 64;
            // 
            // lName3
            // 
            this.lName3.AutoSize = true;
            this.lName3.Location = new System.Drawing.Point(7, 85);
            this.lName3.Name = "lName3";
            this.lName3.Size = new System.Drawing.Size(57, 13);
            this.lName3.TabIndex = 63;
            this.lName3.Text = "Отчество:";
            // 
            // lName2
            // 
            this.lName2.AutoSize = true;
            this.lName2.Location = new System.Drawing.Point(7, 61);
            this.lName2.Name = "lName2";
            this.lName2.Size = new System.Drawing.Size(32, 13);
            this.lName2.TabIndex = 62;
            this.lName2.Text = "Имя:";
            // 
            // lName1
            // 
            this.lName1.AutoSize = true;
            this.lName1.Location = new System.Drawing.Point(7, 38);
            this.lName1.Name = "lName1";
            this.lName1.Size = new System.Drawing.Size(59, 13);
            this.lName1.TabIndex = 61;
            this.lName1.Text = "Фамилия:";
            // 
            // simpleType
            // 
            this.simpleType.ChangeEvent = null;
            this.simpleType.CurrentType = typeof(INaturalPerson);
            this.simpleType.Location = new System.Drawing.Point(120, 5);
            this.simpleType.Name = "simpleType";
            this.simpleType.Size = new System.Drawing.Size(268, 24);
            this.simpleType.TabIndex = 49;
            // 
            // TypedSimpleNamePicker
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtName3);
            this.Controls.Add(this.txtName2);
            this.Controls.Add(this.txtName1);
            this.Controls.Add(this.lName3);
            this.Controls.Add(this.lName2);
            this.Controls.Add(this.lName1);
            this.Controls.Add(this.simpleType);
            this.Controls.Add(this.lType);
            this.MinimumSize = new System.Drawing.Size(387, 106);
            this.Name = "TypedSimpleNamePicker";
            this.Size = new System.Drawing.Size(387, 106);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
        #endregion
	}
    #endregion

    #region SimpleLabeledNameControls
    /// <summary>
    /// Предоставляет интерфейс действий с группой контролов для отображения имени, огчества и фамилии, вместе надписями к ним
    /// </summary>
    public class SimpleLabeledNameControls : LabeledNameControl
    {
        /// <summary>Установить режим юрика для контролов.</summary>
        public override void SetLegalPersonMode()
        {
            // Legal mode shows two labelled rows: label3 is hidden and LegalLabelText3 is not
            // used.
            NaturalNameControls m_NaturalNameControls = (NaturalNameControls)ctlsNaturalName;
            LegalNameControls m_LegalNameControls = (LegalNameControls)ctlsLegalName;

            m_NaturalNameControls.FreeEvents();
            m_LegalNameControls.InitEvents();
            m_LegalNameControls.isToVisible = false;
            label1.Text = LegalLabelText1;
            label2.Text = LegalLabelText2;
            label3.Visible = false;
            if (m_Checker != null)
                m_LegalNameControls.InitMaxLengthForControlsByChecker(m_Checker.legal_person_checker);
        }

        /// <summary>Установить режим физика для контролов.</summary>
        public override void SetNaturalPersonMode()
        {
            // Natural mode restores label3, which legal mode hides.
            NaturalNameControls m_NaturalNameControls = (NaturalNameControls)ctlsNaturalName;
            LegalNameControls m_LegalNameControls = (LegalNameControls)ctlsLegalName;

            m_NaturalNameControls.InitEvents();
            m_LegalNameControls.FreeEvents();
            m_LegalNameControls.isToVisible = true;
            label1.Text = NaturalLabelText1;
            label2.Text = NaturalLabelText2;
            label3.Visible = true;
            if (m_Checker != null)
                m_NaturalNameControls.InitMaxLengthForControlsByChecker(m_Checker.natural_person_checker);
        }
    }
    #endregion
}
