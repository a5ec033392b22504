/*
 * Overrides only the last price: a nonzero Last is returned as is, while a Last of 0 means unset
 * and falls back to the wrapped service.
 */
namespace EvtaTro.Tools.Common.Services.FxPrices
{
    internal class PricesConfigurableService : PricesDecoratedService
    {
        public PricesConfigurableService(IPricesService service) : base(service)
        {
        }

        public double Last { get; set; }

        public override double GetLast()
        {
            if (Last == 0.0)
                return Service.GetLast();
            return Last;
        }
    }
}
