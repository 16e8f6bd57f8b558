/*
 * Dialog that hosts a WebView2 container, loads the local work-calendar HTML page and hands the
 * IWorkCalendarExternal object to the page's script. The constructor that takes that object links
 * it back to this form through View, so it can show alerts and close the dialog.
 */
using System.Windows.Forms;
using System.Runtime.InteropServices;
using GARTARO.WebView2Adapter;
using OBVEVO.WebForms.Helpers;
using System.IO;
using System.Drawing;

namespace GARTARO.Data.CS.WorkCalendar.Forms
{
    [ComVisible(true)]
    public partial class FormWorkCalendar : Form
    {
        #region Properties

        private readonly IWorkCalendarExternal _external;
        private readonly string _htmlUri;
        #endregion

        #region Ctor

        /// <summary>
        /// Коструктор формы
        /// </summary>
        public FormWorkCalendar()
        {
            InitializeComponent();
            AdjustingFormSizeToCurrent();
        }

        /// <summary>
        /// Конструктор формы
        /// </summary>
        /// <param name="external">External</param>
        public FormWorkCalendar(IWorkCalendarExternal external)
            : this()
        {
            // The parameterless constructor leaves _external and _htmlUri null.
            _external = external;
            _external.View = this;
            _htmlUri = Path.Combine(PathHelper.FormsPath, "workCalendar.index.html");
        }

        /// <summary>
        /// Clamps the designer size of 620 x 842 to the primary screen's working area, so a working
        /// area 768 pixels high gives a height of 768. MinimumSize is lowered first because a form
        /// cannot be sized below it.
        /// </summary>
        private void AdjustingFormSizeToCurrent()
        {
            var screenRectangle = Screen.PrimaryScreen.WorkingArea;
            
            if (this.Height > screenRectangle.Height)
            {
                if (this.MinimumSize.Height > screenRectangle.Height)
                {
                    this.MinimumSize = new Size(this.MinimumSize.Width, screenRectangle.Height);
                }
                this.Height = screenRectangle.Height;
            }
            if (this.Width > screenRectangle.Width)
            {
                if (this.MinimumSize.Width > screenRectangle.Width)
                {
                    this.MinimumSize = new Size(screenRectangle.Width, this.MinimumSize.Height);
                }
                this.Width = screenRectangle.Width;
            }
        }

        #endregion

        #region Event handlers

        private void FormWorkCalendar_Load(object sender, System.EventArgs e)
        {
            // Assigned before Navigate so the object is already in place when the page loads.
            ucWebView2Container.ObjectForScriptng = _external;
            ucWebView2Container.Navigate(_htmlUri);
        }
        #endregion
    }
}
