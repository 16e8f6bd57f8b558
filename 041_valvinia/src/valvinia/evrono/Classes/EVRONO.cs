/*
 * Implements IABEDO. It exposes static preview and check helpers that normalize the path and
 * delegate to Preview and CheckOwnFiles. Import, Export, Sign and SignManagers each create a new
 * FormEVRONO_Improved in mode 0, 1, 2 or 3, attach named JavaScript listeners and return the form
 * to the caller. The listener callbacks act on vf, which always holds the form created last, so
 * starting another operation redirects them to the new form.
 */
using valvinia.evrono.Classes;
using valvinia.evrono.Classes.Actions;
using valvinia.evrono.Forms;
using valvinia.evrono.Interfaces;
using valvinia.mod.evrono;
using log4net;
using log4net.Config;
using System;
using System.Windows.Forms;

namespace valvinia.evrono.Classes
{
    public class EVRONO : IABEDO
    {
        /// <summary>
        /// Shared by all callbacks. It is replaced each time one of the form-creating methods runs.
        /// </summary>
        private FormEVRONO_Improved vf;
        private static log4net.ILog _log
           = log4net.LogManager.GetLogger(typeof(EVRONO));
        private bool isLoad = false;
        private string XMLFullFilePath = "";
        /// <summary>
        /// The delegate held by this event at the moment a form is constructed is what that form
        /// receives. Because delegates are immutable, handlers added to data later are not seen by
        /// forms that already exist.
        /// </summary>
        public event valvinia.evrono.Interfaces.DataEvent data;

        public EVRONO(bool isLoad)
        {
            this.isLoad = isLoad;
        }

        /// <summary>
        /// The path passes through NormalizePath first, so on Windows Preview receives a path with
        /// the \\?\ prefix.
        /// </summary>
        public static byte[] FilePreview(string FileSrc)
        {
            return Preview.XMLDataImage(Utils.NormalizePath(FileSrc));
        }

        public static bool FileCheck(string FileSrc)
        {
            return CheckOwnFiles.Check(Utils.NormalizePath(FileSrc));
        }

        /// <summary>
        /// Import registers no cancel listener, unlike Export, Sign and SignManagers.
        /// </summary>
        public Form Import(string FileSrc, IMethod Связь_с_LORDATEC)
        {
            _log.Debug("Run form");
            FileSrc = Utils.NormalizePath(FileSrc);
            XMLFullFilePath = FileSrc;
            vf = new FormEVRONO_Improved(0, Связь_с_LORDATEC, data, isLoad);
            vf.SetXMLPath(XMLFullFilePath);
            _log.Debug("Init listeners");
            vf.AddListener("page_loaded", _isLoaded);
            vf.AddListener("page_error", _isError);
            vf.AddListener("send_to_pau", _isSave);
            return vf;
        }

        public Form Export(string FilePath, IMethod Связь_с_LORDATEC)
        {
            _log.Debug("Run form");
            FilePath = Utils.NormalizePath(FilePath);
            vf = new FormEVRONO_Improved(1, Связь_с_LORDATEC, data, isLoad);
            vf.SetXMLPath(FilePath);
            XMLFullFilePath = FilePath;
            _log.Debug("Init listeners");
            vf.AddListener("page_loaded", _isLoaded);
            vf.AddListener("page_error", _isError);
            vf.AddListener("send_to_pau", _isSave);
            vf.AddListener("cancel", _isCancel);
            return vf;
        }

        public Form Sign(IMethod Связь_с_LORDATEC)
        {
            // Same as the three-argument overload with no queue and no signer INN.
            return Sign(Связь_с_LORDATEC, null);
        }

        public Form Sign(IMethod Связь_с_LORDATEC, System.Collections.Generic.List<valvinia.evrono.Models.SignRequestItem> queue, string signerInn = null)
        {
            _log.Debug("Run sign form");
            vf = new FormEVRONO_Improved(2, Связь_с_LORDATEC, data, isLoad);
            // Called even when signerInn is null.
            vf.SetSignerInn(signerInn);
            if (queue != null)
                vf.SetSignQueue(queue);
            _log.Debug("Init sign listeners");
            vf.AddListener("sign_done", _isSignDone);
            vf.AddListener("cancel", _isCancel);
            return vf;
        }

        public Form SignManagers(IMethod Связь_с_LORDATEC, System.Collections.Generic.List<valvinia.evrono.Models.SignRequestItem> queue, System.Collections.Generic.List<valvinia.evrono.Models.ManagerSignInfo> managers)
        {
            _log.Debug("Run sign managers form");
            vf = new FormEVRONO_Improved(3, Связь_с_LORDATEC, data, isLoad);
            if (queue != null)
                vf.SetSignQueue(queue);
            if (managers != null)
                vf.SetManagers(managers);
            // Only cancel is listened for in this mode. No sign_done listener is attached here.
            _log.Debug("Init sign managers listeners");
            vf.AddListener("cancel", _isCancel);
            return vf;
        }

        private void _isLoaded(object data)
        {
            _log.Debug("Load data from js");
            // data.ToString() throws if the page sends null.
            vf.SetFormData(data.ToString());
        }

        private void _isError(object data)
        {
            _log.Debug("Error data");
            MessageBox.Show("Форма содержит ошибки, данные не будут учтены", "Ошибка формы", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Only logs. No data is written from this callback.
        /// </summary>
        private void _isSave(object data)
        {
            _log.Debug("Save data to PAU");
        }

        private void _isCancel(object data)
        {
            // Throws NullReferenceException if data is null, before the form is closed.
            _log.Debug("Cancel pressed, closing form: " + data.ToString());
            if (vf != null && !vf.IsDisposed)
            {
                // When called off the UI thread, the close is queued with BeginInvoke and runs
                // later; on the UI thread it happens at once.
                if (vf.InvokeRequired)
                {
                    vf.BeginInvoke(new Action(() => vf.Close()));
                }
                else
                {
                    vf.Close();
                }
            }
        }

        /// <summary>
        /// Same closing logic as _isCancel, triggered when signing reports completion.
        /// </summary>
        private void _isSignDone(object data)
        {
            _log.Debug("Sign done, closing form");
            if (vf != null && !vf.IsDisposed)
            {
                if (vf.InvokeRequired)
                {
                    vf.BeginInvoke(new Action(() => vf.Close()));
                }
                else
                {
                    vf.Close();
                }
            }
        }
    }
}
