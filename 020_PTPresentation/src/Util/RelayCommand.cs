/*
 * Wraps an execute delegate and an optional predicate as an ICommand; Execute runs the delegate
 * only when CanExecute allows it and the delegate is set.
 */
using System;
using System.Windows.Input;

namespace PTPresentation.Util
{
    public class RelayCommand : ICommand
    {
        private readonly Action<object> _execute;
        private readonly Predicate<object> _canExecute;

        public RelayCommand(Action<object> execute, Predicate<object> canExecute)
        {
            _execute = execute;
            _canExecute = canExecute;
        }

        public RelayCommand(Action<object> execute)
            : this(execute, null)
        {
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            // Without a predicate, as with the one-argument constructor, the command can always
            // execute.
            if (_canExecute == null)
                return true;
            return _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            if (CanExecute(parameter) && _execute != null)
                _execute(parameter);
        }
    }
}
