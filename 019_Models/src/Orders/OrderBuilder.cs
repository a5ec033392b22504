/*
 * Builds order request objects for the bridge trader: open spot orders, open option orders, closes
 * and cancels. Each object comes from CreateOrderObject, which picks the concrete class and stamps
 * a new GUID client order ID. The static GetOpenOrderObject then fills open orders, and there a
 * positive strike, not the method called, decides between option and spot. A negative commission
 * means no override, and the overloads without a commission pass -1.
 */
namespace Models.Orders
{
    using System;
    using Models.Application;
    using BridgeTraderInterfaces;
    using FxBPricesInterfaces;
    using EvtaTro.ProTrader.Model.Interfaces;
    using LoggerConstants = EvtaTro.ProTrader.Model.Interfaces.LoggerConstants;

    public class OrderBuilder : ICreateOrder
    {
        #region Internal Constructor...

        internal OrderBuilder()
        {
        }

        #endregion

        #region ICreateOrder Members...

        /// <summary>
        /// Strike 0 forces a spot object, so the option type, the DateTime.Now expiry and the hedge
        /// type passed here are never applied. Both contingent prices are 0, so those legs stay
        /// unset.
        /// </summary>
        public IOrderOpenSpot GetOpenSpotOrder(BridgeTraderBuyIndicator buyIndicator,
                                               BridgeTraderOrderType orderType,
                                               BridgeTraderTimeInForce timeInForce,
                                               string symbol,
                                               double? requestPrice,
                                               int quantity,
                                               long personNumber,
                                               double commission)
        {
            return GetOpenOrderObject(buyIndicator, orderType, timeInForce, symbol, requestPrice, quantity,
                personNumber, 0, BridgeTraderOptionType.NA, DateTime.Now, commission,
                BridgeTraderTimeInForce.NA, 0, BridgeTraderTimeInForce.NA, 0, default(HedgeType)) as IOrderOpenSpot;
        }

        public IOrderOpenSpot GetOpenSpotOrder(BridgeTraderBuyIndicator buyIndicator,
                                               BridgeTraderOrderType orderType,
                                               BridgeTraderTimeInForce timeInForce,
                                               string symbol,
                                               double? requestPrice,
                                               int quantity,
                                               long personNumber)
        {
            // Passing -1 leaves CommissionOverride unset, since only values of 0 or more are
            // applied.
            return GetOpenSpotOrder(buyIndicator, orderType, timeInForce, symbol,
                requestPrice, quantity, personNumber, -1);
        }

        public IOrderOpenOption GetOpenOptionOrder(BridgeTraderBuyIndicator buyIndicator,
                                                   BridgeTraderOrderType orderType,
                                                   BridgeTraderTimeInForce timeInForce,
                                                   string symbol,
                                                   double? requestPrice,
                                                   int quantity,
                                                   long personNumber,
                                                   double strike,
                                                   BridgeTraderOptionType optionType,
                                                   DateTime expireDate,
                                                   double commission,
                                                   HedgeType hedgeType)
        {
            // The strike is passed through unchanged, and only a strike above 0 makes
            // GetOpenOrderObject build an option object.
            return GetOpenOrderObject(buyIndicator, orderType, timeInForce, symbol, requestPrice, quantity,
                personNumber, strike, optionType, expireDate, commission, BridgeTraderTimeInForce.NA, 0, BridgeTraderTimeInForce.NA, 0, hedgeType)
                as IOrderOpenOption;
        }

        public IOrderOpenOption GetOpenOptionOrder(BridgeTraderBuyIndicator buyIndicator,
                                             BridgeTraderOrderType orderType,
                                             BridgeTraderTimeInForce timeInForce,
                                             string symbol,
                                             double? requestPrice,
                                             int quantity,
                                             long personNumber,
                                             double strike,
                                             BridgeTraderOptionType optionType,
                                             DateTime expireDate,
                                             HedgeType hedgeType)
        {
            return GetOpenOptionOrder(buyIndicator, orderType, timeInForce, symbol,
                requestPrice, quantity, personNumber,
                strike, optionType, expireDate, -1, hedgeType);
        }

        /// <summary>
        /// The order number to close is stored as text in OpenTransactionNumber. A commission of 0
        /// is still applied as an override; only negative values are skipped.
        /// </summary>
        public IOrderClose GetCloseOrder(int quantity,
                                         int orderNumber,
                                         double? requestPrice,
                                         double commission,
                                         BridgeTraderOrderType orderType,
                                         BridgeTraderTimeInForce timeInForce)
        {
            IOrderClose orderClose = CreateOrderObject(OrderObjectType.Close) as IOrderClose;
            orderClose.OpenTransactionNumber = orderNumber.ToString();
            orderClose.OrderType = orderType;
            orderClose.TimeInForce = timeInForce;
            orderClose.Quantity = quantity;
            orderClose.RequestedPrice = requestPrice;

            if (commission >= 0)
            {
                orderClose.CommissionOverride = commission;
            }

            return orderClose;
        }

