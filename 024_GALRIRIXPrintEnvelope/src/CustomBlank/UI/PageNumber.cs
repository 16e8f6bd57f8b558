/*
 * Lists page numbers 1 to N for the blank shown by an IView and switches that view to the chosen
 * page. The list shows 1-based numbers, while AttachPage receives the 0-based index. Attach fills
 * the list and selects the first entry, which triggers AttachPage(0) through the change handler.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using OBVEVO.Common.CS;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Выбор номера отображаемой страницы бланка.
	/// </summary>
	public class PageNumber : System.Windows.Forms.UserControl
  {
    #region Controls
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.ComboBox cbPageNum;
    /// <summary>
		/// Обязательная переменная конструктора.
		/// </summary>
    private System.ComponentModel.Container components = null;
    #endregion
    /// <summary>
    /// Null until Attach; the control stays disabled on Load while it is unset.
    /// </summary>
    public IView _Blank;
    public PageNumber()
		{
			// Этот вызов является обязательным для конструктора Windows Form
			InitializeComponent();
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

    #region Component Designer generated code
    /// <summary>
    /// Требуемый метод для поддержки конструктора — не изменяйте 
    /// содержимое этого метода с помощью редактора кода.
    /// </summary>
    private void InitializeComponent()
    {
      this.label1 = new System.Windows.Forms.Label();
      this.cbPageNum = new System.Windows.Forms.ComboBox();
      this.SuspendLayout();
      // 
      // label1
      // 
      this.label1.AutoSize = true;
      this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
      this.label1.Location = new System.Drawing.Point(0, 4);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(61, 16);
      this.label1.TabIndex = 0;
      this.label1.Text = "Страница:";
      // 
      // cbPageNum
      // 
      this.cbPageNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cbPageNum.Location = new System.Drawing.Point(68, 0);
      this.cbPageNum.Name = "cbPageNum";
      this.cbPageNum.Size = new System.Drawing.Size(56, 21);
      this.cbPageNum.TabIndex = 1;
      this.cbPageNum.SelectedIndexChanged += new System.EventHandler(this.cbPageNum_SelectedIndexChanged);
      // 
      // PageNumber
      // 
      this.Controls.Add(this.cbPageNum);
      this.Controls.Add(this.label1);
      this.Name = "PageNumber";
      this.Size = new System.Drawing.Size(124, 24);
      this.Load += new System.EventHandler(this.PageNumber_Load);
      this.ResumeLayout(false);

    }
    #endregion
    /// <summary>
    /// Указать бланк для оторбражения и редактирования
    /// </summary>
    /// <param name="blank">
    /// интерфейс объекта показа.
    /// </param>
    public void Attach(IView blank)
    {
      _Blank = blank;

      // Clearing the items can report an index change with -1, which the handler ignores.
      cbPageNum.Items.Clear();
      for(int i = 1; i <= _Blank.CurrentBlank.Pages.Count; i++)
      {
        cbPageNum.Items.Add(i);
      }
      // Raises SelectedIndexChanged, so the view is switched to page 0 here.
      cbPageNum.SelectedIndex = 0;

      Enabled = true;
    }

    private void PageNumber_Load(object sender, System.EventArgs e)
    {
      Enabled = _Blank != null;
    }

    private void cbPageNum_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      // Ignores -1, which occurs when the list is empty or cleared.
      if(cbPageNum.SelectedIndex < 0) return;
      _Blank.AttachPage(cbPageNum.SelectedIndex);
    }
  }
}
