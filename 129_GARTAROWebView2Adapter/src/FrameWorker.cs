using Microsoft.Web.WebView2.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Контролер для взаимодействия с HTML фреймами
    /// </summary>
    public class FrameWorker : IDisposable
    {
        /// <summary>
        /// Set to null by Dispose. Every frame call goes through IsFrameDestroyed first, which
        /// treats null as destroyed.
        /// </summary>
        private CoreWebView2Frame _frame;
        /// <summary>
        /// May be null. Script execution then throws NotSupportedException, because scripts are run
        /// through the form's UI thread.
        /// </summary>
        private Form _form;
        /// <summary>
        /// Names registered through this worker, so they can be replaced or removed from the frame
        /// on Dispose.
        /// </summary>
        private readonly Dictionary<string, object> _hostObjects = new Dictionary<string, object>();
        /// <summary>
        /// Имя фрейма
        /// </summary>
        public string FrameName { get; private set; }
        /// <summary>
        /// Признак активности контролера
        /// </summary>
        public bool IsDisposed { get; private set; }

        /// <summary>
        /// Created only inside the library. FrameName is copied once, so it stays readable after
        /// the frame is gone.
        /// </summary>
        internal FrameWorker(CoreWebView2Frame frame, Form form)
        {
            _frame = frame;
            _form = form;
            FrameName = frame.Name;
        }
        /// <summary>
        /// Добавление объекта для обращения к нему из javascript
        /// </summary>
        /// <param name="name">Имя объекта для обращения из javascript</param>
        /// <param name="rawObject">Ссылка на объект</param>
        /// <param name="origins">Список ссылок для страниц, куда будет проброшен объект</param>
        public void AddHostObjectToScript(string name, object rawObject, IEnumerable<Uri> origins)
        {
            ThrowIfObjectDisposed();
            // A name already registered is removed from the frame first, so adding the same name
            // again replaces the old object.
            if (_hostObjects.ContainsKey(name) && !IsFrameDestroyed())
            {
                _frame.RemoveHostObjectFromScript(name);
                _hostObjects.Remove(name);
            }
            var validOrigins = GetValidOrigins(origins);
            if (!IsFrameDestroyed())
            {
                try
                {
                    // If the frame is already destroyed, nothing is registered and the call
                    // returns silently.
                    _frame.AddHostObjectToScript(name, rawObject, validOrigins);
                }
                catch (ArgumentException e)
                {
                    // Turns the WebView2 argument error into a more specific Russian message. If
                    // no specific cause is found, the original exception is rethrown.
                    HandleArgumentException(rawObject, origins.Select(o => o.ToString()), e);
                    throw;//не должно обрабатываться потребителем и поэтому снова отправляется вверх
                }
                // Recorded only after the frame accepted the object, so a failed add leaves the
                // dictionary as it was.
                _hostObjects.Add(name, rawObject);
            }
        }
        /// <summary>
        /// Получение списка ссылок на источники (схема и хост) для проброса объекта
        /// </summary>
        /// <param name="srcOrigins">Список ссылок для страниц, куда будет проброшен объект</param>
        public IEnumerable<string> GetValidOrigins(IEnumerable<Uri> srcOrigins)
        {
            List<string> res = new List<string>();
            bool fileInc = false;
            // Null or empty input gives an empty list.
            if (srcOrigins != null && Enumerable.Any(srcOrigins))
            {
                foreach (var src in srcOrigins)
                {
                    if (src.IsFile && !fileInc)
                    {
                        res.Add(GetOriginUrl(src));
                    }
                    else if (!src.IsFile)
                    {
                        res.Add(GetOriginUrl(src));
                    }

                }
            }
            return res;
        }
        private string GetOriginUrl(Uri uri)
        {
            if (uri.IsFile)
            {
                return "file://";
            }
            else
            {
                // Path and query are dropped; scheme, host and a non-default port are kept.
                return $"{uri.Scheme}://{uri.Authority}";
            }
        }
        private void HandleArgumentException(object rawObject, IEnumerable<string> origins, ArgumentException innerException)
        {
            if (rawObject != null)
            {
                var classType = rawObject.GetType();
                // Checks only that the attribute is declared on the type itself, not inherited,
                // and does not read its value.
                if (classType.GetCustomAttributes(typeof(ComVisibleAttribute), false).Length == 0)
                {
                    throw new ArgumentException("Хост объект должен содержать атрибут [ComVisible(true)].", innerException);
                }
            }
            var originsArray = origins.ToArray();
            for (int i = 0; i < originsArray.Length; i++)
            {
                if (originsArray[i] == null)
                {
                    throw new ArgumentException($"Ошибка в ссылке Origins[{i}]. Ссылка не должна быть равна null.", innerException);
                }
                else if (originsArray[i] != "file://" && originsArray[i].Contains("file://"))
                {
                    throw new ArgumentException($"Ошибка в ссылке Origins[{i}]. Ссылка на файл должна быть равна 'file://'.", innerException);
                }
                else if (originsArray[i].Contains("https://") || originsArray[i].Contains("http://"))
                {
                    var uri = new Uri(originsArray[i]);
                    var newUri = uri.Scheme + "://" + uri.Host;
                    if (newUri != originsArray[i])
                    {
                        throw new ArgumentException($"Ошибка в ссылке Origins[{i}] равной '{originsArray[i]}'. Требуется ввод адреса до хоста. Например такой: '{newUri}'.", innerException);
                    }
                }
            }
        }
        /// <summary>
        /// Удаление объекта добавленного через AddHostObjectToScript
        /// </summary>
        /// <param name="name">Имя объекта для обращения из javascript</param>
        public void RemoveHostObjectFromScript(string name)
        {
            ThrowIfObjectDisposed();
            if (_hostObjects.ContainsKey(name) && !IsFrameDestroyed())
            {
                _frame.RemoveHostObjectFromScript(name);
            }
        }
        /// <summary>
        /// Выполнение кода javascript с результатом
        /// </summary>
        /// <param name="javascript">Код для выполнения</param>
        /// <remarks>Метод реализован как синхронный код и основе Task</remarks>
        public Task<string> InvokeScript(string javascript)
        {
            ThrowIfObjectDisposed();
            ThrowNotSupportedIfNoForm();
            Func<string, Task<string>> del = InvokeScriptByForm;
            // Invoke blocks until the form's thread has started the script and returned the Task.
            // The caller awaits the result, which WebView2 gives as JSON text.
            var result = _form.Invoke(del, javascript);
            if (result != null)
            {
                return (Task<string>)result;
            }
            return null;
        }
        /// <summary>
        /// Выполнение кода javascript без результата
        /// </summary>
        /// <param name="javascript">Код для выполнения</param>
        /// <remarks>Метод реализован как асинхронный код</remarks>
        public void InvokeVoidScript(string javascript)
        {
            ThrowIfObjectDisposed();
            ThrowNotSupportedIfNoForm();
            Action<string> act = InvokeVoidScriptByForm;
            // BeginInvoke queues the script on the UI thread and returns at once, so script errors
            // never reach the caller.
            _form.BeginInvoke(act, javascript);
        }
        private async Task<string> InvokeScriptByForm(string javascript)
        {
            string result = null;
            if (!IsFrameDestroyed())
            {
                // The result stays null when the frame is destroyed.
                result = await _frame.ExecuteScriptAsync(javascript);
            }
            return result;
        }
        private void InvokeVoidScriptByForm(string javascript)
        {
            if (!IsFrameDestroyed())
            {
                _frame.ExecuteScriptAsync(javascript);
            }
        }
        private bool IsFrameDestroyed()
        {
            // IsDestroyed returns a nonzero integer once the frame is gone.
            return _frame == null || _frame.IsDestroyed() != 0;
        }
        /// <summary>
        /// Высвобождение ресурсов. Метод должен быть вызван до закрытия формы, во избежание ошибок
        /// </summary>
        public void Dispose()
        {
            // Repeated calls do nothing.
            if (!IsDisposed)
            {
                foreach (var item in _hostObjects.Keys)
                {
                    if (!IsFrameDestroyed())
                    {
                        _frame.RemoveHostObjectFromScript(item);
                    }
                }
                _hostObjects.Clear();
                // With the frame reference cleared, later internal checks treat the frame as
                // destroyed.
                _frame = null;
                IsDisposed = true;
            }
        }
        private void ThrowNotSupportedIfNoForm()
        {
            if (_form == null)
            {
                throw new NotSupportedException("Выполнение кода javascript возможно только, при условии, что контрол WebView2 добавлен на форму.");
            }
        }
        private void ThrowIfObjectDisposed()
        {
            if (IsDisposed)
            {
                throw new ObjectDisposedException(nameof(FrameWorker));
            }
        }
    }
}
