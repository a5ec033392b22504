/*
 * Splits a price into three display pieces and shows them in a control. SegmentedPriceConverter
 * formats the price with Precision + FractionalPrecision decimals and cuts the string from its
 * right end into a major part, a BigNums-wide minor part and a FractionalPrecision-wide fraction.
 * On request it returns a single piece or a percentage form instead. SegmentedPricePair holds a
 * bid and an offer result together, and SegmentedPriceControl recolours its three named text
 * blocks when PriceForeground changes.
 */
using System;
using System.Globalization;
using System.Text;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using PTPresentation.Util;
using Models;

namespace PTPresentation.Controls
{
	[ValueConversion(typeof(PriceTick), typeof(string))]
	public class SegmentedPriceConverter : IValueConverter
	{
		/// <summary>
		/// Returned for a null value: three empty strings and an Unknown direction.
		/// </summary>
		readonly SegmentedPrice nullPrice = new SegmentedPrice("", "", "", PriceDirection.Unknown);

		/// <summary>
		/// Index n gives a format with n decimal places; index 0 is "0", an integer format.
		/// </summary>
		private string[] formats = new [] { "0", ".0", ".00", ".000", ".0000", ".00000", ".000000", ".0000000", ".00000000", ".000000000", ".0000000000" };

		public SegmentedPriceConverter()
		{
			BigNums = 2;
			Precision = 4;              // default to something sane
			FractionalPrecision = 1;
		}
		public uint Precision { set; get; }
		public uint BigNums { set; get; }
		public uint FractionalPrecision { set; get; }
		
		public void SetPrecision(uint precision, uint fractionalPrecision)
		{
			Precision = precision;
			FractionalPrecision = fractionalPrecision;
		}

		public object Convert(Object value, Type targetType, Object parameter, CultureInfo culture)
		{
			if (value == null)
			{
				return nullPrice;
			}

			// Get double Price / PriceDirection
			Double price = 0.0;
			PriceDirection dir = PriceDirection.Unknown;
			if (value is PriceTick)
			{
				price = ((PriceTick)value).Price;
				dir = ((PriceTick)value).Direction;
			}
			else if (value is double)
			{
				price = (double)value;
			}

			uint numDigits = Precision + FractionalPrecision;
			// With the defaults Precision 4 and FractionalPrecision 1 this is 5, giving ".00000";
			// counts of 11 or more are built by toFormat instead. The string follows the current
			// culture, not the culture argument.
			string format = numDigits < (uint)formats.Length ? formats[numDigits] : toFormat(numDigits);
			string sPrice = price.ToString(format);

			var formatString = parameter as string;

			// A parameter of "major", "minor" or "fraction", in any case, returns only that piece
			// as a string instead of a SegmentedPrice.
			if ("major".Equals(formatString, StringComparison.InvariantCultureIgnoreCase))
			{
				return this.major(sPrice);
			}
			if ("minor".Equals(formatString, StringComparison.InvariantCultureIgnoreCase))
			{
				return this.minor(sPrice);
			}
			if ("fraction".Equals(formatString, StringComparison.InvariantCultureIgnoreCase))
			{
				return fract(sPrice);
			}

			string major;
			string minor;
			string fraction;

			// Any other string parameter switches to percentage form: 0.1234 gives 12.34 in major,
			// with " %" removed if the formatted text contains it, and "%" in both other parts. A
			// non-string parameter keeps the split.
			if (parameter is string)
			{
				major = string.Format("{0:P2}", price);
				major = major.Replace(" %", "");
				minor = "%";
				fraction = "%";
			}
			else
			{
				// Example with the defaults: 1.23456 formats as "1.23456", so major is "1.23",
				// minor is "45" and fraction is "6".
				major = this.major(sPrice);
				minor = this.minor(sPrice);
				fraction = this.fract(sPrice);
			}
			return new SegmentedPrice(major, minor, fraction, dir);
		}

		public object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}

		private string toFormat(uint p)
		{
			var sb = new StringBuilder(".");
			for (int i = 0; i < p; ++i)
			{
				sb.Append('0');
			}
			return sb.ToString();
		}

		/// <summary>
		/// All three pieces are measured from the right end, so the formatted string must be at
		/// least BigNums + FractionalPrecision characters long.
		/// </summary>
		protected string major(string s)
		{
			return s.Substring(0, s.Length - (int)(BigNums + FractionalPrecision));
		}

		protected string minor(string s)
		{
			return s.Substring(s.Length - (int)(BigNums + FractionalPrecision), (int)BigNums);
		}

		protected string fract(string s)
		{
			return s.Substring(s.Length - (int)FractionalPrecision);
		}
	}

	/// <summary>
	/// Immutable pair of bid and offer segments. PropertyChanged is set to null in the constructor
	/// because a struct constructor must assign every field.
	/// </summary>
	public struct SegmentedPricePair : INotifyPropertyChanged
	{
		public readonly SegmentedPrice bid;
		public readonly SegmentedPrice offer;

		public event PropertyChangedEventHandler PropertyChanged;

		public SegmentedPricePair(SegmentedPrice bid, SegmentedPrice offer)
		{
			this.bid = bid;
			this.offer = offer;
			this.PropertyChanged = null;
		}

		public SegmentedPrice Bid { get { return this.bid; }}
		public SegmentedPrice Offer { get { return this.offer; }}

		private void OnPropertyChanged(string name)
		{
			if (PropertyChanged != null)
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(name));
			}
		}
	}

	/// <summary>
	/// Interaction logic for SegmentedPriceControl.xaml
	/// </summary>
	public partial class SegmentedPriceControl
	{
		public static readonly DependencyProperty PriceForegroundProperty = DependencyProperty.Register("PriceForeground", typeof(Color), typeof(SegmentedPriceControl), new FrameworkPropertyMetadata(Colors.Black, OnPriceForegroundChanged));

		public SegmentedPriceControl()
		{
			InitializeComponent();
		}

		public Color PriceForeground
		{
			get { return (Color)GetValue(PriceForegroundProperty); }
			set { SetValue(PriceForegroundProperty, value); }
		}

		private static void OnPriceForegroundChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
		{
			var control = (SegmentedPriceControl)o;
			// While the control is disabled, a colour change is not applied by this callback.
			if (!control.IsEnabled)
			{
				return;
			}

			foreach (var name in new[] { "priceMajor", "priceMinor", "priceFraction" })
			{
				var text = (TextBlock)control.FindName(name);
				if (text != null)
				{
					// A new brush is made for each text block; a name that FindName cannot resolve
					// is skipped.
					text.Foreground = new SolidColorBrush(control.PriceForeground);
				}
			}
		}
	}
}
