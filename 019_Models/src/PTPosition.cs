/*
 * Translates position codes such as LMTEOD into order type and time-in-force enums, and into
 * localized display labels. Every method that takes a string trims and upper-cases it before
 * matching the constants in PTPositionText. The string overload of
 * GetOrderTypeTimeInForceLocalizedDisplayText handles EXPIRED and MGNCALL itself. It sends every
 * other code through GetOrderTypeAndTimeInForceFromString and then the enum overload, so a code
 * that cannot be converted throws there. Labels are looked up by key in MainReferences.Strings.
 */
using System;
using BridgeTraderInterfaces;


namespace Models
{
	public class PTPosition
	{
		#region Constants

		/// <summary>
		/// PT defined text for specific orders.
		/// </summary>
		public class PTPositionText
		{
			/// <summary>
			/// Kept in upper case because inputs are upper-cased before they are compared with
			/// these constants, so a lower-case constant could never match.
			/// </summary>
			public const string market = "MARKET";			
			public const string expired = "EXPIRED";
			public const string margin = "MARGIN";
			public const string marginCall = "MGNCALL";
			public const string stopGoodUntilCancel = "STPGTC";
			public const string stopEndOfDay = "STPEOD";
			public const string stopGoodToWeek = "STPGTW";
			public const string limitGoodUntilCancel = "LMTGTC";
			public const string limitEndOfDay = "LMTEOD";
			public const string limitGoodUntilWeek = "LMTGTW";
			public const string excerciseGoodUntilCancel = "EXRGTC";
			public const string excerciseMarket = "EXRMKT";
			public const string excerciseEndOfDay = "EXREOD";
			public const string excerciseGoodUntilWeek = "EXRGTW";
		}

		#endregion


		#region Static methods

