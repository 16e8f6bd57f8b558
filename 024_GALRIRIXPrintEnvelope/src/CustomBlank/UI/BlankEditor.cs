/*
 * A user control for editing a blank with at most two pages, shown on two tabs. Each tab pairs a
 * View with a background-image picker and a field-properties panel. AttachBlank must run first: it
 * stores the blank, fills the type and page-count lists, shows or hides the second tab and binds
 * each existing page to its tab. After that, the field panels call back through IFielder, and
 * AddField/RemoveField change both the selected tab's view and that page's Fields list. Changing
 * the type builds a fresh template blank and attaches it, while changing the page count adds or
 * removes the second page in place.
 */
using System;
using System.Windows.Forms;
using log4net;
using Xceed.SmartUI;


namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
  /// <summary>
  /// Отображение свойств бланка.
  /// Отображение возможных полей бланка.
  /// Добавление полей в бланк.
  /// </summary>
  public class BlankEditor : System.Windows.Forms.UserControl, IFielder
  {
    /// <summary>
    /// Текущий редактируемый бланк.
    /// </summary>
    public ICustomBlank CurrentBlank
    {
      // Null until AttachBlank has been called.
      get { return Blank; }
    }

    private ICustomBlank Blank;

    protected static ILog log = LogManager.GetLogger(typeof(BlankEditor));
    /// <summary>
    /// Backing delegate for OnZoomReset. RaiseOnZommReset invokes it on tab switches and on
    /// resizes.
    /// </summary>
    private event System.EventHandler zoomResetHandler;
    private PageSize pageSize;
    public BlankName blankName;
    private System.Windows.Forms.TabControl tabControl1;
    private System.Windows.Forms.TabPage tabPage1;
    private System.Windows.Forms.TabPage tabPage2;
    private System.Windows.Forms.Panel pnContain;
    private EnvelopeFieldsProperties envelopeFieldsProperties;
    public PageImage pageImage;
    private System.Windows.Forms.Panel panelPage1View;
    /// <summary>
    /// customBlankView always shows page 0 (front tab) and customBlankView2 page 1 (back tab);
    /// AddField, RemoveField and InitPage rely on this pairing with tab indices 0 and 1.
    /// </summary>
    public View customBlankView;
    private System.Windows.Forms.Panel pnContain2;
    private EnvelopeFieldsProperties envelopeFieldsProperties1;
    public PageImage pageImage1;
    private System.Windows.Forms.Panel panelPage2View;
    public View customBlankView2;
    private System.Windows.Forms.ComboBox cbTypeBlank;
    private System.Windows.Forms.Label lblTypeBlank;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.ComboBox cbCountPages;
    private System.ComponentModel.Container components;

    /// <summary>
    /// Событие сброса полей видимости и захвата в контроле View.
    /// </summary>
    public event EventHandler OnZoomReset
    {
      add { zoomResetHandler += value; }
      remove { zoomResetHandler -= value; }
    }

    /// <summary>
    /// Конструктор класса
    /// </summary>
    public BlankEditor()
    {
      // InitializeComponent must come before TraceControlStates, which reads tabControl1 and the
      // tab pages; those fields are null until it runs.
      log.Error("NotifyEditor() {");
      InitializeComponent();
      TraceControlStates();
      blankName.Focus();      
      TraceControlStates();
      log.Error("NotifyEditor() }");      
    }
    /// <summary>
    /// Rebuilds the list from every code of ETypeBlank and selects the item whose Value equals the
    /// given type; if none matches, nothing is selected. Setting SelectedItem from code does not
    /// raise SelectionChangeCommitted, so this does not rebuild the blank.
    /// </summary>
    private void SetTypeBlank(ETypeBlank type)
    {
      cbTypeBlank.Items.Clear();
      TypeBlank typeBlank;
      foreach (string str in OBVEVO.Common.CS.DataMap.CodeAndDescriptionAttribute.GetCodes(typeof(ETypeBlank)))
      {
        typeBlank = new TypeBlank(str);
        cbTypeBlank.Items.Add(typeBlank);
        if(typeBlank.Value == (int)type)
          cbTypeBlank.SelectedItem = typeBlank;
      }
    }

    /// <summary>
    /// Offers only 1 and 2; any other count leaves the list with no selection.
    /// </summary>
    private void SetPages(int current_pages)
    {
      cbCountPages.Items.Clear();
      for(int i = 1; i <= 2; i++)
      {
        cbCountPages.Items.Add(i);
        if(current_pages == i)
          cbCountPages.SelectedItem = i;
      }
    }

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

    private void InitializeComponent()
    {
      this.tabControl1 = new System.Windows.Forms.TabControl();
      this.tabPage1 = new System.Windows.Forms.TabPage();
      this.pnContain = new System.Windows.Forms.Panel();
      this.panelPage1View = new System.Windows.Forms.Panel();
      this.tabPage2 = new System.Windows.Forms.TabPage();
      this.pnContain2 = new System.Windows.Forms.Panel();
      this.panelPage2View = new System.Windows.Forms.Panel();
      this.cbTypeBlank = new System.Windows.Forms.ComboBox();
      this.lblTypeBlank = new System.Windows.Forms.Label();
      this.label1 = new System.Windows.Forms.Label();
      this.cbCountPages = new System.Windows.Forms.ComboBox();
      this.pageSize = new GALRIRIX.PrintEnvelope.CustomBlank.UI.PageSize();
      this.envelopeFieldsProperties = new GALRIRIX.PrintEnvelope.CustomBlank.UI.EnvelopeFieldsProperties();
      this.pageImage = new GALRIRIX.PrintEnvelope.CustomBlank.UI.PageImage();
      this.customBlankView = new GALRIRIX.PrintEnvelope.CustomBlank.UI.View();
      this.envelopeFieldsProperties1 = new GALRIRIX.PrintEnvelope.CustomBlank.UI.EnvelopeFieldsProperties();
      this.pageImage1 = new GALRIRIX.PrintEnvelope.CustomBlank.UI.PageImage();
      this.customBlankView2 = new GALRIRIX.PrintEnvelope.CustomBlank.UI.View();
      this.blankName = new GALRIRIX.PrintEnvelope.CustomBlank.UI.BlankName();
      this.tabControl1.SuspendLayout();
      this.tabPage1.SuspendLayout();
      this.pnContain.SuspendLayout();
      this.panelPage1View.SuspendLayout();
      this.tabPage2.SuspendLayout();
      this.pnContain2.SuspendLayout();
      this.panelPage2View.SuspendLayout();
      this.SuspendLayout();
      // 
      // tabControl1
      // 
      this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.tabControl1.Controls.Add(this.tabPage1);
      this.tabControl1.Controls.Add(this.tabPage2);
      this.tabControl1.Location = new System.Drawing.Point(0, 56);
      this.tabControl1.Name = "tabControl1";
      this.tabControl1.SelectedIndex = 0;
      this.tabControl1.Size = new System.Drawing.Size(660, 446);
      this.tabControl1.TabIndex = 2;
      this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
      // 
      // tabPage1
      // 
      this.tabPage1.Controls.Add(this.pnContain);
      this.tabPage1.Location = new System.Drawing.Point(4, 22);
      this.tabPage1.Name = "tabPage1";
      this.tabPage1.Size = new System.Drawing.Size(652, 420);
      this.tabPage1.TabIndex = 0;
      this.tabPage1.Text = "Лицевая сторона";
      // 
      // pnContain
      // 
      this.pnContain.Controls.Add(this.envelopeFieldsProperties);
      this.pnContain.Controls.Add(this.pageImage);
      this.pnContain.Controls.Add(this.panelPage1View);
      this.pnContain.Dock = System.Windows.Forms.DockStyle.Fill;
      this.pnContain.Location = new System.Drawing.Point(0, 0);
      this.pnContain.Name = "pnContain";
      this.pnContain.Size = new System.Drawing.Size(652, 420);
      this.pnContain.TabIndex = 0;
      // 
      // panelPage1View
      // 
      this.panelPage1View.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.panelPage1View.AutoScroll = true;
      this.panelPage1View.BackColor = System.Drawing.SystemColors.ControlDarkDark;
      this.panelPage1View.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.panelPage1View.Controls.Add(this.customBlankView);
      this.panelPage1View.Location = new System.Drawing.Point(3, 27);
      this.panelPage1View.Name = "panelPage1View";
      this.panelPage1View.Size = new System.Drawing.Size(396, 388);
      this.panelPage1View.TabIndex = 19;
      this.panelPage1View.Resize += new System.EventHandler(this.panelPage1View_Resize);
      // 
      // tabPage2
      // 
      this.tabPage2.Controls.Add(this.pnContain2);
      this.tabPage2.Location = new System.Drawing.Point(4, 22);
      this.tabPage2.Name = "tabPage2";
      this.tabPage2.Size = new System.Drawing.Size(652, 420);
      this.tabPage2.TabIndex = 1;
      this.tabPage2.Text = "Оборотная сторона";
      // 
      // pnContain2
      // 
      this.pnContain2.Controls.Add(this.envelopeFieldsProperties1);
      this.pnContain2.Controls.Add(this.pageImage1);
      this.pnContain2.Controls.Add(this.panelPage2View);
      this.pnContain2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.pnContain2.Location = new System.Drawing.Point(0, 0);
      this.pnContain2.Name = "pnContain2";
      this.pnContain2.Size = new System.Drawing.Size(652, 420);
      this.pnContain2.TabIndex = 0;
      // 
      // panelPage2View
      // 
      this.panelPage2View.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.panelPage2View.AutoScroll = true;
      this.panelPage2View.BackColor = System.Drawing.SystemColors.ControlDarkDark;
      this.panelPage2View.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.panelPage2View.Controls.Add(this.customBlankView2);
      this.panelPage2View.Location = new System.Drawing.Point(3, 27);
      this.panelPage2View.Name = "panelPage2View";
      this.panelPage2View.Size = new System.Drawing.Size(396, 388);
      this.panelPage2View.TabIndex = 22;
      this.panelPage2View.Resize += new System.EventHandler(this.panelPage1View_Resize);
      // 
      // cbTypeBlank
      // 
      this.cbTypeBlank.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.cbTypeBlank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cbTypeBlank.FormattingEnabled = true;
      this.cbTypeBlank.Location = new System.Drawing.Point(116, 29);
      this.cbTypeBlank.Name = "cbTypeBlank";
      this.cbTypeBlank.Size = new System.Drawing.Size(101, 21);
      this.cbTypeBlank.TabIndex = 13;
      this.cbTypeBlank.SelectionChangeCommitted += new System.EventHandler(this.cbTypeBlank_SelectionChangeCommitted);
      // 
      // lblTypeBlank
      // 
      this.lblTypeBlank.AutoSize = true;
      this.lblTypeBlank.Location = new System.Drawing.Point(4, 32);
      this.lblTypeBlank.Name = "lblTypeBlank";
      this.lblTypeBlank.Size = new System.Drawing.Size(26, 13);
      this.lblTypeBlank.TabIndex = 12;
      this.lblTypeBlank.Text = "Тип";
      // 
      // label1
      // 
      this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.label1.AutoSize = true;
      this.label1.Location = new System.Drawing.Point(231, 33);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(110, 13);
      this.label1.TabIndex = 14;
      this.label1.Text = "Количество страниц";
      // 
      // cbCountPages
      // 
      this.cbCountPages.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.cbCountPages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cbCountPages.FormattingEnabled = true;
      this.cbCountPages.Location = new System.Drawing.Point(347, 29);
      this.cbCountPages.Name = "cbCountPages";
      this.cbCountPages.Size = new System.Drawing.Size(117, 21);
      this.cbCountPages.TabIndex = 15;
      this.cbCountPages.SelectionChangeCommitted += new System.EventHandler(this.cbCountPages_SelectionChangeCommitted);
      // 
      // pageSize
      // 
      this.pageSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.pageSize.Location = new System.Drawing.Point(516, -4);
      this.pageSize.Name = "pageSize";
      this.pageSize.Size = new System.Drawing.Size(146, 50);
      this.pageSize.TabIndex = 1;
      // 
      // envelopeFieldsProperties
      // 
      this.envelopeFieldsProperties.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.envelopeFieldsProperties.Fielder = null;
      this.envelopeFieldsProperties.Location = new System.Drawing.Point(401, 27);
      this.envelopeFieldsProperties.Name = "envelopeFieldsProperties";
      this.envelopeFieldsProperties.Size = new System.Drawing.Size(250, 394);
      this.envelopeFieldsProperties.Specification = null;
      this.envelopeFieldsProperties.TabIndex = 18;
      this.envelopeFieldsProperties.Resize += new System.EventHandler(this.panelPage1View_Resize);
      // 
      // pageImage
      // 
      this.pageImage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.pageImage.Location = new System.Drawing.Point(1, -1);
      this.pageImage.Name = "pageImage";
      this.pageImage.Size = new System.Drawing.Size(394, 28);
      this.pageImage.TabIndex = 17;
      this.pageImage.Resize += new System.EventHandler(this.panelPage1View_Resize);
      // 
      // customBlankView
      // 
      this.customBlankView.BackColor = System.Drawing.Color.White;
      this.customBlankView.CurrentBlank = null;
      this.customBlankView.CurrentImage = null;
      this.customBlankView.CurrentPage = null;
      this.customBlankView.CurrentSpecification = null;
      this.customBlankView.Location = new System.Drawing.Point(6, 8);
      this.customBlankView.Name = "customBlankView";
      this.customBlankView.Size = new System.Drawing.Size(424, 176);
      this.customBlankView.TabIndex = 16;
      this.customBlankView.TabStop = false;
      // 
      // envelopeFieldsProperties1
      // 
      this.envelopeFieldsProperties1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.envelopeFieldsProperties1.Fielder = null;
      this.envelopeFieldsProperties1.Location = new System.Drawing.Point(401, 27);
      this.envelopeFieldsProperties1.Name = "envelopeFieldsProperties1";
      this.envelopeFieldsProperties1.Size = new System.Drawing.Size(250, 394);
      this.envelopeFieldsProperties1.Specification = null;
      this.envelopeFieldsProperties1.TabIndex = 21;
      this.envelopeFieldsProperties1.Resize += new System.EventHandler(this.panelPage1View_Resize);
      // 
      // pageImage1
      // 
      this.pageImage1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.pageImage1.Location = new System.Drawing.Point(1, -1);
      this.pageImage1.Name = "pageImage1";
      this.pageImage1.Size = new System.Drawing.Size(394, 28);
      this.pageImage1.TabIndex = 20;
      // 
      // customBlankView2
      // 
      this.customBlankView2.BackColor = System.Drawing.Color.White;
      this.customBlankView2.CurrentBlank = null;
      this.customBlankView2.CurrentImage = null;
      this.customBlankView2.CurrentPage = null;
      this.customBlankView2.CurrentSpecification = null;
      this.customBlankView2.Location = new System.Drawing.Point(6, 8);
      this.customBlankView2.Name = "customBlankView2";
      this.customBlankView2.Size = new System.Drawing.Size(424, 176);
      this.customBlankView2.TabIndex = 0;
      // 
      // blankName
      // 
      this.blankName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right)));
      this.blankName.Location = new System.Drawing.Point(4, -2);
      this.blankName.Name = "blankName";
      this.blankName.Size = new System.Drawing.Size(464, 24);
      this.blankName.TabIndex = 0;
      // 
      // BlankEditor
      // 
      this.AutoScroll = true;
      this.AutoScrollMinSize = new System.Drawing.Size(600, 400);
      this.Controls.Add(this.cbCountPages);
      this.Controls.Add(this.label1);
      this.Controls.Add(this.cbTypeBlank);
      this.Controls.Add(this.lblTypeBlank);
      this.Controls.Add(this.pageSize);
      this.Controls.Add(this.tabControl1);
      this.Controls.Add(this.blankName);
      this.Name = "BlankEditor";
      this.Size = new System.Drawing.Size(664, 504);
      this.Load += new System.EventHandler(this.NotifyEditor_Load);
      this.tabControl1.ResumeLayout(false);
      this.tabPage1.ResumeLayout(false);
      this.pnContain.ResumeLayout(false);
      this.panelPage1View.ResumeLayout(false);
      this.tabPage2.ResumeLayout(false);
      this.pnContain2.ResumeLayout(false);
      this.panelPage2View.ResumeLayout(false);
      this.ResumeLayout(false);
      this.PerformLayout();

    }

    /// <summary>
    /// Clears the selected specification before refreshing, so the panel starts with no field
    /// chosen for the newly attached page.
    /// </summary>
    private void UpdateControlFieldsProperties(EnvelopeFieldsProperties efp)
    {
      efp.Specification = null;
      efp.UpdateControl();
    }

    /// <summary>
    /// Binds one tab to page index_page of Blank: view first, then the image picker and field panel
    /// that read from that view. Fielder = this routes the panel's add and remove requests back to
    /// AddField/RemoveField. Indices other than 0 and 1 do nothing.
    /// </summary>
    private void InitPage(int index_page, string imgPath)
    {
      if(index_page == 0)
      {
        customBlankView.Attach(Blank);
        customBlankView.AttachPage(0);
        pageImage.Attach(customBlankView, imgPath);
        UpdateControlFieldsProperties(envelopeFieldsProperties);
        envelopeFieldsProperties.Attach(customBlankView);
        envelopeFieldsProperties.Fielder = this;
      }
      else if(index_page == 1)
      {
        UpdateControlFieldsProperties(envelopeFieldsProperties1);
        customBlankView2.Attach(Blank);
        customBlankView2.AttachPage(1);
        pageImage1.Attach(customBlankView2, imgPath);
        envelopeFieldsProperties1.Attach(customBlankView2);
        envelopeFieldsProperties1.Fielder = this;
      }    
    }

    /// <summary>
    /// The selected tab decides both the view and the page that receive the field; for example,
    /// with tab 1 selected, customBlankView2 draws it and Pages[1].Fields stores it. Requires an
    /// attached blank with a page at that index.
    /// </summary>
    public void AddField(IFieldSpecification specification)
    {
      switch(tabControl1.SelectedIndex)
      {
        case 0:
          customBlankView.AddField(specification);
          break;
        case 1:
          customBlankView2.AddField(specification);
          break;
      }

      (Blank.Pages[tabControl1.SelectedIndex] as IPageSpecification).Fields.Add(specification);
    }

    /// <summary>
    /// Mirrors AddField: removes the field from the selected tab's view and from the same page of
    /// Blank.
    /// </summary>
    public void RemoveField(IFieldSpecification specification)
    {
      switch(tabControl1.SelectedIndex)
      {
        case 0:
          customBlankView.RemoveField(specification);
          break;
        case 1:
          customBlankView2.RemoveField(specification);
          break;
      }
      //Удалить спецификацию из массива полей.
      (Blank.Pages[tabControl1.SelectedIndex] as IPageSpecification).Fields.Remove(specification);
    }
    
    /// <summary>
    /// Указать бланк для оторбражения и редактирования.
    /// </summary>
    /// <param name="blank">
    /// Бланк для оторбражения и редактирования.
    /// </param>
    public void AttachBlank(ICustomBlank blank, string imgPath)
    {
      log.Error("AttachBlank {");
      TraceControlStates();

      // Layout stays suspended while tabs are shown or hidden and views are rebound, so the
      // control lays out once at the end.
      this.tabPage1.SuspendLayout();
      this.tabPage2.SuspendLayout();
      this.tabControl1.SuspendLayout();
      this.SuspendLayout();

      // Blank must be set before SetVisiblePages and InitPage, which both read it.
      Blank = blank;
      SetTypeBlank(blank.TypeBlank);
      SetPages(blank.Pages.Count);
      // Passed the blank's own page count, so neither the add branch nor the remove branch in
      // SetVisiblePages fires; only the second tab's visibility changes.
      SetVisiblePages(blank.Pages.Count);

      InitPage(0, imgPath);
      // A one-page blank leaves customBlankView2 holding whatever page it had before.
      // SetVisiblePages reuses that page only if it belongs to this blank.
      if(blank.Pages.Count == 2)
      {
        InitPage(1, imgPath);
      }
      // The size and name editors are bound to the front view only.
      pageSize.Attach(customBlankView);
      blankName.Attach(customBlankView);

      this.tabPage1.ResumeLayout();
      this.tabPage2.ResumeLayout();
      this.tabControl1.ResumeLayout();
      this.ResumeLayout(false);

      TraceControlStates();
      log.Error("AttachBlank }");
    }

    public void TraceControlStates()
    {
      log.Error("  TraceControlStates() {");
      log.ErrorFormat("    Size={0}", this.Size);
      log.ErrorFormat("    tabControl1.Size={0}", tabControl1.Size);
      log.ErrorFormat("    tabPage1.Size={0}", tabPage1.Size);
      log.ErrorFormat("    tabPage2.Size={0}", tabPage2.Size);
      log.Error("  TraceControlStates() }");
    }

    /// <summary>
    /// With no subscribers, the delegate is null, so nothing is raised.
    /// </summary>
    private void RaiseOnZommReset()
    {
      if (zoomResetHandler != null)
        zoomResetHandler(this, new System.EventArgs());
    }

    private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      RaiseOnZommReset();
    }

    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      base.OnKeyPress (e);

      // Codes 17 and 90 are tested as Ctrl and Z; a negative result is treated as the key being
      // held, and the shared History is rolled back.
      if (CommonUtils.GetKeyState(17 /* Ctrl */) < 0 && CommonUtils.GetKeyState(90 /* Z */) < 0)
      {
        History.Instance.Rollback();
      }
    }

		private void NotifyEditor_Load(object sender, System.EventArgs e)
		{
      blankName.Select();
		}

    /// <summary>
    /// Shared handler for resizes of both view panels and of the controls wired to it in
    /// InitializeComponent.
    /// </summary>
    private void panelPage1View_Resize(object sender, System.EventArgs e)
		{
			RaiseOnZommReset();
		}

    /// <summary>
    /// Replaces the whole blank with a new template of the chosen type and no image folder.
    /// TypeBlank is written after AttachBlank, so the list selection during attach comes from the
    /// template's own type. Other values leave the blank unchanged.
    /// </summary>
    private void cbTypeBlank_SelectionChangeCommitted(object sender, System.EventArgs e)
    {
      TypeBlank type_blank = cbTypeBlank.SelectedItem as TypeBlank;
      if(type_blank == null)
        return;
      switch(type_blank.Value)
      {
        case (int)ETypeBlank.Letter:
          AttachBlank(Templates.BuildEnvelopeBlank(2), string.Empty);
          Blank.TypeBlank = ETypeBlank.Letter;
          break;
        case (int)ETypeBlank.Notify:
          AttachBlank(Templates.BuildNotifyBlank(), string.Empty);
          Blank.TypeBlank = ETypeBlank.Notify;
          break;
      }
    }

    private void cbCountPages_SelectionChangeCommitted(object sender, System.EventArgs e)
    {
      if(cbCountPages.SelectedItem == null)
        return;

      int page_count = (int)cbCountPages.SelectedItem;
      SetVisiblePages(page_count);
    }

    /// <summary>
    /// Setting tabPage2.Parent to null removes the back tab from the TabControl; setting it back
    /// re-adds it as the last tab.
    /// </summary>
    private void SetVisiblePages(int count_pages)
    {
      bool init = false;
      tabPage2.Parent = count_pages == 2 ? tabControl1:null;

      // When growing to two pages, the page still held by customBlankView2 for this blank is
      // reused. Otherwise a template page for the current type is built.
      if(count_pages == 2 && Blank.Pages.Count == 1)
      {
        // A page is reused only if customBlankView2 still shows this same blank; a page from an
        // earlier blank is ignored.
        IPageSpecification page = customBlankView2.CurrentBlank == Blank ? customBlankView2.CurrentPage : null;
        if(page == null)
        {
          init = true;
          if(Blank.TypeBlank == ETypeBlank.Letter)
            page = Templates.GetEnvelopePage();
          else if(Blank.TypeBlank == ETypeBlank.Notify)
            page = Templates.GetNotifyPage();
        }
        Blank.Pages.Add(page);

        // A reused page is already bound to customBlankView2, so only a freshly built template
        // page needs InitPage.
        if(init)
        {
          InitPage(1, string.Empty);
        }
      }
      else if(count_pages == 1 && Blank.Pages.Count == 2)
      {
        // Drops the page from the blank only. customBlankView2 keeps showing it, which is what the
        // reuse branch above relies on when the count goes back to 2.
        Blank.Pages.RemoveAt(1);
      }
    }
  }
}
