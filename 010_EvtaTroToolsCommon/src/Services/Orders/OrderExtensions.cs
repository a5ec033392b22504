/*
 * Builds a multi-line, readable summary of an open order. The common fields come first, one per
 * line. When the order also implements IOrderOpenOption, an indented block follows with strike,
 * option type and expiry date. Values are formatted with the current culture through AppendFormat.
 */
using System.Text;
using BridgeTraderInterfaces;

namespace EvtaTro.Tools.Common.Services.Orders
{
  public static class OrderExtensions
  {
    public static string GetInfo(this IOrderOpen order)
    {
      var builder = new StringBuilder();
      builder.AppendLine("New order:");
      // AppendFormat adds no line break, so each field is followed by AppendLine to end its line.
      builder.AppendFormat("Quantity: {0}", order.Quantity);
      builder.AppendLine();
      builder.AppendFormat("Symbol: {0}", order.Symbol);
      builder.AppendLine();
      builder.AppendFormat("BuyIndicator: {0}", order.BuyIndicator);
      builder.AppendLine();
      builder.AppendFormat("OrderType: {0}", order.OrderType);
      builder.AppendLine();
      builder.AppendFormat("RequestedPrice: {0}", order.RequestedPrice);
      builder.AppendLine();
      builder.AppendFormat("PersonNumber: {0}", order.PersonNumber);
      builder.AppendLine();

      if (order is IOrderOpenOption)
      {
        // The is check above guarantees this cast succeeds, so optionOrder is never null here.
        var optionOrder = order as IOrderOpenOption;
        builder.AppendLine("   Open Option:");
        builder.AppendFormat("   Strike: {0}", optionOrder.Strike);
        builder.AppendLine();
        builder.AppendFormat("   OptionType: {0}", optionOrder.OptionType);
        builder.AppendLine();
        builder.AppendFormat("   ExpireDate: {0}", optionOrder.ExpireDate);
        builder.AppendLine();
      }

      return builder.ToString();
    }
  }
}