        /// <summary>
        /// A cancel carries only the order number and the generated client ID.
        /// </summary>
        public IOrderCancel GetCancelOrder(int orderNumber)
        {
            IOrderCancel orderCancel = CreateOrderObject(OrderObjectType.Cancel) as IOrderCancel;
            orderCancel.OpenTransactionNumber = orderNumber.ToString();

            return orderCancel;
        }

        #endregion

        #region Private Methods...

        /// <summary>
        /// Sets the common fields first, then the option-only fields when the created object is an
        /// IOrderOpenOption, then the order type, time in force, commission and contingent legs.
        /// Contingent stop and limit legs are set only for prices above 0. The ICreateOrder methods
        /// here always pass 0, so only direct callers of this static method create those legs.
        /// </summary>
        public static IOrderOpen GetOpenOrderObject(BridgeTraderBuyIndicator buyIndicator,
                                                     BridgeTraderOrderType orderType,
                                                     BridgeTraderTimeInForce timeInForce, string strSymbol,
                                                     double? dblRequestPrice, long lngQty,
                                                     long lngPersonNumber, double dblStrike,
                                                     BridgeTraderOptionType putInd, DateTime expiryDate,
                                                     double commission, BridgeTraderTimeInForce contingentStopTimeInForce,
                                                     double dContStpReqPrice,
                                                     BridgeTraderTimeInForce contingentLimitTimeInForce,
                                                     double dContLimReqPrice,
                                                     HedgeType hedgeType)
        {
            IOrderOpen orderOpen = null;

            // For example, strike 1.25 gives a COrderOpenOption, and strike 0 or a negative strike
            // gives a COrderOpenSpot.
            if (dblStrike > 0)
            {
                orderOpen = CreateOrderObject(OrderObjectType.OpenOption) as IOrderOpen;
            }
            else
            {
                orderOpen = CreateOrderObject(OrderObjectType.OpenSpot) as IOrderOpen;
            }

            // The person number is stored as its decimal string, so 12345 becomes "12345". Callers
            // here pass int quantities, so the int cast below keeps the value.
            orderOpen.PersonNumber = lngPersonNumber.ToString();
            orderOpen.Quantity = (int)lngQty;
            orderOpen.BuyIndicator = buyIndicator;
            // The symbol is stored in the form that ApplicationModel.SymbolLongName returns, not
            // as passed in.
            orderOpen.Symbol = ApplicationModel.SymbolLongName(strSymbol);
            orderOpen.RequestedPrice = dblRequestPrice;

            IOrderOpenOption optionOrderOpen = orderOpen as IOrderOpenOption;
            if (optionOrderOpen != null)
            {
                optionOrderOpen.Strike = dblStrike;
                optionOrderOpen.ExpireDate = expiryDate;
                optionOrderOpen.OptionType = putInd;
                optionOrderOpen.HedgeType = hedgeType;
            }

            orderOpen.OrderType = orderType;
            orderOpen.TimeInForce = timeInForce;

            if (commission >= 0)
            {
                orderOpen.CommissionOverride = commission;
            }

            // The price and its time in force are copied together, and only when the price is
            // positive; for 0 or less, neither is touched.
            if (dContStpReqPrice > 0)
            {
                orderOpen.ContingentStop.RequestedPrice = dContStpReqPrice;
                orderOpen.ContingentStop.TimeInForce = contingentStopTimeInForce;
            }

            if (dContLimReqPrice > 0)
            {
                orderOpen.ContingentLimit.RequestedPrice = dContLimReqPrice;
                orderOpen.ContingentLimit.TimeInForce = contingentLimitTimeInForce;
            }

            return orderOpen;
        }

        /// <summary>
        /// Each call makes a fresh object with a new GUID ClientOrderID, so two orders built from
        /// the same inputs still differ in that ID. A value outside the four enum members returns
        /// null.
        /// </summary>
        static IOrder CreateOrderObject(OrderObjectType objType)
        {
            IOrder result = null;

            switch (objType)
            {
                case OrderObjectType.OpenSpot:
                    result = new COrderOpenSpot();
                    break;

                case OrderObjectType.OpenOption:
                    result = new COrderOpenOption();
                    break;

                case OrderObjectType.Close:
                    result = new COrderClose();
                    break;

                case OrderObjectType.Cancel:
                    result = new COrderCancel();
                    break;
            }

            if (result != null)
            {
                // The ID is stamped only when a concrete object was created, which skips the null
                // case.
                result.ClientOrderID = Guid.NewGuid().ToString();
            }

            return result;
        }

        #endregion

        #region OrderObjectType Enum...

        /// <summary>
        /// Selects the concrete class in CreateOrderObject; being private, it is used only inside
        /// this builder.
        /// </summary>
        private enum OrderObjectType
        {
            OpenSpot,
            OpenOption,
            Close,
            Cancel
        }

        #endregion
    }
}
