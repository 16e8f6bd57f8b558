/*
 * Hosts the web page in a WebView2 container and hands it the IAddDocumentExternal bridge as its
 * scripting object. The constructor links the bridge back to this form through View, and Load
 * assigns the bridge and navigates to the page. InvokeScript lets the bridge's background
 * continuations call page functions: it marshals onto the UI thread and builds a quoted JavaScript
 * call.
 */
using GARTARO.FileStore.Forms.Interfaces;
using System;
using System.Linq;
using System.Windows.Forms;


namespace GARTARO.FileStore.Forms
{
    public partial class AddDocumentForm : Form, IWebForm
    {
        #region Поля и свойства

        /// <summary>
        /// Класс обработки внешних сообщений от представления
        /// </summary>
        private readonly IAddDocumentExternal _external;
        /// <summary>
        /// Путь к представлению
        /// </summary>
        private readonly string _webFormPath;

        /// <summary>
        /// Доменный объект документа в формате JSON
        /// </summary>
        public string ManagerDocumentJson;
        #endregion

        #region Методы

        public AddDocumentForm()
        {
            InitializeComponent();
            FixWindowSizeByScale();
        }

        private void FixWindowSizeByScale()
        {
            float dx = 1;
            float dy = 96;

            System.Drawing.Rectangle sSize;

            // Clamps the form to the primary screen's working area. For example, a form 1200 high
            // on a working area 1040 high becomes 1040 high.
            using (System.Drawing.Graphics graphics = this.CreateGraphics())
            {
                dx = graphics.DpiX / dy;
            }

            sSize = Screen.PrimaryScreen.WorkingArea;

            if (this.Height > sSize.Height)
            {
                // MinimumSize is lowered first, since a height below it would be raised back to
                // the minimum.
                if (this.MinimumSize.Height > sSize.Height)
                {
                    this.MinimumSize = new System.Drawing.Size(this.MinimumSize.Width, sSize.Height);
                }
                this.Height = sSize.Height;
            }
            if (this.Width > sSize.Width)
            {
                if (this.MinimumSize.Width > sSize.Width)
                {
                    this.MinimumSize = new System.Drawing.Size(sSize.Width, this.MinimumSize.Height);
                }
                this.Width = sSize.Width;
            }
        }

        /// <summary>
        /// конструктор формы
        /// </summary>
        /// <param name="external">Класс обработки внешних сообщений от представления</param>
        /// <param name="webFormPath">Путь к представлению</param>
        public AddDocumentForm(IAddDocumentExternal external, string webFormPath) : this()
        {
            _external = external;
            // Pointing the bridge at this form makes its DisableForm, EnableForm and script
            // callbacks act on this window.
            _external.View = this;
            _webFormPath = webFormPath;
        }

        private void AddDocumentForm_Load(object sender, EventArgs e)
        {
            // The scripting object is assigned before navigation, so it is already set when the
            // page starts loading.
            ucWebView2Container1.ObjectForScriptng = _external;
            ucWebView2Container1.Navigate(_webFormPath);
        }

        void IWebForm.Close() => this.Close();

        /// <summary>
        /// Метод вызывает JS функцию из представления
        /// </summary>
        /// <param name="script">Функция</param>
        /// <param name="args">Аргументы функции</param>
        public void InvokeScript(string script, params object[] args)
        {
            // Forwards only when called off the UI thread on a form that is not disposed, which
            // matches the bridges' continuations; a call made on the UI thread does nothing.
            if (!IsDisposed && InvokeRequired)
                Invoke(new InvokeScriptDelegate(InvokeScriptLocal), script, args);
        }   

        private void InvokeScriptLocal(string script, params object[] args)
        {
            // Each argument becomes a single-quoted string with quotes and line breaks escaped.
            // For example, ("id", "it's") becomes 'id', 'it\'s', so the script runs fn('id',
            // 'it\'s');
            string argsString = $"'{string.Join("', '", args.Select(t => t.ToString().Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n")))}'";
            string _script = string.Format("{0}({1});", script, argsString);
            // Nothing runs if the container's handle is not yet created.
            if (ucWebView2Container1.IsHandleCreated)
                ucWebView2Container1.InvokeScript(_script);
        }
        private delegate void InvokeScriptDelegate(string script, params object[] args);
        #endregion
    }
}
