/*
 * Adapts delegates to WPF's ICommand: one constructor stores a parameterless action, the others a
 * parameter-taking action with an optional predicate, and Execute runs whichever one was stored.
 */
using System;
using System.Windows.Input;

namespace DigitalSignatureManager.Commands
{
    public class Command : ICommand
    {
        private readonly Action _acAction = null;
        private readonly Action<object> _execute;
        private readonly Predicate<object> _canExecute;
        public Command(Action execute)
        {
            _acAction = execute;
        }
        public Command(Action<object> execute)
        {
            _execute = execute;
        }
        public Command(Action<object> execute, Predicate<object> canExecute)
        {
            _execute = execute;
            _canExecute = canExecute;
        }
        /// <summary>
        /// With no predicate, which includes every command built from a parameterless action, the
        /// command is always enabled.
        /// </summary>
        public bool CanExecute(object parameter)
        {
            return _canExecute == null || _canExecute(parameter);
        }
        /// <summary>
        /// Forwarding to RequerySuggested lets WPF re-evaluate CanExecute on its own input events.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }
        public void Execute(object parameter)
        {
            _acAction?.Invoke();
            _execute?.Invoke(parameter);
        }
    }
}
