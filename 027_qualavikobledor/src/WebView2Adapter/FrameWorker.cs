using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Web.WebView2.Core;
using System.Windows.Forms;
using System.Threading.Tasks;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Класс для взаимодействия фрейма web-страницы с JS скриптами.
    /// </summary>
    public class FrameWorker : IDisposable
    {
        /// <summary>
        /// Фрейм web-страницы, на котором проходит взаимодействие.
        /// </summary>
        private CoreWebView2Frame _frame;
        /// <summary>
        /// Форма хранящая экземпляр адаптерного класса. Необходимо для вызова в UI потоке и исключения сбоя.
        /// </summary>
        private Form _form;
        
        /// <summary>
        /// Имя фрейма.
        /// </summary>
        public string FrameName { get; private set; }
        /// <summary>
        /// Флаг, который указывает, что класс уже утилизирован.
        /// </summary>
        public bool IsDisposed { get; private set; }

        /// <summary>
        /// Хост объекты, которые добавлены на фрейм.
        /// </summary>
        private Dictionary<string, object> _hostObjects = new Dictionary<string, object>();

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="frame">Фрейм web-страницы, на котором проходит взаимодействие.</param>
        /// <param name="form">Форма хранящая экземпляр адаптерного класса.</param>
        internal FrameWorker(CoreWebView2Frame frame, Form form)
        {
            // The name is copied up front so it stays readable after the frame is destroyed or
            // released.
            _frame = frame;
            _form = form;
            FrameName = frame.Name;
        }

        /// <summary>
        /// Добавить хост объект к JS скрипту.
        /// Объекты-хосты могут вызывать методы, получать доступ к атрибутам и инициировать события, определенные в .NET
        /// Class — прокси-объекты Class. Class — это объект .NET, имя-тип которого было передано этому методу.
        /// </summary>
        /// <param name="name">Имя объекта, которое будет обнаружено через окно сценария.</param>
        /// <param name="rawObject">Добавляемый объект</param>
        /// <param name="origins">Список источников из которых объект можно использовать в JS.</param>
        /// <exception cref="ArgumentException">Не соответствует требованиям параметров</exception>
        public void AddHostObjectToScript(string name, object rawObject, IEnumerable<Uri> origins)
        {
            ThrowIfObjectDisposed();

            // Re-adding under an existing name first removes the old object, so the newest
            // registration wins.
            if (_hostObjects.ContainsKey(name) && !IsFrameDestroyed())
            {
                _frame.RemoveHostObjectFromScript(name);
                _hostObjects.Remove(name);
            }

            // Origins are normalised before the call, because WebView2 rejects origins that
            // contain a path.
            IEnumerable<string> validOrigins = GetValidOrigins(origins);

            if (!IsFrameDestroyed())
            {
                try
                {
                    _frame.AddHostObjectToScript(name, rawObject, validOrigins);
                }
                catch (ArgumentException e)
                {
                    // Builds a clearer ArgumentException for the known causes; if none applies,
                    // the original exception is rethrown.
                    HandleArgumentException(rawObject, origins.Select(o => o.ToString()), e);
                    throw;
                }

                // Recorded only after a successful add, so Dispose removes only names the frame
                // really holds.
                _hostObjects.Add(name, rawObject);
            }
        }

        /// <summary>
        /// Получить источники для использования хост объекта без ошибок в JS.
        /// </summary>
        /// <param name="srcOrigins">Список источников из которых объект можно использовать в JS.</param>
        /// <returns>Список источников для использования хост объекта без ошибок в JS.</returns>
        public IEnumerable<string> GetValidOrigins(IEnumerable<Uri> srcOrigins)
        {
            List<string> origins = new List<string>();
            bool isAllFile = false;
            // A null or empty source list gives an empty origin list.
            if (srcOrigins != null && srcOrigins.Any())
            {
                foreach (Uri origin in srcOrigins)
                {
                    if (origin.IsFile && !isAllFile)
                    {
                        origins.Add(GetOriginUrl(origin));
                    }
                    else if (!origin.IsFile)
                    {
                        origins.Add(GetOriginUrl(origin));
                    }
                }
            }

            return origins;
        }

        /// <summary>
        /// Получить образец источника хост объекта для JS.
        /// </summary>
        /// <param name="uri">Uri адрес страницы локальной или на сервере.</param>
        /// <returns>Образец источника для использования в JS.</returns>
        private string GetOriginUrl(Uri uri)
        {
            //Все локальные файлы и страницы загруженных с почтового диска имеют одинаковый адрес.
            if (uri.IsFile)
            {
                return "file://";
            }

            return $"{uri.Scheme}://{uri.Authority}";
        }

        /// <summary>
        /// Обработать исключительную ситуацию, чтобы казать на ошибку.
        /// </summary>
        /// <param name="rawObject">Объект который вызвал ошибку.</param>
        /// <param name="origins">Список источников хост объектов.</param>
        /// <param name="innerException">Внутреннее иключение библиотеки WebView2.</param>
        /// <exception cref="ArgumentException">Исключительное событие вызвавшее ошибку.</exception>
        private void HandleArgumentException(object rawObject, IEnumerable<string> origins, ArgumentException innerException)
        {
            // A host object without ComVisible is reported first, since WebView2 cannot project it
            // at all.
            if (rawObject != null && rawObject.GetType().GetCustomAttributes(typeof(System.Runtime.InteropServices.ComVisibleAttribute), false).Length == 0)
            {
                throw new ArgumentException($"Хост объект должен содержать атрибут [ComVisible(true)].", innerException);
            }

            string[] originsArray = origins.ToArray();

            for (int i = 0; i < originsArray.Length; i++)
            {
                if (originsArray[i] == null)
                {
                    throw new ArgumentException($"Ошибка в ссылке Origins[{i}]. Ссылка не должна быть равна null.", innerException);
                }

                if (originsArray[i] != "file://" && originsArray[i].Contains("file://"))
                {
                    throw new ArgumentException($"Ошибка в ссылке Origins[{i}]. Ссылка на файл должна быть равна 'file://'.", innerException);
                }

                // Any http or https origin must be exactly scheme plus host; the message suggests
                // the corrected form.
                if (originsArray[i].Contains("https://") || originsArray[i].Contains("http://"))
                {
                    var uri = new Uri(originsArray[i]);
                    var correctOrigin = uri.Scheme + "://" + uri.Host;
                    if (correctOrigin != originsArray[i])
                    {
                        throw new ArgumentException($"Ошибка в ссылке Origins[{i}] равной '{ originsArray[i]}'. Требуется ввод адреса до хоста. Например такой: '{correctOrigin}'.", innerException);
                    }
                }
            }
        }

        /// <summary>
        /// Удалить хост объект из JS.
        /// </summary>
        /// <param name="name">Имя объекта.</param>
        public void RemoveHostObjectFromScript(string name)
        {
            ThrowIfObjectDisposed();

            // The name stays in _hostObjects, so Dispose will try to remove it again.
            if (_hostObjects.ContainsKey(name) && !IsFrameDestroyed())
            {
                _frame.RemoveHostObjectFromScript(name);
            }
        }

        /// <summary>
        /// Выполнить JS скрипт.
        /// </summary>
        /// <param name="javascript">Запускаемый код javascript.</param>
        /// <returns>Возвращаемое javascript значение, если таковое имеется , преобразованное в строку JSON.</returns>
        /// <exception cref="NotSupportedException">Фрейм уже удален.</exception>
        public Task<string> InvokeScript(string javascript)
        {
            ThrowIfObjectDisposed();

            ThrowNotSupportedIfNoForm();

            //Если этот метод был вызван из потока UI, то он действует как обычный вызов без применения шаблона вызова, его следует использовать, когда не требуется вызов в коллбэке

            Func<string, Task<string>> asyncInvokeScript = InvokeScriptByForm;

            // The script runs through the form's UI thread because WebView2 frames may only be
            // used there; Invoke blocks until the task is created, not until it completes.
            var result = _form.Invoke(asyncInvokeScript, javascript);

            // The returned task completes with null when the frame was already destroyed.
            return (result != null) ? (Task<string>)result : null;
        }

        /// <summary>
        /// Выполнить JS скрипт без возвращаемого значения.
        /// </summary>
        /// <param name="javascript">Запускаемый код javascript.</param>
        /// <exception cref="NotSupportedException"></exception>
        /// <exception cref="ObjectDisposedException"></exception>
        public void InvokeVoidScript(string javascript)
        {
            ThrowIfObjectDisposed();

            ThrowNotSupportedIfNoForm();

            Action<string> voidInvokeScript = InvokeVoidScriptByForm;

            // BeginInvoke is fire-and-forget: the script's result and any error are not observed
            // by the caller.
            _form.BeginInvoke(voidInvokeScript, javascript);
        }

        /// <summary>
        /// Вызвать JS скрипт.
        /// </summary>
        /// <param name="javascript">Запускаемый код javascript.</param>
        /// <returns>Возвращаемое javascript значение, если таковое имеется , преобразованное в строку JSON.</returns>
        private async Task<string> InvokeScriptByForm(string javascript)
        {
            if (!IsFrameDestroyed())
                return await _frame.ExecuteScriptAsync(javascript);

            return null;
        }

        private void InvokeVoidScriptByForm(string javascript)
        {
            if (!IsFrameDestroyed())
                _frame.ExecuteScriptAsync(javascript);
        }

        /// <summary>
        /// Проверить, уничтожен фрейм web-страницы.
        /// </summary>
        /// <returns>True - фрейм уничтожен.</returns>
        private bool IsFrameDestroyed()
        {
            // IsDestroyed returns a nonzero int for a destroyed frame; a released frame counts as
            // destroyed too.
            return (_frame == null || _frame.IsDestroyed() != 0);
        }

        #region Dispose pattern

        /// <summary>
        /// Утилизация класса FrameWorker.
        /// </summary>
        public void Dispose()
        {
            /* Этот метод должен может вызываться любое количество раз, без возникновения ошибок. 
             * Объект становится недоступным для любого метода, когда метод вызывается.*/
            if (!IsDisposed)
            {
                // Removal is skipped for a destroyed frame, but the dictionary is still cleared so
                // the object ends up in a consistent state.
                foreach (string name in _hostObjects.Keys)
                {
                    if (!IsFrameDestroyed())
                    {
                        _frame.RemoveHostObjectFromScript(name);
                    }
                }

                _hostObjects.Clear();

                _frame = null;
                // Setting the flag last makes repeated Dispose calls no-ops; afterwards every
                // public method throws ObjectDisposedException.
                IsDisposed = true;
            }
        }
        #endregion

        /// <summary>
        /// Выбросить исключение, если форма WindForm не передана.
        /// </summary>
        /// <exception cref="NotSupportedException">Реализация не поддерживается.</exception>
        private void ThrowNotSupportedIfNoForm()
        {
            // Scripts require a form, since all execution is marshalled through it.
            if (_form == null)
            {
                throw new NotSupportedException($"Выполнение кода javascript возможно только, при условии, что контрол WebView2 добавлен на форму.");
            }
        }

        /// <summary>
        /// Выбросить исключение, если объект был удален.
        /// </summary>
        /// <exception cref="ObjectDisposedException">Удален объект.</exception>
        private void ThrowIfObjectDisposed()
        {
            if (IsDisposed)
            {
                throw new ObjectDisposedException("FrameWorker");
            }
        }
    }
}
