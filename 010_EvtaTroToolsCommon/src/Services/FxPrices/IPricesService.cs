/*
 * Reads the last, bid and ask price of one symbol.
 */
namespace EvtaTro.Tools.Common.Services.FxPrices
{
    public interface IPricesService
    {
        double GetLast();

        double GetBid();

        double GetAsk();
    }
}
