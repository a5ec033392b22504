/*
 * Exposes the option side and strike price of a derivative order.
 */
using BridgeTraderInterfaces;

namespace Models
{
    public interface IDerivativeOrder
    {
        BridgeTraderOptionType OptionSide { get; }
        double Strike { get; }
    }
}
