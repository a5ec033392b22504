/*
 * Code-behind for a quote display plus a converter for its spread. SpreadConverter turns an IQuote
 * into the offer-minus-bid difference counted in pips. QuoteControl reacts to each new IQuote
 * DataContext by formatting bid and offer through its PriceConverter resource and writing the
 * pieces straight into its two tick controls, then asks WPF to requery command state. Its
 * CanExecute handler allows commands only while the DataContext is an IQuote.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Models;
using PTPresentation.Commands;
using PTPresentation.Util;

namespace PTPresentation.Controls
{
	[ValueConversion(typeof(IQuote), typeof(string))]
	public class SpreadConverter : IValueConverter
	{
		/// <summary>
		/// Example: bid 1.2345, offer 1.2347 and PipSize 0.0001 give a difference of 0.0002, which
		/// is 2 pips, returned as "2.0". Anything that is not an IQuote returns null.
		/// </summary>
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			IQuote quote = value as IQuote;

			if (quote != null)
			{
				double diff = quote.Offer.Price - quote.Bid.Price;
				double pip = quote.Request.Instrument.PipSize;
				// A zero PipSize would divide by zero, so the raw price difference is shown
				// instead.
				if(pip ==0.0)
				    pip = 1.0;
				return string.Format("{0:0.0}", diff / pip);
			}

			return null;
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
	/// <summary>
	/// Interaction logic for QuoteControl.xaml
	/// </summary>
	public partial class QuoteControl
	{
        /// <summary>
        /// Both button texts default to null until set or bound.
        /// </summary>
        public static DependencyProperty BuyButtonTextProperty = DependencyProperty.Register("BuyButtonText",typeof(string), typeof(QuoteControl), new PropertyMetadata(null));
        public static DependencyProperty SellButtonTextProperty = DependencyProperty.Register("SellButtonText", typeof(string), typeof(QuoteControl), new PropertyMetadata(null));

        public string BuyButtonText
        {
            get { return GetValue(BuyButtonTextProperty) as string;  }
            set { SetValue(BuyButtonTextProperty, value); }
        }

        public string SellButtonText
        {
            get { return GetValue(SellButtonTextProperty) as string; }
            set { SetValue(SellButtonTextProperty, value); }
        }
		public QuoteControl()
		{
			InitializeComponent();

			this.DataContextChanged += QuoteControl_DataContextChanged;
		}

		/// <summary>
		/// update control
		/// </summary>
		void QuoteControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			IQuote quote = this.DataContext as IQuote;
			if (quote != null)
			{
				// The converter is a resource of this control and SetPrecision changes its state,
				// so precision must be set from the current instrument before either Convert call.
				var converter = this.Resources["PriceConverter"] as SegmentedPriceConverter;
				if (converter != null)
				{
					converter.SetPrecision(quote.Request.Instrument.Precision, quote.Request.Instrument.FractionalPrecision);

					// A null parameter selects the split into major, minor and fraction; bid goes
					// to the left tick control and offer to the right.
					SegmentedPrice s = (SegmentedPrice)converter.Convert(quote.Bid, null, null, null);

					this.leftTickControl.priceMajor.Text = s.priceMajor;
					this.leftTickControl.priceMinor.Text = s.priceMinor;
					this.leftTickControl.priceFraction.Text = s.priceFraction;

					s = (SegmentedPrice)converter.Convert(quote.Offer, null, null, null);

					this.rightTickControl.priceMajor.Text = s.priceMajor;
					this.rightTickControl.priceMinor.Text = s.priceMinor;
					this.rightTickControl.priceFraction.Text = s.priceFraction;
				}
				// if ticket is available refresh ButtonCommand.CanExecute 
				// see - http://msdn.microsoft.com/en-us/library/system.windows.input.commandmanager.invalidaterequerysuggested.aspx
				if(!sellButton.IsEnabled)   
					CommandManager.InvalidateRequerySuggested();
			}
		}

		/// <summary>
		/// Commands stay disabled whenever the DataContext is null or not an IQuote.
		/// </summary>
		private void CommandBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			var model = this.DataContext as IQuote;
			e.CanExecute = model != null;
		}
	}
}
