/*
 * Extension methods that bind a list to a WinForms ComboBox and optionally select an item.
 * ClearControl binds an empty array through the same path, with no selection.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;


namespace Models
{
	public static class ComboBoxExtensions
	{
		public static void ClearControl( this ComboBox comboBox )
		{
			comboBox.SetControl( new object[] { } );
		}
		public static void SetControl<T>( this ComboBox comboBox, IList<T> list, int selectedIndex = -1 )
		{
			comboBox.DataSource = list;

			// An out-of-range index, including the default -1, is ignored and leaves whatever
			// selection the binding produced.
			if ( selectedIndex > -1 && selectedIndex < list.Count )
			{
				comboBox.SelectedIndex = selectedIndex;
			}
		}
	}
}
