/*
 * Wraps delegates as a WPF ICommand so actions can be bound to controls. Execution runs whichever
 * delegate the constructor received. Changes in availability are announced through WPF's global
 * requery signal rather than by the command itself.
 */
#pragma warning disable CA1416 // Проверка совместимости платформы

using System;
using System.Windows.Input;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Common
{
    public class Command : ICommand
    {
        private readonly Action _execute;
        private readonly Action<object> _executeWithParameter;
        private readonly Predicate<object> _canExecute;

        #region Public Members

        public Command(Action execute)
        {
            this._execute = execute;
        }

        public Command(Action<object> execute)
        {
            this._executeWithParameter = execute;
        }

        public Command(Action<object> execute, Predicate<object> canExecute)
        {
            this._executeWithParameter = execute;
            this._canExecute = canExecute;
        }

        public bool CanExecute(object parameter)
        {
            // With no predicate, the command is always enabled.
            return this._canExecute?.Invoke(parameter) ?? true;
        }

        public event EventHandler CanExecuteChanged
        {
            add
            {
                CommandManager.RequerySuggested += value;
            }
            remove
            {
                CommandManager.RequerySuggested -= value;
            }
        }

        /// <summary>
        /// Each constructor sets at most one of the two delegates, so at most one runs. The
        /// parameterless form ignores the parameter.
        /// </summary>
        public void Execute(object parameter)
        {
            this._execute?.Invoke();
            this._executeWithParameter?.Invoke(parameter);
        }

        #endregion Public Members
    }
}
