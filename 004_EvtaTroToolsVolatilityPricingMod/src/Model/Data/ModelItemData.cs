/*
 * Holds one model row's data: a strike list with a selected index, and three stored numbers
 * (volatility, call and put values). A mode-routed Value property reads or writes whichever of the
 * three the current mode picks.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Data
{
	public class ModelItemData
	{
		public int SelectedStrikeIndex { get; set; }
		public double[] Strikes { get; set; }

		public VolatilityPricingModelMode VolatilityPricingModelMode { get; set; }
		/// <summary>
		/// Routes through VolatilityPricingModelMode. For a mode outside the three cases, get
		/// returns 0.0 and set discards the value.
		/// </summary>
		public double Value
		{
			get
			{
				switch (VolatilityPricingModelMode)
				{
					default:
						return 0.0;
					case VolatilityPricingModelMode.Volatility:
						return Volatility;
					case VolatilityPricingModelMode.Calls:
						return Calls;
					case VolatilityPricingModelMode.Puts:
						return Puts;
				}
			}
			set
			{
				switch (VolatilityPricingModelMode)
				{
					default:
						break;
					case VolatilityPricingModelMode.Volatility:
						Volatility = value;
						break;
					case VolatilityPricingModelMode.Calls:
						Calls = value;
						break;
					case VolatilityPricingModelMode.Puts:
						Puts = value;
						break;
				}
			}
		}
		/// <summary>
		/// Indexes Strikes directly, so a null array or an index outside 0..Length-1 throws.
		/// </summary>
		public double SelectedStrike
		{
			get
			{
				return Strikes[SelectedStrikeIndex];
			}
		}

		public double Volatility { get; set; }
		public double Puts { get; set; }
		public double Calls { get; set; }

		public double ModelValue
		{
			get
			{
				return modelValue;
			}
			set
			{
				modelValue = value;
			}
		}
		private double modelValue;
	}
}
