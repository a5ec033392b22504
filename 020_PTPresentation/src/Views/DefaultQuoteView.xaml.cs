/*
 * The code-behind for a quote control turns WPF routed commands whose Name parses as a Side into
 * calls on the QuoteViewModel in DataContext. Hovering a command button activates that side and
 * leaving it deactivates it, while executing the command places an order on that side. Both paths
 * parse the side through the processCommand helpers, which ignore commands that are not
 * RoutedCommands and names that are not Side members.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Models;
using PTPresentation.Util;
using PTPresentation.ViewModels;

namespace PTPresentation.Views
{
	/// <summary>
	/// Interaction logic for DefaultQuoteView.xaml
	/// </summary>
	public partial class DefaultQuoteView : UserControl
	{
		public DefaultQuoteView()
		{
			this.InitializeComponent();
		}

		void UserControl_PreviewMouseDown(object sender, MouseButtonEventArgs e)
		{
			QuoteViewModel quoteViewModel = this.DataContext as QuoteViewModel;
			// In Click order mode a customer's presses are marked handled in the preview stage
			// unless ClickCount is 2, so only the second press of a double-click reaches the
			// buttons.
			if (quoteViewModel.OrderMode == OrderMode.Click
			&& quoteViewModel.IsCustomer
			&& e.ClickCount != 2)
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// Enum.Parse throws for a name that is not a Side member, and the catch swallows that
		/// along with anything f throws.
		/// </summary>
		void processCommand(System.Windows.Input.ICommand c, Action<Side> f)
		{
			var cmd = c as RoutedCommand;
			if (cmd != null)
			{
				try
				{
					if (System.Enum.Parse(typeof(Side), cmd.Name) is Side side)
					{
						f(side);
					}
				}
				catch (Exception) { }
			}
		}

		/// <summary>
		/// Only the parse sits inside the try, so exceptions from f propagate; defaultValue comes
		/// back when c is not a RoutedCommand or its Name is not a Side.
		/// </summary>
		T processCommand<T>(System.Windows.Input.ICommand c, Func<Side, T> f, T defaultValue)
		{
			var cmd = c as RoutedCommand;
			if (cmd != null)
			{
				Side side;
				try
				{
					side = (Side)System.Enum.Parse(typeof(Side), cmd.Name);
				}
				catch (Exception) { return defaultValue; }
				return f(side);
			}
			return defaultValue;
		}

		/// <summary>
		/// The result becomes e.Handled, so the command keeps routing when there is no
		/// QuoteViewModel to order on.
		/// </summary>
		bool ProcessOrderEvent(Side side)
		{
			QuoteViewModel quoteViewModel = this.DataContext as QuoteViewModel;
			if (quoteViewModel != null)
			{
				quoteViewModel.Order(side);
				return true;
			}
			else return false;
		}


		private void StackPanel_MouseEnter(object sender, MouseEventArgs e)
		{
			Button button = e.OriginalSource as Button;
			QuoteViewModel model = this.DataContext as QuoteViewModel;
			if (model != null && model.Quote != null)
			{
				processCommand(button.Command, (side) =>
				{
					model.Activate(side);
				});

				// UpdateTarget makes the DataContext binding re-read its source after the
				// activation.
				var expr = BindingOperations.GetBindingExpressionBase(this, DataContextProperty);
				if ( expr != null)
				{
					expr.UpdateTarget();
				}
				this.BringIntoView();
			}
		}

		private void StackPanel_MouseLeave(object sender, MouseEventArgs e)
		{
			Button button = e.OriginalSource as Button;
			QuoteViewModel model = this.DataContext as QuoteViewModel;
			if (model != null)
			{
				processCommand(button.Command, (side) =>
				{
					model.Deactivate(side);
				});
			}
		}

		private void CommandBinding_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			e.Handled = processCommand(e.Command, (side) =>
			{
				return ProcessOrderEvent(side);
			}, false);
		}

		private void CommandBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}
		private void CommandBinding_CanExecute_Market(object sender, CanExecuteRoutedEventArgs e)
		{
			// Market commands are enabled only while the view model has a quote.
			e.CanExecute = this.DataContext is QuoteViewModel quoteViewModel && quoteViewModel.Quote != null;
		}
	}
}
