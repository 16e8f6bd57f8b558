/*
 * Puts a SimpleType inside a group box captioned with the counterparty type and passes
 * CurrentType, ChangeEvent, ReadOnly and DataLoad straight through to it. It keeps no state of its
 * own, so it reads and behaves like the inner SimpleType with a frame around it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Предоставляет интерфейс действия с контролами - типа субьекта.
	/// </summary>
	public class Type : System.Windows.Forms.UserControl, ITypeControl
	{
		/// <summary>Контрол типа контрагента.</summary>
		private	System.Windows.Forms.GroupBox groupCntrType;
		/// <summary>Контрол типа контрагента.</summary>
		private SimpleType simpleType;
		/// <summary>Используется функциями дизайнера.</summary>
		private System.ComponentModel.Container components = null;

		/// <summary>Дефолтный конструктор.</summary>
		public Type()
		{
			// The designer code starts the inner control on INaturalPerson with ChangeEvent set to
			// null, so handlers must be attached after construction.
			InitializeComponent();
		}

		/// <summary>Освобождения ресурсов.</summary>
		///  <param name="disposing">Очищать ли ресурсы или нет</param>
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
				return simpleType.CurrentType;
			}
			set
			{
				simpleType.CurrentType = value;
			}
		}

		/// <summary>Устанавка деиствия для события смены типа контрагента.</summary>
		public System.EventHandler ChangeEvent
		{
			get
			{
				return simpleType.ChangeEvent;
			}
			set
			{
				// Assigning here replaces every handler on the inner control, while += reads
				// through get and writes back through set, so it combines handlers.
				simpleType.ChangeEvent=value;
			}
		}

		/// <summary>ReadOnly.</summary>
		public bool ReadOnly
		{
			set
			{
				simpleType.ReadOnly = value;
			}
		}

        /// <summary>Загрузка данных.</summary>
        /// <param name="em">Номенклатурная еденица из которой мы производим загрузку данных.</param>
        public void DataLoad(ISubject em)
		{
			// The inner DataLoad also switches to read-only, so setting ReadOnly to false
			// afterwards is the only way to let the user change the type again.
			simpleType.DataLoad(em);
		}
        
        #region Код, автоматически созданный конструктором форм Windows

        /// <summary>Инициализация дизайнера.</summary>
        private void InitializeComponent()
		{ 
			this.groupCntrType = new System.Windows.Forms.GroupBox();
			this.simpleType = new SimpleType();
			this.groupCntrType.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupCntrType
			// 
			this.groupCntrType.Controls.Add(this.simpleType);
			this.groupCntrType.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupCntrType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupCntrType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.groupCntrType.Location = new System.Drawing.Point(0, 0);
			this.groupCntrType.Name = "groupCntrType";
			this.groupCntrType.Size = new System.Drawing.Size(288, 52);
			this.groupCntrType.TabIndex = 1;
			this.groupCntrType.TabStop = false;
			this.groupCntrType.Text = "Тип контрагента";
			// 
			// simpleType
			// 
			this.simpleType.ChangeEvent = null;
			this.simpleType.CurrentType = typeof(INaturalPerson);
            this.simpleType.Dock = System.Windows.Forms.DockStyle.Top;
			this.simpleType.Location = new System.Drawing.Point(3, 19);
			this.simpleType.Name = "simpleType";
			this.simpleType.Size = new System.Drawing.Size(282, 24);
			this.simpleType.TabIndex = 0;
			//
			// Type
			//
			this.Controls.Add(this.groupCntrType);
			this.Name = "Type";
			this.Size = new System.Drawing.Size(288, 52);
			this.groupCntrType.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
