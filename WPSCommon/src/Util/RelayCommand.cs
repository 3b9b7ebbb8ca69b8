/*
 * Adapts delegates to WPF's ICommand. Execute casts the parameter to T and runs the action.
 * CanExecute runs the predicate, or returns true when none was given. CanExecuteChanged subscribes
 * handlers to CommandManager.RequerySuggested, so WPF re-queries the command by itself.
 */
using System;
using System.Windows.Input;

namespace WPSCommon.Util
{
    /// <summary>
    /// A command that hands its parameter, as T, to a delegate.
    /// </summary>
    public class RelayCommand<T> : ICommand
    {
        private readonly Action<T> execute;
        private readonly Predicate<T> canExecute;

        public RelayCommand(Action<T> execute)
            : this(execute, null)
        {
        }

        public RelayCommand(Action<T> execute, Predicate<T> canExecute)
        {
            if (execute == null)
                throw new ArgumentNullException("execute");
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            // A parameter that can't be cast to T throws here, and so does null when T is a
            // non-nullable value type.
            return canExecute == null || canExecute((T)parameter);
        }

        public void Execute(object parameter)
        {
            execute((T)parameter);
        }
    }
}
