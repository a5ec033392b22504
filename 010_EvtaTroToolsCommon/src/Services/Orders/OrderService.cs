/*
 * Connects the application's Order data to a bridge trading interface and an FX price source. The
 * constructor subscribes to the bridge's ExecutionStatus event. Each notification is split into
 * successful and rejected reference orders keyed by transaction number and re-raised as
 * OrderExecuted. CanPlaceOrders requires a customer account that may trade cash or options. The
 * conversion helpers turn an Order into a spot or option limit day order, taking a missing price
 * from the price source and the person number from the user ID.
 */
using System;
using System.Collections.Generic;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.FxPrices;
using EvtaTro.Tools.Common.Services.Logging;
using Models.Application;

namespace EvtaTro.Tools.Common.Services.Orders
{
  /// <summary>
  /// Carries the split result of one execution notification to OrderExecuted subscribers.
  /// </summary>
  public class OrderPlacementEventArgs : EventArgs
  {
    public readonly OrderPlacementResult Results;
    public OrderPlacementEventArgs(OrderPlacementResult results)
    {
      Results = results;
    }
  }

  public class OrderService : IOrderService
  {
    private readonly IBridgeTrader m_BridgeTrader;
    private readonly IFxBPricesRemote2 m_FxBRemote;

    public event EventHandler<OrderPlacementEventArgs> OrderExecuted;

    /// <summary>
    /// fxBRemote is passed by ref but only read. The field keeps the reference the caller's
    /// variable held at construction, so later reassigning that variable does not affect this
    /// service.
    /// </summary>
    public OrderService(IBridgeTrader bridgeTrader, ref IFxBPricesRemote2 fxBRemote)
    {
      m_BridgeTrader = bridgeTrader;
      m_FxBRemote = fxBRemote;
      m_BridgeTrader.ExecutionStatus += m_BridgeTrader_ExecutionStatus;
    }

    /// <summary>
    /// Orders with no result, or whose transaction number is not an integer, go into neither list.
    /// Example: TransactionNumber "123" with Success true becomes a successful Order with
    /// OrderNumber 123, while "abc" adds nothing.
    /// </summary>
    void m_BridgeTrader_ExecutionStatus(object sender, ExecutionStatusEventArgs e)
    {
      var successfulOrders = new List<Order>();
      var rejectedOrders = new List<Order>();

      foreach (IOrder order in e.Orders)
      {
        IOrderResult result = order.ExecutionResult;
        int transactionNumber;
        if (result != null && int.TryParse(result.TransactionNumber, out transactionNumber))
        {
          var refOrder = new Order {OrderNumber = transactionNumber};
          if (result.Success)
          {
            successfulOrders.Add(refOrder);
          }
          else
          {
            rejectedOrders.Add(refOrder);
          }
        }
      }
      // The unbraced if guards only the foreach. Each unknown result adds one rejected order
      // numbered -1, so the count of unknowns is kept but not their identity.
      if (e.UnknownResults != null)
      foreach (IOrderResult result in e.UnknownResults)
      {
        rejectedOrders.Add(new Order {OrderNumber = -1});
      }

      RaiseOrderExecuted(new OrderPlacementResult(successfulOrders, rejectedOrders));
    }

    /// <summary>
    /// Runs synchronously inside the bridge's ExecutionStatus handler, so subscribers run on
    /// whatever thread the bridge raises that event on.
    /// </summary>
    private void RaiseOrderExecuted(OrderPlacementResult result)
    {
      if (OrderExecuted != null)
      {
        OrderExecuted(this, new OrderPlacementEventArgs(result));
      }
    }

    public bool CanPlaceOrders
    {
      get
      {
        // True only for the customer person type with at least one of the cash or option trading
        // rights; any other person type gives false.
        return m_BridgeTrader.PersonType == BridgeTraderPersonTypes.BridgeTraderPersonCustomer &&
               (m_BridgeTrader.CanTradeCash || m_BridgeTrader.CanTradeOptions);
      }
    }

    private static OrderSuccessCode GetSuccessCode(IOrder order)
    {
      return (OrderSuccessCode) order.ExecutionResult.SuccessCode;
    }

