/*
 * The code-behind for a list of quotes lets the user add instruments to the PricesViewModel in
 * three ways: picking from a filtered, editable instrument combo box, dropping instruments, or
 * dragging rows within the list. Each new row is built from a quote request for defaultAmount. The
 * row border under the mouse is tracked, and when a quote raises Activated an overlay summary is
 * shown below that row, or above it when there is no room. Activation subscriptions follow the
 * view model's add and remove notifications and move with DataContext. ActiveSide holds the
 * overlay's side, quote and prices model and renders them as one line.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using Utility;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using PTPresentation.Util.DragAndDrop;
using PTPresentation.Util;
using Models;
using Telerik.Windows.Controls;
using System.Windows.Threading;
using PTPresentation.ViewModels;
using System.Windows.Media;
using PTPresentation.Controls;
using System.Text;

namespace PTPresentation.Views
{
	/// <summary>
	/// Interaction logic for PricesView.xaml
	/// </summary>
	public partial class PricesView : UserControl
	{
		DispatcherTimer instrumentFinderFilterDelayTimer = new DispatcherTimer();
		const int InstrumentFinderFilterDelay = 100;
		/// <summary>
		/// The filter delegates capture this field, so each ApplyFilter call makes every attached
		/// delegate match against the latest text.
		/// </summary>
		string searchString;
		/// <summary>
		/// This is set after a combo selection so that the next ApplyFilter call closes the
		/// drop-down and clears the filter instead of filtering on the text the selection left
		/// behind.
		/// </summary>
		bool disableFilterOnSelectionChanged = false;

		public event QuoteShowChartContextMenuClickDelegate ShowChartContextMenuClick;
		/// <summary>
		/// This is the amount given to QuoteRequestFactory for every quote created here.
		/// </summary>
		public ulong defaultAmount = 1;

		public int OptionNoWarningLimit { get; set; }

		public PricesView()
		{
			// Drops that would push the number of option quotes above this limit are refused.
			OptionNoWarningLimit = 6;
            InitializeComponent();
			// The drop manager routes dropped instrument arrays and dropped quote rows to the two
			// handleDrop overloads along with the target index, and the drag provider offers the
			// list's selected row.
			new DropManager(ItemsControl, new ModelToListBoxItem<ItemsControl, Instrument[]>(this.handleDrop), new ModelToListBoxItem<ItemsControl, QuoteViewModel>(this.handleDrop));
			new DragManager(ItemsControl, new ModelDataProvider<ItemsControl, QuoteViewModel>(
				x => ((ListView)x).SelectedItem as QuoteViewModel,
				x => true));

			this.instrumentFinder.Text = string.Empty;
			// The initial filter does a case-sensitive match of the instrument Name against the
			// combo text.
			this.instrumentFinder.Items.Filter += delegate (object x)
			{
				return ((Instrument)x).Name.Contains(this.instrumentFinder.Text);
			};

			this.instrumentFinder.Loaded += delegate (object a, RoutedEventArgs c)
			{
				// PART_EditableTextBox exists only once the template is applied, which is why it
				// is looked up in Loaded; its TextChanged re-filters on every keystroke.
				if (this.instrumentFinder.Template.FindName("PART_EditableTextBox", this.instrumentFinder) is TextBox textBox)
				{
					textBox.TextChanged += delegate (object e, TextChangedEventArgs f)
					{
						this.ApplyFilter();
					};
				}
			};
			this.overlay.OverlayVisitor = OverlayVisitor;
			this.overlay.OverlayPositioner = OverlayPositioner;
		}

		/// <summary>
		/// With 4 option quotes shown, dropping 3 options gives 7 &gt; 6, so nothing is added.
		/// Otherwise the instruments go in at consecutive indices starting at index. Every path
		/// returns false.
		/// </summary>
		bool handleDrop(Instrument[] instruments, int index)
		{
			PricesViewModel model = this.DataContext as PricesViewModel;
			if (model != null)
			{
				int existingOptions = model.QuoteViewModels.Count(x => x is OptionQuoteViewModel);
				int newOptions = instruments.Count(x => x is IOption);

				// if we would introduce too many options
				if (existingOptions + newOptions > OptionNoWarningLimit)
				{
					return false;
				}

				foreach (Instrument instrument in instruments)
				{
					IQuoteRequest quoteRequest = QuoteRequestFactory.ToBuilder(this.defaultAmount).Build(instrument);
					IQuoteViewModel quoteViewModel = model.CreateQuoteViewModelFor(quoteRequest);
					model.AddOrMove(quoteViewModel, index++);
				}

			}

			return false;
		}

		bool handleDrop(QuoteViewModel qvm, int index)
		{
			PricesViewModel model = this.DataContext as PricesViewModel;
			if (model != null)
			{
				// The index is clamped into the list, so a drop at index 10 in a list of 5 moves
				// the row to index 4.
				index = Math.Min(Math.Max(0, index), model.QuoteViewModels.Count - 1);
				model.AddOrMove(qvm, index);
			}
			return false;
		}


		void ApplyFilter()
		{
			// This is the reset path after a selection: it closes the list, clears the flag and
			// removes all filtering.
			if (disableFilterOnSelectionChanged)
			{
				instrumentFinder.IsDropDownOpen = false;
				disableFilterOnSelectionChanged = false;
				instrumentFinder.Items.Filter = null;
				return;
			}
			// extract the combo box editable text box
			var textBox = instrumentFinder.Template.FindName("PART_EditableTextBox", instrumentFinder) as TextBox;

			// apply the filter
			if (textBox != null)
			{
				// open the combo box list if it isn't
				if (!instrumentFinder.IsDropDownOpen)
				{
					instrumentFinder.IsDropDownOpen = true;
				}

				// disable the filter if no text
				if (textBox.Text.Trim().Length == 0)
				{
					// Whitespace-only text counts as empty and shows every instrument.
					instrumentFinder.Items.Filter = null;
				}
				// filter if some text
				else
				{
					searchString = textBox.Text.Trim().ToUpperInvariant();
					// Filter is a multicast predicate, so += appends and the view uses the last
					// delegate's return: a case-insensitive match on Name or Description, where
					// "abc" matches "xABCy".
					instrumentFinder.Items.Filter += delegate (object a)
					{
						var instr = a as Instrument;
						return (instr.Name.ToUpperInvariant().Contains(searchString) ||
								instr.Description.ToUpperInvariant().Contains(searchString));
					};
				}
			}
		}

		void instrumentFinder_KeyDown(object sender, KeyEventArgs e)
		{
			// Any key press opens the drop-down, so matches appear while typing.
			instrumentFinder.IsDropDownOpen = true;
		}

		private void instrumentFinder_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			PricesViewModel model = this.DataContext as PricesViewModel;

			if (e.AddedItems != null)
			{
				foreach (var itm in e.AddedItems)
				{
					Instrument instr = itm as Instrument;
					if (instr != null)
					{
                        // Each selected Instrument becomes a new quote row.
                        model.Add(model.CreateQuoteViewModelFor(QuoteRequestFactory.ToBuilder(this.defaultAmount).Build(instr)));
                    }
				}

				if (e.AddedItems.Count > 0)
				{
					// Clearing the selection lets the same instrument be picked again, and the
					// flag turns the resulting text change into a filter reset.
					disableFilterOnSelectionChanged = true;
					this.instrumentFinder.SelectedItem = null;
				}
			}

		}

		void ItemsControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			var model = this.DataContext as PricesViewModel;
			var selectedModel = ItemsControl.SelectedItem as QuoteViewModel;
			if (model != null && selectedModel != null)
				model.Select(selectedModel);
		}

		/// <summary>
		/// The plugin name is the instrument type as text, or empty when the item is not a
		/// QuoteViewModel.
		/// </summary>
		public static readonly Func<object, string> QuoteViewModelToPluginName = o =>
		        {
		            QuoteViewModel qvm = o as QuoteViewModel;
			        return qvm==null? "" : qvm.QuoteRequest.Instrument.InstrumentType.ToString(); 
		        };

		private void OnFilterRadioButtonClick(object sender, ExecutedRoutedEventArgs e)
		{
			// The click is marked handled so the command does not route further.
			e.Handled = true;
		}
		/// <summary>
		/// This tracks which side of the row the overlay sits on, so the styling is changed only
		/// when the placement flips.
		/// </summary>
		private bool overlayUnder = true;
		bool OverlayVisitor(Overlay.UIElementAdorner adorner)
		{
			Brush b = TryFindResource("ItemBackground") as Brush;
			var border = (Border)adorner.m_element;
			if (b != null && adorner.m_element is Panel)
				border.Background = b;
			// The overlay takes the border brush of the row under the mouse.
			border.BorderBrush = activeItem.BorderBrush;
			return true;
		}

		Rect OverlayPositioner(Overlay.UIElementAdorner adorner, Rect rect)
		{
			(adorner.m_element as Border).Width = activeItem.ActualWidth;
			// adjust the position slightly
			var delta = 5;
			// get the absolute position of the quote window
			Point pos = activeItem.TranslatePoint(new Point(0, 0), this);
			// stretch to width of quote control
			double width = this.activeItem.ActualWidth;
			// align left
			double x = pos.X;
			// slide up and place underneath the active control
			double y = pos.Y + activeItem.ActualHeight - (delta - 1);

			// For a row at y=100 with height 40, the overlay starts at 136, overlapping the row by
			// 4. If it would pass the view's bottom, it moves to 100 - height + 5, overlapping the
			// row's top instead.
			if (y + rect.Height > (this.ActualHeight))
			{
				y = pos.Y - rect.Height + delta;
				if (this.overlayUnder)
				{
					this.overlayShadow.Direction = 45;
					this.overlayBorder.Background = (Brush)TryFindResource("HeaderBackground");
					this.overlayUnder = false;
					// The edge facing the row is left open, the bottom one when above and the top
					// one when below, so the overlay joins the row visually.
					this.overlayBorder.BorderThickness = new Thickness(2, 2, 2, 0);
					this.overlayBorder.CornerRadius = new CornerRadius(delta, delta, 0, 0);
				}
			}
			else
			{
				if (!this.overlayUnder)
				{
					this.overlayShadow.Direction = 315;
					this.overlayBorder.Background = (Brush)TryFindResource("ItemBackground");
					this.overlayUnder = true;
					this.overlayBorder.BorderThickness = new Thickness(2, 0, 2, 2);
					this.overlayBorder.CornerRadius = new CornerRadius(0, 0, delta, delta);
				}
			}

			return new Rect(x, y, width, rect.Height);
		}

		/// <summary>
		/// Same as QuoteViewModelToPluginName, but read through the ActiveSide's quote.
		/// </summary>
		public static readonly Func<object, String> ActiveSideToPluginName = o =>
		{
			ActiveSide side = o as ActiveSide;
			return side==null? "" : side.QuoteViewModel.QuoteRequest.Instrument.InstrumentType.ToString();
		};

		/// <summary>
		/// The Activated handler is attached and detached as quotes join and leave the list, so
		/// removed quotes no longer drive the overlay.
		/// </summary>
		void PricesViewModel_QuoteViewModels_Changed(object sender, PriceViewModelArgs e)
		{
			if (e.Action == PriceViewModelArgs.EventAction.Added)
			{
				e.QuoteViewModel.Action_Activation += QuoteViewModel_Action_Activation;
			}
			else if (e.Action == PriceViewModelArgs.EventAction.Removed)
			{
				e.QuoteViewModel.Action_Activation -= QuoteViewModel_Action_Activation;
			}
		}

		void QuoteViewModel_Action_Activation(object sender, ActivationArgs e)
		{
			if (e.Action == QuoteViewModelAction.Activated)
			{
				var activeSide = new ActiveSide()
				{
					PricesViewModel = this.DataContext as PricesViewModel,
					QuoteViewModel = (QuoteViewModel)sender,
					Side = e.Side
				};
				// The summary binds to the new ActiveSide, and clearing it on deactivation hides
				// stale data.
				this.overlaySummary.DataContext = activeSide;
				this.overlay.IsOverlayContentVisible = true;
			}
			else if (e.Action == QuoteViewModelAction.Deactivated)
			{
				this.overlaySummary.DataContext = null;
				this.overlay.IsOverlayContentVisible = false;
			}
		}

		private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			// The list-change subscription moves from the old view model to the new one.
			PricesViewModel oldPricesViewModel = e.OldValue as PricesViewModel;
			PricesViewModel newPricesViewModel = e.NewValue as PricesViewModel;
			if (oldPricesViewModel != null)
			{
				oldPricesViewModel.QuoteViewModels_Changed -= PricesViewModel_QuoteViewModels_Changed;
			}

			if (newPricesViewModel != null)
			{
				newPricesViewModel.QuoteViewModels_Changed += PricesViewModel_QuoteViewModels_Changed;
			}
		}

		/// <summary>
		/// The Border mouse events set this, and the overlay visitor and positioner read it.
		/// </summary>
		Border activeItem = null;

		private void Border_MouseEnter(object sender, MouseEventArgs e)
		{
			this.activeItem = (Border)sender;
		}

		private void Border_MouseLeave(object sender, MouseEventArgs e)
		{
			this.activeItem = null;
		}

		private void closeButton_Click(object sender, RoutedEventArgs e)
		{
			PricesViewModel model = this.DataContext as PricesViewModel;
			Button button = e.OriginalSource as Button;
			if (button != null && model != null)
			{
				// Each row's close button carries that row's QuoteViewModel as its DataContext.
				QuoteViewModel quoteViewModel = button.DataContext as QuoteViewModel;
				if (quoteViewModel != null)
					model.Remove(quoteViewModel);
			}
		}

		private void ShowChartMenuItem_Click(object sender, RoutedEventArgs e)
		{
			if (sender != null)
			{
				MenuItem menuItem = e.OriginalSource as MenuItem;
				var quoteViewModel = (sender as Control).DataContext as IQuoteViewModel;
				if (quoteViewModel != null)
				{
					var InstrumentID = quoteViewModel.QuoteRequest.Instrument.ID;
					if (menuItem != null)
					{
						// A chart request is raised only for menu items tagged with a
						// PriceBarDurationCommandIDs, passing the instrument ID; the click is
						// marked handled either way.
						if (menuItem.Tag != null && menuItem.Tag is PriceBarDurationCommandIDs)
						{
							PriceBarDurationCommandIDs commandID = (PriceBarDurationCommandIDs)menuItem.Tag;
							if (ShowChartContextMenuClick != null)
							{
								ShowChartContextMenuClick(commandID, InstrumentID, null);
							}
						}
					}
				}
			}
			e.Handled = true;

		}
	}

	/// <summary>
	/// The values are stored through ViewModel.GetValue and SetValue under string keys; note that
	/// Side uses the key "ActiveSide".
	/// </summary>
	public class ActiveSide : ViewModel
	{
		public Side Side
		{
			get { return (Side)GetValue("ActiveSide"); }
			set { SetValue("ActiveSide", value); }
		}

		public QuoteViewModel QuoteViewModel
		{
			get { return (QuoteViewModel)GetValue("QuoteViewModel"); }
			set { SetValue("QuoteViewModel", value); }
		}

		public PricesViewModel PricesViewModel
		{
			get { return (PricesViewModel)GetValue("PricesViewModel"); }
			set { SetValue("PricesViewModel", value); }
		}

		/// <summary>
		/// This produces text such as "&lt;side&gt; 1,000 units of &lt;name&gt; at &lt;price&gt;":
		/// N0 groups the amount, an amount of 1 gives "unit", and the price is added only when a
		/// quote exists.
		/// </summary>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder(this.Side.ToString());
			if (this.QuoteViewModel != null)
			{
				sb.Append(" ")
						.Append(this.QuoteViewModel.QuoteRequest.Amount.ToString("N0"))
						.Append(this.QuoteViewModel.QuoteRequest.Amount == 1 ? " unit " : " units ")
						.Append("of ")
						.Append(this.QuoteViewModel.QuoteRequest.Instrument.Name);
				var quote = this.QuoteViewModel.Quote;
				if (quote != null)
				{
					sb.Append(" at ")
							.Append(quote.Tick(this.Side).Price);
				}
			}
			return sb.ToString();
		}
	}

}
