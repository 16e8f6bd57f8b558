/*
 * Wraps a delegate as a WPF command: one constructor stores a parameterless action, the others an
 * action taking the command parameter, and Execute runs whichever was supplied.
 */
using System;

namespace RealtyCalc
{
    public class CommandBase : System.Windows.Input.ICommand
    {
        private readonly Action executeAction;
        private readonly Action<object> executeWithParameter;
        private readonly Predicate<object> canExecute;

        public CommandBase(Action execute)
        {
            executeAction = execute;
        }

        public CommandBase(Action<object> execute)
        {
            executeWithParameter = execute;
        }

        /// <summary>
        /// Chains to the parameter-taking constructor, so a predicate can only be paired with an
        /// action that receives the parameter.
        /// </summary>
        public CommandBase(Action<object> execute, Predicate<object> canExecute) : this(execute) => this.canExecute = canExecute;

        // Availability is re-queried through the command manager.
        public event EventHandler CanExecuteChanged
        {
            add => System.Windows.Input.CommandManager.RequerySuggested += value;
            remove => System.Windows.Input.CommandManager.RequerySuggested -= value;
        }

        public void Execute(object parameter)
        {
            // Each constructor sets just one action, so only one of these calls runs; the
            // parameterless form ignores the parameter.
            executeAction?.Invoke();
            executeWithParameter?.Invoke(parameter);
        }

        public bool CanExecute(object parameter)
        {
            // With no predicate, the command always reports itself as executable.
            return canExecute?.Invoke(parameter) ?? true;
        }
    }
}
