using System;
using System.Windows.Input;

namespace Accounts
{
    /// <summary>
    /// A command whose sole purpose is to 
    /// relay its functionality to other
    /// objects by invoking delegates. The
    /// default return value for the CanExecute
    /// method is 'true'.
    /// </summary>
    public class RelayCommand : ICommand
    {
        #region Fields

        /// <summary>
        /// Only one of the two execute delegates is set, depending on which constructor is used.
        /// </summary>
        readonly Action<object> _execute;
        readonly Predicate<object> _canExecute;

        readonly Action _executeAction;

        #endregion // Fields

        #region Constructors

        /// <summary>
        /// Создает команду
        /// </summary>
        /// <param name="execute">Действие для команды</param>
        public RelayCommand(Action execute)
        {
            _executeAction = execute;
        }


        /// <summary>
        /// Создает команду
        /// </summary>
        /// <param name="execute">Действие для команды</param>
        public RelayCommand(Action<object> execute)
        {
            _execute = execute;
        }


        /// <summary>
        /// Создает команду
        /// </summary>
        /// <param name="execute">Действие для команды</param>
        /// <param name="canExecute">Доступность команда</param>
        public RelayCommand(Action<object> execute, Predicate<object> canExecute)
        {
            _execute = execute;
            _canExecute = canExecute;
        }
        #endregion // Constructors

        #region ICommand Members

        /// <summary>
        /// With no predicate the command is always enabled. The Action constructors never set a
        /// predicate.
        /// </summary>
        public bool CanExecute(object parameters)
        {
            return _canExecute == null ? true : _canExecute(parameters);
        }

        /// <summary>
        /// Выполняет переданный метод
        /// </summary>
        /// <param name="parameters"></param>
        public void Execute(object parameters)
        {
            // Both delegate checks are independent, so a command built with either constructor
            // runs its one action.
            if (_executeAction != null)
                _executeAction();

            if (_execute != null)
                _execute(parameters);
        }

        /// <summary>
        /// Hooks into WPF's global requery, so CanExecute is checked again on input events without
        /// any explicit raise.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }
        #endregion // ICommand Members
    }
}
