using System;
using System.Windows.Input;

namespace App.Data5;

/// <summary>
/// A command whose sole purpose is to relay its functionality to other objects by invoking delegates. The default return value for the CanExecute method is 'true'.
/// This class allows delegating the commanding logic to methods passed as parameters, and enables a View to bind commands to objects that are unaware of the View directly.
/// </summary>
// ReSharper disable once CheckNamespace
public class RelayCommand : ICommand // Command.
{
    /// <summary>
    /// Only the action is set, so Execute ignores its parameter and CanExecute is always true.
    /// </summary>
    public RelayCommand(Action action) // Создает новую команду.
    {
        this._action = action;
    }

    public RelayCommand(Action<Object> execute) // Создает новую команду.
    {
        _execute = execute;
    }

    /// <summary>
    /// With a predicate, CanExecute passes the parameter through; without one it returns true.
    /// </summary>
    public RelayCommand(Action<Object> execute, Predicate<Object> canExecute) // Создает новую команду.
    {
        _execute = execute;
        _canExecute = canExecute;
    }

    public bool CanExecute(Object parameter) // Определяет, может ли данная команда выполняться в текущем состоянии.
    {
        // Если передается команда, выполняющая действие, значит данная команда исполняема.
        if (_canExecute == null)
        {
            return true;
        }
        else
        {
            return _canExecute(parameter);
        }
    }

    /// <summary>
    /// Both delegates run if both are set: the parameterless action first, then the one taking the
    /// parameter.
    /// </summary>
    public void Execute(Object parameter) // Выполняет команды, которыми делегируется выполнение.
    {
        // Если была вызвана, значит нужно запустить функционал событий.
        if (_action != null) // Метод
        {
            _action();
        }

        if (_execute != null) // Команда
        {
            _execute(parameter);
        }
    }

    /// <summary>
    /// Re-query is tied to CommandManager.RequerySuggested, so WPF asks CanExecute again on its own
    /// input and focus changes.
    /// </summary>
    public event EventHandler CanExecuteChanged // CanExecute Changed.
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

    private readonly Action _action;
    private readonly Action<Object> _execute;
    private readonly Predicate<Object> _canExecute;
}
