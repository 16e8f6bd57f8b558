/*
 * A routed UI command that turns the WPF command routing into overridable hooks and plain .NET
 * events. The Binding property wires two private handlers into a CommandBinding: each handler
 * first calls the virtual hook (Executed or CanExecute) and then raises the matching event.
 * IsVisible is a bindable flag that raises PropertyChanged.
 */
using System;
using System.Windows.Input;
using log4net;

namespace OBVEVO.Common.CS.UI.Base
{
	public class BaseCommand : RoutedUICommand, System.ComponentModel.INotifyPropertyChanged
	{
		protected int _accessLevel = 3;
		private bool m_isVisible = true;
		
		/// <summary>
		/// Runs the virtual Executed hook first, so ExecuteChanged listeners are only told after
		/// the subclass's work has finished.
		/// </summary>
		private void OnExecuted(Object sender, ExecutedRoutedEventArgs e)
		{
			Executed(sender,e);
			RaiseExecuteChanged();
		}

		public virtual void Executed(Object sender, ExecutedRoutedEventArgs e)
		{
		}

		private void OnCanExecute(Object sender, CanExecuteRoutedEventArgs e)
		{
			// The same event args object is passed on after the hook has set e.CanExecute, so
			// CanExecuteChanged2 listeners see the decision that was just made.
			CanExecute(sender,e);
			RaiseCanExecute2Changed(e);
		}

		/// <summary>
		/// By default the command is always enabled; subclasses override this to set e.CanExecute
		/// from their own state.
		/// </summary>
		public virtual void CanExecute(Object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		private void RaiseExecuteChanged()
		{
			if (ExecuteChanged != null)
			{
				ExecuteChanged(this, new EventArgs());
			}
		}

		private void RaiseCanExecute2Changed(CanExecuteRoutedEventArgs e)
		{
			if (CanExecuteChanged2 != null)
			{
				CanExecuteChanged2(this, e);
			}
		}
		public BaseCommand()
		{
		}

		public BaseCommand(string text, string name, Type OwnerType) : base(text, name, OwnerType)
		{
		}

        public BaseCommand(string text, string name, Type OwnerType, InputGestureCollection shortcuts) : base(text, name, OwnerType, shortcuts)
        {
        }

        protected void OnPropertyChanged(string name)
        {
            this.PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public bool IsVisible
        {
            get
            {
                return this.m_isVisible;
            }
            set
            {
                // PropertyChanged is raised on every set, even when the value is unchanged.
                this.m_isVisible = value;
                this.OnPropertyChanged("IsVisible");
            }
        }

        public virtual event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

		public CommandBinding Binding
		{
			get
			{
				// Each read builds a new CommandBinding, so two reads give two separate bindings
				// that both route to this command's handlers.
				return new CommandBinding(this, OnExecuted, OnCanExecute);
			}
		}

		public event EventHandler ExecuteChanged;
		public event CanExecuteRoutedEventHandler CanExecuteChanged2;		
		protected static ILog _log = LogManager.GetLogger(typeof(BaseCommand));
	}
}
