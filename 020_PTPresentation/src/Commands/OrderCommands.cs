/*
 * Defines order-related commands as static GlobalRoutedUICommand fields, each built from a
 * delegate that produces its display text, plus a way to refresh those texts at run time. Each
 * delegate runs once when the static fields initialize, so Strings.Instance must already answer by
 * then. Calling UpdateTexts reruns every delegate and raises PropertyChanged for Text, so anything
 * bound to a command's Text picks up new values from Strings.Instance. Commands built with fixed
 * literals keep the same text.
 */
using System;
using System.Reflection;
using System.Windows.Input;
using Models;
using PTPresentation.Util;

namespace PTPresentation.Commands
{
	public class OrderCommands
	{
		private OrderCommands()
		{
		}

		/// <summary>
		/// Walks the public fields of OrderCommands by reflection; GetValue(null) works because
		/// they are static. A command is only refreshed if it is a public field of type
		/// GlobalRoutedUICommand; any other field gives null from the as cast and is skipped.
		/// </summary>
		public static void UpdateTexts()
		{
			foreach (var fi in typeof(OrderCommands).GetFields())
			{
				var cmd = fi.GetValue(null) as GlobalRoutedUICommand;
				if (cmd != null)
				{
					cmd.UpdateText();
				}
			}
		}

		/// <summary>
		/// The first argument supplies the Text and the second is the Name; Name stays fixed while
		/// Text can change through UpdateTexts.
		/// </summary>
		public static readonly GlobalRoutedUICommand Buy = new GlobalRoutedUICommand(()=> Strings.Instance.buy, "Buy", typeof(IPTOrder));

		public static readonly GlobalRoutedUICommand Sell = new GlobalRoutedUICommand(()=> Strings.Instance.sell, "Sell", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Bid = new GlobalRoutedUICommand(() => Strings.Instance.bid, "Bid", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand Offer = new GlobalRoutedUICommand(() => Strings.Instance.offer, "Offer", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DepthBuy = new GlobalRoutedUICommand(()=>"DepthBuy", "DepthBuy", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DepthSell = new GlobalRoutedUICommand(() => "DepthSell", "DepthSell", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DepthBuySell = new GlobalRoutedUICommand(() => "DepthBuySell", "DepthBuySell", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand StrategyChanged = new GlobalRoutedUICommand(() => Strings.Instance.strategy_type, "StrategyChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand OrderTicketChanged = new GlobalRoutedUICommand(() => "OrderTicketChanged", "OrderTicketChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand DealableRequestChanged = new GlobalRoutedUICommand(() => "DealableRequestChanged", "DealableRequestChanged", typeof(IPTOrder));

        public static readonly GlobalRoutedUICommand PriceInTypeChanged = new GlobalRoutedUICommand(() => "PriceInTypeChanged", "PriceInTypeChanged", typeof(IPTOrder));

		public static readonly GlobalRoutedUICommand Close = new GlobalRoutedUICommand(()=> Strings.Instance.close, "Close", typeof(IPTOrder));

		public static readonly GlobalRoutedUICommand Cancel = new GlobalRoutedUICommand(()=> Strings.Instance.cancel, "Cancel", typeof(IPTOrder));

		/// <summary>
		/// This Name contains a space, so it differs from the field name; the same holds for
		/// ViewBlotter and ViewDetails.
		/// </summary>
		public static readonly GlobalRoutedUICommand ManageRisk = new GlobalRoutedUICommand(()=> Strings.Instance.manage_risk, "Manage Risk", typeof(IPTOrder));

		public static readonly GlobalRoutedUICommand ViewBlotter = new GlobalRoutedUICommand(()=> Strings.Instance.view_in_blotter, "View in blotter", typeof(IPTOrder));

		public static readonly GlobalRoutedUICommand ViewDetails = new GlobalRoutedUICommand(()=> Strings.Instance.view_details,"View details", typeof(IPTOrder));
	}

	/// <summary>
	/// RoutedUICommand whose Text can be recomputed from its delegate; INotifyPropertyChanged lets
	/// bindings to Text see the new value.
	/// </summary>
	public class GlobalRoutedUICommand : RoutedUICommand, System.ComponentModel.INotifyPropertyChanged
	{
		private readonly Func<string> texter;

		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// texter is called once here to give the base constructor its first Text, and it is kept
		/// for later UpdateText calls.
		/// </summary>
		public GlobalRoutedUICommand(Func<string> texter, string name, Type ownerType)
			: base(texter(), name, ownerType)
		{
			this.texter = texter;
		}

		public void UpdateText()
		{
			this.Text = texter();
			// Listeners are notified only after Text has been reassigned, so a handler reading
			// Text sees the new value.
			if (PropertyChanged != null)
			{
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Text"));
			}
		}
	}
}
