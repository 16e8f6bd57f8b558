/*
 * Read-only panel describing the filter chosen in a FilterListControl. Once theFilterListControl
 * is set, selecting a filter runs DataLoad to fill the name and description, starting an edit
 * hides the panel, and loading filters shows it again.
 */
using System;
using System.Text;
using System.Windows.Forms;

using GARTARO.Filters.Core;

namespace GARTARO.Filters.GUI
{
	public class FilterDescriptionControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TextBox textBoxFilterDescription;
		private System.ComponentModel.Container components = null;
		NamedCustomDBFilter theFilter=null;
		private System.Windows.Forms.Label labelFilterType;
		private System.Windows.Forms.TextBox textFilterName;
		private System.Windows.Forms.Label labelFilterDescriptionHead;
		FilterListControl theListControl;
		
		public FilterDescriptionControl()
		{
			InitializeComponent();
			
			// Установка системных параметров
			this.textFilterName.ReadOnly = true;
			this.textBoxFilterDescription.ReadOnly=true;
			this.textBoxFilterDescription.Text=String.Empty;
		}

		/// <summary>
		/// Subscribes the three handlers; assigning twice subscribes them twice, so each event
		/// would run its handler twice.
		/// </summary>
		internal FilterListControl theFilterListControl
		{
			set 
			{
				theListControl = value;
				//	Добавление делегата события выбора фильтра из списка фильтров
				theListControl.FilterListSelectEvent+=new FilterListControl.FilterListSelectEventHandler(this.DataLoad);
				//	Добавление делегата события закрытия фильтра из списка фильтров
				theListControl.FilterListEditEvent+=new FilterListControl.FilterListEditEventHandler(this.CloseControl);
				//	Добавление делегата события появления контрола
				theListControl.LoadFiltersEvent+=new EventHandler(this.OnLoadFilters);
			}
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region ЗАГРУЗКА данных в контрол - DataLoad - Загрузка данных в контрол
		//============================================ ПОЛЕ ==================================================
		/// <summary>
		/// Загрузка данных в контрол
		/// </summary>
		public void DataLoad(System.Object sender, FilterListSelectEventArgs ea)
		{
			// A null filter leaves both boxes empty. System filters get a '*' prefix and the "
			// (системный фильтр)" suffix, so filter A shows as "*A (системный фильтр)". The
			// description is whatever PrepareDescription appends to sb.
			theFilter = ea.Filter;

			textFilterName.Text= (theFilter!=null)? theFilter.ToString() : String.Empty;

			if(ea.IsStandart==true)
			{
				labelFilterType.Text= "Системный фильтр";
				textFilterName.Text="*"+textFilterName.Text;
				textFilterName.Text+=" (системный фильтр)";
			}
			else
				labelFilterType.Text= "Пользовательский фильтр";

			StringBuilder sb = new StringBuilder();
			
			if (theFilter !=null)
				theFilter.PrepareDescription(sb);
			
			textBoxFilterDescription.Text= (theFilter!=null)? sb.ToString() : String.Empty;
			
			this.Enabled=true;
		}
		#endregion

		#region ЗАКРЫТИЕ ПАНЕЛИ - CloseControl - Закрытие контрола при переходе к редактированию фильтра
		//============================================ ПОЛЕ ==================================================
		/// <summary>
		/// Закрытие контрола при переходе к редактированию фильтра
		/// </summary>
		public void CloseControl(System.Object sender, FilterListEditEventArgs ea)
		{
			this.Visible=false;
			return;
		}
		#endregion


		/// <summary>
		/// Sizes the type label to its measured text plus 20 and places the name box from just
		/// right of it up to x=495. Example: text 120 wide gives a label of 140 and a box at x=145
		/// with width 350.
		/// </summary>
		private void VisibleFilterDescriptionHeaderLabel()
		{
			System.Drawing.Graphics graphics = this.CreateGraphics();

			System.Drawing.SizeF size_GR = graphics.MeasureString(labelFilterType.Text, labelFilterType.Font);
			graphics.Dispose();
			
			labelFilterType.Width=(int)size_GR.Width+20;

			textFilterName.Location=new System.Drawing.Point(5+labelFilterType.Width, textFilterName.Location.Y);
			textFilterName.Width = 495-textFilterName.Location.X;
		}

		#region Инициализация полей контрола - InitializeComponent
		private void InitializeComponent()
		{
			this.textBoxFilterDescription = new System.Windows.Forms.TextBox();
			this.labelFilterType = new System.Windows.Forms.Label();
			this.textFilterName = new System.Windows.Forms.TextBox();
			this.labelFilterDescriptionHead = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// textBoxFilterDescription
			// 
			this.textBoxFilterDescription.BackColor = System.Drawing.SystemColors.Control;
			this.textBoxFilterDescription.Enabled = false;
			this.textBoxFilterDescription.Location = new System.Drawing.Point(10, 80);
			this.textBoxFilterDescription.Multiline = true;
			this.textBoxFilterDescription.Name = "textBoxFilterDescription";
			this.textBoxFilterDescription.Size = new System.Drawing.Size(280, 304);
			this.textBoxFilterDescription.TabIndex = 8;
			this.textBoxFilterDescription.Text = "";
			// 
			// labelFilterType
			// 
			this.labelFilterType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.labelFilterType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelFilterType.Location = new System.Drawing.Point(10, 10);
			this.labelFilterType.Name = "labelFilterType";
			this.labelFilterType.Size = new System.Drawing.Size(203, 23);
			this.labelFilterType.TabIndex = 9;
			// 
			// textFilterName
			// 
			this.textFilterName.BackColor = System.Drawing.SystemColors.Control;
			this.textFilterName.Enabled = false;
			this.textFilterName.Location = new System.Drawing.Point(10, 33);
			this.textFilterName.Name = "textFilterName";
			this.textFilterName.Size = new System.Drawing.Size(280, 21);
			this.textFilterName.TabIndex = 10;
			this.textFilterName.Text = "";
			// 
			// labelFilterDescriptionHead
			// 
			this.labelFilterDescriptionHead.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.labelFilterDescriptionHead.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelFilterDescriptionHead.Location = new System.Drawing.Point(10, 63);
			this.labelFilterDescriptionHead.Name = "labelFilterDescriptionHead";
			this.labelFilterDescriptionHead.Size = new System.Drawing.Size(104, 24);
			this.labelFilterDescriptionHead.TabIndex = 11;
			this.labelFilterDescriptionHead.Text = "Условия фильтра:";
			// 
			// FilterDescriptionControl
			// 
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.Controls.Add(this.textFilterName);
			this.Controls.Add(this.labelFilterType);
			this.Controls.Add(this.textBoxFilterDescription);
			this.Controls.Add(this.labelFilterDescriptionHead);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterDescriptionControl";
			this.Size = new System.Drawing.Size(300, 400);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Shown when the list control loads filters, the reverse of CloseControl.
		/// </summary>
		public void OnLoadFilters(System.Object sender, EventArgs ea)
		{
			this.Visible = true;
		}

}
}
