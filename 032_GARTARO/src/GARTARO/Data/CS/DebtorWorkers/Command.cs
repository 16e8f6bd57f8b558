/*
 * An ICommand that runs either a parameterless action or an action taking the command parameter,
 * depending on which constructor built it. Without a predicate, CanExecute reports true.
 * CanExecuteChanged is forwarded to CommandManager.RequerySuggested, so WPF re-queries CanExecute
 * on its own input and focus changes; the command never raises the event itself.
 */
using System;
using System.Windows.Input;

namespace GARTARO.Data.CS.DebtorWorkers
{
    public class Command : ICommand
    {
        #region Поля
        readonly Action _execute;
        readonly Action<object> _executeP;
        readonly Predicate<object> _canExecute;
        #endregion

        #region Конструкторы
        public Command(Action execute)
        {
            _execute = execute;
        }

        public Command(Action<object> execute)
        {
            _executeP = execute;
        }

        public Command(Action<object> execute, Predicate<object> canExecute)
        {
            _executeP = execute;
            _canExecute = canExecute;
        }
        #endregion

        #region ICommand Members

        public bool CanExecute(object parameter)
        {
            return _canExecute == null ? true : _canExecute(parameter);
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public void Execute(object parameter)
        {
            if (_execute != null)
                _execute();
            if (_executeP != null)
                _executeP(parameter);
        }
        #endregion
    }
}
