/*
 * Wraps delegates as a WPF ICommand, with an optional predicate gating execution and
 * CanExecuteChanged tied to the CommandManager's requery event.
 */
using System;
using System.Windows.Input;

namespace DuplicateControl.Utilities
{
    public class Command : ICommand
    {
        private readonly Action action;
        private readonly Action<object> paramActionObj;
        private readonly Predicate<object> canExecute;

        public event EventHandler CanExecuteChanged
        {
            add => CommandManager.RequerySuggested += value;
            remove => CommandManager.RequerySuggested -= value;
        }

        public Command(Action execute)
        {
            this.action = execute;
        }

        public Command(Action<object> execute)
        {
            this.paramActionObj = execute;
        }

        public Command(Action<object> execute, Predicate<object> canExecute)
        {
            this.paramActionObj = execute;
            this.canExecute = canExecute;
        }

        /// <summary>
        /// With no predicate the command can always run.
        /// </summary>
        public bool CanExecute(object parameter) => this.canExecute == null || this.canExecute(parameter);

        public void Execute(object parameter)
        {
            // Each constructor sets only one delegate, so one of these calls does nothing; the
            // parameterless action ignores the parameter.
            this.action?.Invoke();
            this.paramActionObj?.Invoke(parameter);
        }
    }
}
