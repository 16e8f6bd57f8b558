/*
 * Wraps a WPF routed UI command so that subclasses only override Executed and CanExecute. The
 * Binding property builds a CommandBinding that routes the framework's callbacks to private
 * handlers; these call the overrides and then raise ExecuteChanged or CanExecuteChanged2 for
 * outside listeners. IsVisible raises PropertyChanged so that bound UI can show or hide the
 * command.
 */
using System;
using System.ComponentModel;
using System.Windows.Input;
using log4net;

namespace OBVEVO.Search
{
    public class BaseCommand : RoutedUICommand, INotifyPropertyChanged
    {
        /// <summary>
        /// Starts at 3 and is protected, so subclasses can read or change it.
        /// </summary>
        protected int _accessLevel = 3;

        protected static ILog _log = log4net.LogManager.GetLogger(typeof(BaseCommand));
        
        private bool _isVisible = true;
        public bool IsVisible
        {
            get { return _isVisible; }
            set
            {
                _isVisible = value;
                OnPropertyChanged("IsVisible");
            }
        }

        public CommandBinding Binding
        {
            // Each read creates a new CommandBinding wired to this instance's handlers, so callers
            // should add the result to a CommandBindings collection once.
            get { return new CommandBinding(this, this.OnExecuted, this.OnCanExecute); }
        }

        public virtual event PropertyChangedEventHandler PropertyChanged;

        public event EventHandler ExecuteChanged;

        public event CanExecuteRoutedEventHandler CanExecuteChanged2;

        public BaseCommand()
            :base()
        { }

        public BaseCommand(string text, string name, System.Type OwnerType)
            : base(text, name, OwnerType)
        { }

        public BaseCommand(string text, string name, System.Type OwnerType, InputGestureCollection shortcuts)
            : base(text, name, OwnerType, shortcuts)
        { }

        void OnExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            Executed(sender, e);
            // Raised only after the override returns, so listeners see its effects; if Executed
            // throws, the event is not raised.
            RaiseExecuteChanged();
        }

        public virtual void Executed(object sender, ExecutedRoutedEventArgs e)
        { }

        void OnCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            CanExecute(sender, e);
            // Listeners receive the same args object, so they can read the CanExecute value that
            // the override just set.
            RaiseCanExecuteChanged(e);
        }

        public virtual void CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // By default the command is always enabled; subclasses override this to restrict it.
            e.CanExecute = true;
        }

        private void RaiseExecuteChanged()
        {
            if (ExecuteChanged != null)
                ExecuteChanged(this, new System.EventArgs());
        }

        private void RaiseCanExecuteChanged(CanExecuteRoutedEventArgs e)
        {
            if (CanExecuteChanged2 != null)
                CanExecuteChanged2(this, e);
        }

        protected void OnPropertyChanged(string name)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(name));
        }
    }
}
