/*
 * Lets the user choose between a legal and a natural person with two radio buttons. CurrentType
 * maps the checked button to ILegalPerson or INaturalPerson and back. Every CheckedChanged from
 * either button goes through rbTypes_Changed to the ChangeEvent delegate. DataLoad selects the
 * subject's type and then locks the choice through ReadOnly.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI 
{
	#region SimpleType
	
	/// <summary>
	/// Предоставляет интерфейс действия с контролами - типа субьекта.
	/// </summary>
	public class SimpleType : System.Windows.Forms.UserControl, ITypeControl
	{
		/// <summary>RadioButton юрика.</summary>
		protected	RadioButton rbLegalPerson;
		/// <summary>RadioButton физика.</summary>
		protected	RadioButton rbNaturalPerson;
		/// <summary>Используется функциями дизайнера.</summary>
		private System.ComponentModel.Container components = null;
		/// <summary>Контейнер события сменения типа контрагента.</summary>
		private EventHandler changeEvent;

	public SimpleType()
		{
			// Требуется для поддержки конструктора форм Windows.Forms
			this.InitializeComponent();
		}

		/// <summary>
		/// Освободить все используемые ресурсы.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>Текущий тип.</summary>
		public System.Type CurrentType
		{
			get
			{
				// Only two values come out: a subject's concrete type is reduced to one of the two
				// interfaces, and anything not legal reads as natural.
				return rbLegalPerson.Checked?  typeof(ILegalPerson) : typeof(INaturalPerson);
			}
			set
			{
				System.Type type = value;
				// Any type not assignable to ILegalPerson, including a null value, selects the
				// natural person button.
				if(typeof(ILegalPerson).IsAssignableFrom(type))
				{
					// Each button whose Checked state actually changes raises CheckedChanged, so
					// switching the type can reach ChangeEvent twice, while re-setting the current
					// type raises nothing.
					rbLegalPerson.Checked   = true;
					rbNaturalPerson.Checked = false;
				}
				else
				{
					rbLegalPerson.Checked   = false;
					rbNaturalPerson.Checked = true;
				}
			}
		}

		/// <summary>Свойство для работы с событием смены типа контрагента.</summary>
		public EventHandler ChangeEvent
		{
			get
			{
				return changeEvent;
			}
			set
			{
				// Assigning replaces every handler; a caller's += goes through get and then set,
				// so it adds to the current delegate.
				changeEvent = value;
			}
		}

		/// <summary>Вспомогательный метод обработчика события.</summary>
		private void rbTypes_Changed(object sender,EventArgs e)
		{
			// With no handler attached, changes of the buttons are ignored.
			if(ChangeEvent!=null)
				ChangeEvent(sender,e);
		}

        /// <summary>Загрузка данных.</summary>
        /// <param name="em">Номенклатурная еденица из которой мы берем данные.</param>
        public void DataLoad(ISubject em)
		{
			// Sets the type before locking, because ReadOnly enables only the button that is
			// checked at that moment.
			CurrentType = em.Type;
			ReadOnly        = true;
		}


		#region Код, автоматически созданный конструктором форм Windows
		/// <summary>Инициализация дизайнфера.</summary>
		private void InitializeComponent()
		{
            this.rbLegalPerson = new System.Windows.Forms.RadioButton();
            this.rbNaturalPerson = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // rbLegalPerson
            // 
            this.rbLegalPerson.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.rbLegalPerson.AutoSize = true;
            this.rbLegalPerson.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.rbLegalPerson.Location = new System.Drawing.Point(148, 4);
            this.rbLegalPerson.Name = "rbLegalPerson";
            this.rbLegalPerson.Size = new System.Drawing.Size(160, 22);
            this.rbLegalPerson.TabIndex = 3;
            this.rbLegalPerson.TabStop = true;
            this.rbLegalPerson.Text = "Юридическое лицо";
            this.rbLegalPerson.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.rbLegalPerson.CheckedChanged += new System.EventHandler(this.rbTypes_Changed);
            // 
            // rbNaturalPerson
            // 
            this.rbNaturalPerson.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left));
            this.rbNaturalPerson.AutoSize = true;
            this.rbNaturalPerson.Checked = true;
            this.rbNaturalPerson.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.rbNaturalPerson.Location = new System.Drawing.Point(4, 4);
            this.rbNaturalPerson.Name = "rbNaturalPerson";
            this.rbNaturalPerson.Size = new System.Drawing.Size(150, 22);
            this.rbNaturalPerson.TabIndex = 2;
            this.rbNaturalPerson.TabStop = true;
            this.rbNaturalPerson.Text = "Физическое лицо";
            this.rbNaturalPerson.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.rbNaturalPerson.CheckedChanged += new System.EventHandler(this.rbTypes_Changed);
            // 
            // SimpleType
            // 
            this.Controls.Add(this.rbLegalPerson);
            this.Controls.Add(this.rbNaturalPerson);
            this.Name = "SimpleType";
            this.Size = new System.Drawing.Size(308, 24);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>ReadOnly.</summary>
        public bool ReadOnly
        {
            set
            {
                // Leaving read-only mode re-enables both buttons, whatever is checked.
                if(!value)
                {
                    rbLegalPerson.Enabled   =	true	;
                    rbNaturalPerson.Enabled	=	true	;
                }
                else
                {
                    // For a legal subject the legal button stays enabled and the natural one is
                    // disabled, so the type shows but can no longer be switched.
                    rbLegalPerson.Enabled   =	rbLegalPerson.Checked		;
                    rbNaturalPerson.Enabled	=	rbNaturalPerson.Checked	;
                }
            }
        }
    }
	#endregion
}
