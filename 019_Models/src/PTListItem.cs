/*
 * A combo box item that pairs a value object with a display string and raises PropertyChanged when
 * the display text changes. The static SetControl binds a list of these items to a WinForms
 * ComboBox and points DisplayMember and ValueMember at the display and valueObject properties by
 * name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Forms;

namespace Models
{
	public class PTListItem<T> : INotifyPropertyChanged
	{
		#region Member Variables

		// display member for comboboxes
		private const string displayMember = "display";
		// value member for comboboxes
		private const string valueMember = "valueObject";

		// value
		private readonly string mValue;
		// display
		private string mDisplay;

		#endregion


		#region INotifyPropertyChanged implementation

		public event PropertyChangedEventHandler PropertyChanged;

		#endregion


		#region Constructor

		public PTListItem( T value, string display )
		{
			this.mDisplay = display;
			this.valueObject = value;
			// The value string is captured once here, so later changes inside the value object
			// never reach value, and a null value throws at this call.
			this.mValue = value.ToString();
		}

		#endregion


		#region Props

		public TextAlignment WPFTextAlignment { get; set; }
		/// <summary>
		/// Value object for this list item.
		/// </summary>
		public T valueObject { get; }
		/// <summary>
		/// Value string representation.
		/// </summary>
		public virtual string value { get { return mValue; } }
		/// <summary>
		/// Convert value into int.
		/// </summary>
		public int valueToInteger { get { return Convert.ToInt32( valueObject ); } }
		/// <summary>
		/// Display string representation.
		/// </summary>
		public string display
		{
			get { return mDisplay; }
			set
			{
				mDisplay = value;
				this.OnPropertyChanged( displayMember );
			}
		}

		#endregion


		#region Public methods

		public override string ToString()
		{
			// Returns the display text, which is what a WinForms list shows for an item when no
			// DisplayMember is set.
			return mDisplay;
		}
		public static void SetControl( ComboBox comboBox, IList<PTListItem<T>> list, int selectedIndex = -1 )
		{
			comboBox.SetControl( list, selectedIndex );
			comboBox.DisplayMember = displayMember;
			comboBox.ValueMember = valueMember;
		}

		#endregion


		#region Event handling

		protected void OnPropertyChanged( string name )
		{
			this.PropertyChanged?.Invoke( this, new PropertyChangedEventArgs( name ) );
		}

		#endregion
	}
}