    /// <summary>
    /// Steps run in a fixed order: buy indicator, price, then person number. Fetching the price may
    /// call the price source, and a non-customer person type throws ArgumentException. Spot orders
    /// return before the option type is mapped, so they never reach the call/put
    /// NotSupportedException. Option orders fetch the quote again only to read its expiration date.
    /// </summary>
    private IOrderOpen ConvertOrder(Order order)
    {
      var bridgeTraderBuyIndicator = GetBridgeTraderBuyIndicator(order.BuySell);
      var requestedPrice = GetRequestedPrice(order);
      // Convert.ToInt32 parses the user ID string and throws FormatException if it is not numeric.
      var personNumber = Convert.ToInt32(GetPersonNumber());

      if (order.IsSpotOrder)
      {
        return
          ApplicationModel.OrderBuilderInstance.GetOpenSpotOrder(bridgeTraderBuyIndicator, BridgeTraderOrderType.BridgeTraderLimitOrder,
                                                BridgeTraderTimeInForce.BridgeTraderDayOrder, order.Symbol, requestedPrice,
                                                order.Quantity, personNumber);
      }

      var bridgeTraderOptionType = GetBridgeTraderOptionType(order.Type);

      var optionQuote =
        m_FxBRemote.GetOptionQuote(order.Symbol, order.Tenor, GetFxbOptionType(order.Type), order.Strike);
      var expireDate = optionQuote.ExpirationDate;

      return
        ApplicationModel.OrderBuilderInstance.GetOpenOptionOrder(bridgeTraderBuyIndicator, BridgeTraderOrderType.BridgeTraderLimitOrder,
                                                BridgeTraderTimeInForce.BridgeTraderDayOrder, order.Symbol, requestedPrice, order.Quantity, personNumber,
                                                order.Strike, bridgeTraderOptionType, expireDate, HedgeType.HedgeTypePrint);
    }

    /// <summary>
    /// Takes the last price of the symbol's company prices, wrapped in PricesService.
    /// </summary>
    private double GetRequestedPriceForSpotOrder(Order order)
    {
      var prices = new PricesService(m_FxBRemote.get_CompanyPrices(order.Symbol));
      return prices.GetLast();
    }

    /// <summary>
    /// An explicit price is always used. Otherwise a CASH order takes the last price. Any other
    /// order takes the option quote: a buy takes the offer advisory price and a sell the bid
    /// advisory price. This branch tests Type == CASH, whereas ConvertOrder branches on
    /// IsSpotOrder.
    /// </summary>
    private double? GetRequestedPrice(Order order)
    {
      if (order.RequestedPrice != null)
      {
        return order.RequestedPrice;
      }

      if (order.Type == Types.CASH)
      {
        return GetRequestedPriceForSpotOrder(order);
      }

      switch (order.BuySell)
      {
        case BuySell.Buy:
          return
            m_FxBRemote.GetOptionQuote(order.Symbol, order.Tenor, GetFxbOptionType(order.Type), order.Strike).PriceData(
              PriceValueTypes.PriceValueOfferAdvisory);
        case BuySell.Sell:
          return
            m_FxBRemote.GetOptionQuote(order.Symbol, order.Tenor, GetFxbOptionType(order.Type), order.Strike).PriceData(
              PriceValueTypes.PriceValueBidAdvisory);
        // An unrecognised BuySell value gives a null price rather than an exception.
        default:
          return null;
      }
    }

    /// <summary>
    /// Only CALL and PUT map to the price source's option type; any other type, including CASH,
    /// throws NotSupportedException.
    /// </summary>
    private static fxbOptionType GetFxbOptionType(Types type)
    {
      switch (type)
      {
        case Types.CALL:
          return fxbOptionType.Fxb_call;
        case Types.PUT:
          return fxbOptionType.Fxb_put;
        default:
          throw new NotSupportedException("Order type not supported: " + type);
      }
    }

    /// <summary>
    /// Any value other than Buy maps to Sell.
    /// </summary>
    private static BridgeTraderBuyIndicator GetBridgeTraderBuyIndicator(BuySell buySell)
    {
      return buySell == BuySell.Buy ? BridgeTraderBuyIndicator.BridgeTraderBuy : BridgeTraderBuyIndicator.BridgeTraderSell;
    }

    /// <summary>
    /// Mirrors GetFxbOptionType for the bridge's option type: only CALL and PUT map, and anything
    /// else throws.
    /// </summary>
    private static BridgeTraderOptionType GetBridgeTraderOptionType(Types type)
    {
      switch (type)
      {
        case Types.CALL:
          return BridgeTraderOptionType.BridgeTraderCallOption;
        case Types.PUT:
          return BridgeTraderOptionType.BridgeTraderPutOption;
        default:
          throw new NotSupportedException("Order type not supported: " + type);
      }
    }

    /// <summary>
    /// Only the customer person type is supported, and its UserID serves as the person number;
    /// every other person type throws ArgumentException.
    /// </summary>
    private string GetPersonNumber()
    {
      switch (m_BridgeTrader.PersonType)
      {
        case BridgeTraderPersonTypes.BridgeTraderPersonCustomer:
          return m_BridgeTrader.UserID;
        default:
          throw new ArgumentException("Person Type is not supported");
      }
    }
  }
}
