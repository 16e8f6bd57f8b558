using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Input;
using log4net;

namespace App.Core2
{
    /// <summary>
    /// Команда WPF с поддержкой потокобезопасного состояния IsEnabled
    /// </summary>
    public class ObservableCommand : RoutedUICommand, INotifyPropertyChanged
    {
        #region [Поля и свойства]
        /// <summary>
        /// Static logger shared by all commands and subclasses.
        /// </summary>
        protected static ILog Log = LogManager.GetLogger(typeof(ObservableCommand));

        protected int Priority = 3;

        /// <summary>
        /// Флаг доступности команды
        /// </summary>
        private bool _isEnabled = true;

        public bool GetEnabled() => _isEnabled;

        /// <summary>
        /// Raises a change for the name "IsEnabled" even though the value is exposed through a
        /// method, so bindings must use that name.
        /// </summary>
        public void SetEnabled(bool value)
        {
            _isEnabled = value;
            this.RaisePropertyChanged("IsEnabled");
        }
        #endregion

        #region [Конструкторы]
        public ObservableCommand()
          : base()
        {
        }

        public ObservableCommand(string text, string name, System.Type ownerType)
          : base(text, name, ownerType)
        {
        }

        public ObservableCommand(string text, string name, System.Type ownerType, System.Windows.Input.InputGestureCollection inputGestures)
          : base(text, name, ownerType, inputGestures)
        {
        }
        #endregion

        #region [События]

        /// <summary>
        /// Updated is raised only after the overridable OnExecuted has returned.
        /// </summary>
        private void HandleExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            this.OnExecuted(sender, e);
            this.RaiseUpdated();
        }

        /// <summary>
        /// Виртуальный метод, который нужно переопределить в наследнике,
        /// чтобы использовать как обработчик самой команды
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnExecuted(object sender, ExecutedRoutedEventArgs e)
        {
        }
        #endregion

        #region [Закрытый класс InternalHandlers]
        /// <summary>
        /// CanExecuteChanged here means "queried": it is raised on every CanExecute query with the
        /// routed args, after OnCanExecute has set the result.
        /// </summary>
        private void HandleCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            this.OnCanExecute(sender, e);
            this.RaiseCanExecuteChanged(e);
        }

        /// <summary>
        /// Виртуальный метод, который нужно переопределить в наследнике,
        /// чтобы биндить логику, определяющую выполнима ли команда в текущем конексте контролла
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // By default the command can always execute; subclasses override this to disable it.
            e.CanExecute = true;
        }

        /// <summary>
        /// Вспомогательный метод для вызова события Updated 
        /// </summary>
        private void RaiseUpdated()
        {
            // CompareExchange with null and null only reads the delegate atomically into a local,
            // so a handler removed on another thread cannot null it between the check and the
            // call.
            EventHandler temp = Interlocked.CompareExchange(ref Updated, null, null);
            if (temp != null)
            {
                temp(this, new EventArgs());
            }
        }

        /// <summary>
        /// Вызов события CanExecuteChanged
        /// </summary>
        private void RaiseCanExecuteChanged(CanExecuteRoutedEventArgs e)
        {
            CanExecuteRoutedEventHandler temp = Interlocked.CompareExchange(ref CanExecuteChanged, null, null);
            if (temp != null)
            {
                temp(this, e);
            }
        }
        #endregion

        #region [Потокобезопасный вызов событий]
        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler temp = Interlocked.CompareExchange(ref PropertyChanged, null, null);
            if (temp != null)
            {
                temp(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Возникает после выполнения команды
        /// </summary>
        public event EventHandler Updated;

        /// <summary>
        /// Возникает при проверке выполнимости команды
        /// </summary>
        public new event CanExecuteRoutedEventHandler CanExecuteChanged;

        /// <summary>
        /// Internal - используется для реализации INotifyPropertyChanged
        /// </summary>
        public virtual event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region [Открытые внтутренние методы]

        /// <summary>
        /// Создает и возвращает бинды с соответствующими обработчиками CanExecute и Executed
        /// </summary>
        /// <returns></returns>
        public System.Windows.Input.CommandBinding CreateBinding()
        {
            // The command only runs through these handlers once this binding is added to a
            // CommandBindings collection.
            return new System.Windows.Input.CommandBinding(this, new System.Windows.Input.ExecutedRoutedEventHandler(this.HandleExecuted), new System.Windows.Input.CanExecuteRoutedEventHandler(this.HandleCanExecute));
        }
        #endregion
    }
}
