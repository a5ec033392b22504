/*
 * Event arguments that carry no data beyond the base EventArgs.
 */
using System;


namespace Models
{
	public class OrderServiceEventArgs : EventArgs
	{
		public OrderServiceEventArgs()
		{ }
	}
}
