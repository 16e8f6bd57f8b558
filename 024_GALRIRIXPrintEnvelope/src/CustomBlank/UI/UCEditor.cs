/*
 * Hosts a BlankEditor and hands its parts to the owner. AttachBlank creates the editor, docks it
 * to fill this control and passes it the blank and the images path. It then keeps the editor's two
 * custom blank views as Views, its BlankName control, and its two PageImage controls for
 * validation, and it forwards the editor's zoom-reset event. CurrentBlank, InitializeValidation
 * and ValidateControls use those stored parts, so AttachBlank must be called before them.
 * OnZoomReset is raised on resize, on load and when the editor raises its own zoom reset.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using log4net;

using OBVEVO.Common.CS;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	public class UCEditor : UserControl
	{
		protected static readonly ILog log = LogManager.GetLogger(typeof(UCEditor));

		private System.ComponentModel.IContainer components;

		private BlankName _ctrlBlankName;

		/// <summary>
		/// Filled in AttachBlank with the editor's two PageImage controls. Both validation loops
		/// cast every element to PageImage.
		/// </summary>
		private ArrayList _ImgControl = new ArrayList();
	

		public UCEditor()
		{
			InitializeComponent();
		}

		#region Component Designer generated code

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.BackColor = SystemColors.Control;
			this.Name = "UCEditor";
			this.Size = new Size(448, 336);
			this.Load += new EventHandler(UCEditor_Load);
		}

		#endregion

		#region members

    private IView[] _Views;
    // Главный элемент управления
    private BlankEditor m_BlankEditor;
    #endregion



    /// <summary>
    /// Both layouts stay suspended while the editor is added, attached and its parts are taken.
    /// Resuming this control with ResumeLayout(true) then applies the fill docking in one pass. The
    /// trace messages are logged at Error level.
    /// </summary>
    internal void AttachBlank(ICustomBlank blank, string imagesPath)
    {
      log.Error("AttachBlank {");

      SuspendLayout();

			m_BlankEditor = new BlankEditor();
			m_BlankEditor.SuspendLayout();

      m_BlankEditor.TraceControlStates();

      m_BlankEditor.Dock = DockStyle.Fill;

      m_BlankEditor.TraceControlStates();

			Controls.Add(m_BlankEditor); log.Error("Controls.Add(ne);"); m_BlankEditor.TraceControlStates();

			m_BlankEditor.AttachBlank(blank, imagesPath);
      m_BlankEditor.TraceControlStates();
    
			IList<IView> lst = new List<IView>();
      lst.Add(m_BlankEditor.customBlankView);
      lst.Add(m_BlankEditor.customBlankView2);

	

			// Views keeps this order: customBlankView first, then customBlankView2.
			_Views = Enumerable.ToArray<IView>(lst);


			m_BlankEditor.OnZoomReset += new EventHandler(ne_OnZoomReset);
			_ctrlBlankName = m_BlankEditor.blankName;
			
			_ImgControl.Add(m_BlankEditor.pageImage);
			_ImgControl.Add(m_BlankEditor.pageImage1);
			

      m_BlankEditor.ResumeLayout(false); log.Error("m_NotifyEditor.ResumeLayout(false);"); m_BlankEditor.TraceControlStates();
      log.Error("this.ResumeLayout(true);"); this.ResumeLayout(true);
      log.Error("AttachBlank }");
    }


    public ICustomBlank CurrentBlank
    {
      get
      {
        return m_BlankEditor.CurrentBlank;
      }
    }

    /// <summary>
    /// If AttachBlank has not run, m_BlankEditor is null and only the two bracketing log lines are
    /// written.
    /// </summary>
    public void TraceControlStates()
    {
      log.Error("TraceControlStates() {");
      if (m_BlankEditor != null)
      {
        m_BlankEditor.TraceControlStates();
      }
      log.Error("TraceControlStates() }");

    }

    public void InitializeValidation(EventHandler handler)
    {
			_ctrlBlankName.InitializeValidation(handler);

			foreach (PageImage pageImage in _ImgControl)
			{
				pageImage.InitializeValidation(handler);
			}
    }

		
		public void ValidateControls(ValidationContext validator, BlankName.NameAlreadyExists CheckIfNameAlreadyExists)
		{
			_ctrlBlankName.ValidateControls(validator, CheckIfNameAlreadyExists);

			foreach (PageImage pageImage in _ImgControl)
			{
				pageImage.ValidateControls(validator);
			}
		}

    public IEnumerable Views
    {
      get
      {
        return _Views;
      }
    }

    #region Events
    /// <summary>
    /// This control is always the sender, even when the event comes from the editor through
    /// ne_OnZoomReset.
    /// </summary>
    public event System.EventHandler OnZoomReset;
    protected override void OnResize(EventArgs e)
    {
      base.OnResize(e);
      RaiseOnZommReset();
    }

    private void RaiseOnZommReset()
    {
      if (OnZoomReset != null)
      {
        OnZoomReset(this, new EventArgs());
      }
    }
    #endregion


    private void ne_OnZoomReset(object sender, EventArgs e)
    {
      RaiseOnZommReset();
    }

    /// <summary>
    /// Ctrl+Z counts as pressed only when GetKeyState returns a negative value for both keys. A key
    /// press that arrives while both are held calls History.Instance.Rollback.
    /// </summary>
    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      base.OnKeyPress(e);
      if (CommonUtils.GetKeyState((int)Keys.ControlKey) < 0 &&
          CommonUtils.GetKeyState((int)Keys.Z) < 0)
      {
        History.Instance.Rollback();
      }
    }

    /// <summary>
    /// Raising the event on load gives listeners a zoom reset even when no resize follows.
    /// </summary>
    private void UCEditor_Load(object sender, EventArgs e)
    {
      RaiseOnZommReset();
    }


  }
}