		/// <summary>
		/// Get the order type and time in force from the text passed in. The text is the order type, time in force code (ex. LMTEOD).
		/// </summary>
		/// <param name="orderTypeTimeInForceText"></param>
		/// <param name="orderType"></param>
		/// <param name="timeInForce"></param>
		public static void GetOrderTypeAndTimeInForceFromString( string orderTypeTimeInForceText, out BridgeTraderOrderType orderType, out BridgeTraderTimeInForce timeInForce )
		{
			// Trim and ToUpper let " lmteod" match LMTEOD; a null argument throws here.
			switch ( orderTypeTimeInForceText.Trim().ToUpper() )
			{
				// The market, expired and margin-call codes all map to a market order for the day.
				case PTPositionText.market:
				case PTPositionText.expired:
				case PTPositionText.marginCall:
					orderType = BridgeTraderOrderType.boMarket;
					timeInForce = BridgeTraderTimeInForce.tifDay;
					break;
				
				case PTPositionText.stopGoodUntilCancel:
					orderType = BridgeTraderOrderType.boStop;
					timeInForce = BridgeTraderTimeInForce.tifGoodUntilCancel;
					break;
				// The EOD codes map to tifGoodDay and the GTW codes to tifGoodWeek, for stop,
				// limit and exercise alike.
				case PTPositionText.stopEndOfDay:
					orderType = BridgeTraderOrderType.boStop;
					timeInForce = BridgeTraderTimeInForce.tifGoodDay;
					break;
				case PTPositionText.stopGoodToWeek:
					orderType = BridgeTraderOrderType.boStop;
					timeInForce = BridgeTraderTimeInForce.tifGoodWeek;
					break;

				case PTPositionText.limitGoodUntilCancel:
					orderType = BridgeTraderOrderType.boLimit;
					timeInForce = BridgeTraderTimeInForce.tifGoodUntilCancel;
					break;
				case PTPositionText.limitEndOfDay:
					orderType = BridgeTraderOrderType.boLimit;
					timeInForce = BridgeTraderTimeInForce.tifGoodDay;
					break;
				case PTPositionText.limitGoodUntilWeek:
					orderType = BridgeTraderOrderType.boLimit;
					timeInForce = BridgeTraderTimeInForce.tifGoodWeek;
					break;

				case PTPositionText.excerciseGoodUntilCancel:
					orderType = BridgeTraderOrderType.boExercise;
					timeInForce = BridgeTraderTimeInForce.tifGoodUntilCancel;
					break;
				// EXRMKT is the only exercise code that uses tifDay, and the enum overload maps
				// that back to the exercise-market label.
				case PTPositionText.excerciseMarket:
					orderType = BridgeTraderOrderType.boExercise;
					timeInForce = BridgeTraderTimeInForce.tifDay;
					break;
				case PTPositionText.excerciseEndOfDay:
					orderType = BridgeTraderOrderType.boExercise;
					timeInForce = BridgeTraderTimeInForce.tifGoodDay;
					break;
				case PTPositionText.excerciseGoodUntilWeek:
					orderType = BridgeTraderOrderType.boExercise;
					timeInForce = BridgeTraderTimeInForce.tifGoodWeek;
					break;

				// Any other code throws after the outs are set to market and day. That includes
				// MARGIN, which has a constant but no case here.
				default:
					orderType = BridgeTraderOrderType.boMarket;
					timeInForce = BridgeTraderTimeInForce.tifDay;
					throw new Exception( "Invalid order text string." );
			}
		}
		/// <summary>
		/// Gets the localized display text for the position type.
		/// </summary>
		/// <param name="positionTypeText"></param>
		/// <returns></returns>
		public static string GetPositionTypeLocalizedDisplayText( string positionTypeText )
		{
			CybeBex.Strings.PTStrings strings = MainReferences.Strings;

			// Returns only the broad order category and ignores the time in force, so STPGTC,
			// STPEOD and STPGTW all give the stop label.
			switch ( positionTypeText.Trim().ToUpper() )
			{
				case PTPositionText.market:
					return strings.GetValue( "lbl.order.market" );
				case PTPositionText.expired:
					return strings.GetValue( "lbl.order.expired" );
				case PTPositionText.margin:
					return strings.GetValue( "lbl.order.margin" );

				case PTPositionText.stopGoodUntilCancel:
				case PTPositionText.stopEndOfDay:
				case PTPositionText.stopGoodToWeek:
					return strings.GetValue( "lbl.order.stop" );
				
				case PTPositionText.limitGoodUntilCancel:
				case PTPositionText.limitEndOfDay:
				case PTPositionText.limitGoodUntilWeek:
					return strings.GetValue( "lbl.order.limit" );
				
				case PTPositionText.excerciseMarket:
				case PTPositionText.excerciseGoodUntilCancel:
				case PTPositionText.excerciseEndOfDay:
				case PTPositionText.excerciseGoodUntilWeek:
					return strings.GetValue( "lbl.order.excercise" );
				// MGNCALL and unknown codes give an empty string here instead of throwing.
				default:
					return string.Empty;
			}
		}
		/// <summary>
		/// Gets the localized order type and time in force from the string passed in. The string parameter is a predefined postion code (ex. LMTEOD).
		/// </summary>
		/// <param name="orderTypeTimeInForceText">String of one of the predefined codes.</param>
		/// <returns></returns>
		public static string GetOrderTypeTimeInForceLocalizedDisplayText( string orderTypeTimeInForceText )
		{
			CybeBex.Strings.PTStrings strings = MainReferences.Strings;
			string orderTypeTimeInForceCode = orderTypeTimeInForceText.Trim().ToUpper();

			// EXPIRED and MGNCALL are handled first, because the conversion below would turn them
			// into market/day and return the plain market label.
			switch ( orderTypeTimeInForceCode )
			{
				case PTPositionText.expired:
					return strings.GetValue( "lbl.expired.titlecase" );
				case PTPositionText.marginCall:
					return strings.GetValue( "lbl.order.margincall" );
				
				default:
					// convert text string to order type and time in force, then get the display string for the order type and time in force
					GetOrderTypeAndTimeInForceFromString( orderTypeTimeInForceCode, out BridgeTraderOrderType orderType, out BridgeTraderTimeInForce timeInForce );
					// Example: "lmteod" becomes boLimit with tifGoodDay and returns the
					// "lbl.order.limit.end.of.day" string, while MARGIN throws inside the
					// conversion.
					return GetOrderTypeTimeInForceLocalizedDisplayText( orderType, timeInForce );
			}
		}
		/// <summary>
		/// Gets the localized order type and time in force (display text).
		/// </summary>
		/// <param name="orderType"></param>
		/// <param name="timeInForce"></param>
		/// <returns></returns>
		public static string GetOrderTypeTimeInForceLocalizedDisplayText( BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce )
		{
			CybeBex.Strings.PTStrings strings = MainReferences.Strings;
			string orderTypeTimeInForceString;

			// Market ignores the time in force. Stop and limit accept only GTC, good-day and
			// good-week, so tifDay gives an empty string for them. Exercise also maps tifDay, to
			// its market label. Any pair not listed yields an empty string.
			switch ( orderType )
			{
				case BridgeTraderOrderType.boMarket:
					orderTypeTimeInForceString = strings.GetValue( "lbl.order.market" );
					break;

				case BridgeTraderOrderType.boStop:
					switch ( timeInForce )
					{
						case BridgeTraderTimeInForce.tifGoodUntilCancel:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.stop.good.until.cancel" );
							break;
						case BridgeTraderTimeInForce.tifGoodDay:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.stop.end.of.day" );
							break;
						case BridgeTraderTimeInForce.tifGoodWeek:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.stop.good.to.week" );
							break;
						default:
							orderTypeTimeInForceString = string.Empty;
							break;
					}
					break;

				case BridgeTraderOrderType.boLimit:
					switch ( timeInForce )
					{
						case BridgeTraderTimeInForce.tifGoodUntilCancel:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.limit.good.until.cancel" );
							break;
						case BridgeTraderTimeInForce.tifGoodDay:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.limit.end.of.day" );
							break;
						case BridgeTraderTimeInForce.tifGoodWeek:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.limit.good.until.week" );
							break;
						default:
							orderTypeTimeInForceString = string.Empty;
							break;
					}
					break;
				
				case BridgeTraderOrderType.boExercise:
					switch ( timeInForce )
					{
						case BridgeTraderTimeInForce.tifDay:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.excercise.market" );
							break;
						case BridgeTraderTimeInForce.tifGoodUntilCancel:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.excercise.good.until.cancel" );
							break;
						case BridgeTraderTimeInForce.tifGoodDay:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.excercise.end.of.day" );
							break;
						case BridgeTraderTimeInForce.tifGoodWeek:
							orderTypeTimeInForceString = strings.GetValue( "lbl.order.excercise.good.until.week" );
							break;
						default:
							orderTypeTimeInForceString = string.Empty;
							break;
					}
					break;
				
				default:
					orderTypeTimeInForceString = string.Empty;
					break;
			}

			return orderTypeTimeInForceString;
		}

		#endregion
	}
}
