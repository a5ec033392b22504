using System;
using System.ComponentModel;


namespace Models
{
	/// <summary>
	/// Price paired with its movement relative to an earlier tick. The fields are readonly, so a
	/// tick never changes after construction.
	/// </summary>
	public struct PriceTick : INotifyPropertyChanged
	{
		#region Member Variables

		public event PropertyChangedEventHandler PropertyChanged;

		private readonly double m_price;
		public readonly PriceDirection m_direction;

		#endregion


		#region Constructors

		/// <summary>
		/// Create a PriceTick object with the price, and direction specified.
		/// </summary>
		/// <param name="price">Double value.</param>
		/// <param name="direction">PriceDirection of the tick.</param>
		public PriceTick( double price, PriceDirection direction )
		{
			m_price = price;
			m_direction = direction;
			
			// A struct constructor must assign every field, including the event's backing field.
			PropertyChanged = null;
		}
		/// <summary>
		/// Create a PriceTick object with the price specified, and compared to the other prices passed in to see if is up or down from the last price.
		/// </summary>
		/// <param name="price">Double value.</param>
		/// <param name="comparedTo">PriceTick object price is compared to to see if the direction is up or down.</param>
		public PriceTick( double price, PriceTick comparedTo )
			: this( price, comparedTo, true )
		{
		}
		/// <summary>
		/// Create a PriceTick object with the price specified, and compared to the other prices passed in to see if is up or down from the last price.
		/// </summary>
		/// <param name="price">Double value.</param>
		/// <param name="comparedTo">PriceTick object price is compared to to see if the direction is up or down.</param>
		/// <param name="keepDirectionOnUnch">If true, keeps the direction of the comparedTo PriceTick if the price direction is unchanged instead of setting it to unchanged.</param>
		public PriceTick( double price, PriceTick comparedTo, bool keepDirectionOnUnch )
		{
			m_price = price;
			// Assigned only to satisfy definite assignment. The branches below replace it.
			m_direction = PriceDirection.UNCH;
			PropertyChanged = null;

			// set the price direction
			if ( price < comparedTo.Price )
			{
				m_direction = PriceDirection.DOWN;
			}
			else if ( price > comparedTo.Price )
			{
				m_direction = PriceDirection.UP;
			}
			else
			{
				// else the price is equal, so set direction to the same (if applicable)
				m_direction = keepDirectionOnUnch ? comparedTo.m_direction : PriceDirection.UNCH;
			}
		}
		/// <summary>
		/// Create a PriceTick object with the price specified and a direction of PriceDirection.UNCH.
		/// </summary>
		/// <param name="price">Double value.</param>
		public PriceTick( double price )
			: this( price, PriceDirection.UNCH )
		{
		}

		#endregion


		#region Accessors

		/// <summary>
		/// Return the ticks price.
		/// </summary>
		public double Price { get { return m_price; } }
		/// <summary>
		/// Get the direction of this tick.
		/// </summary>
		public PriceDirection Direction { get { return m_direction; } }

		#endregion


		#region Private methods

		private void OnPropertyChanged( string name )
		{
			if ( this.PropertyChanged != null )
				this.PropertyChanged( this, new PropertyChangedEventArgs( name ) );
		}

		#endregion
	}
}
