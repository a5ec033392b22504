/*
 * Base price decorator that forwards last, bid and ask to one wrapped IPricesService. Subclasses
 * override individual getters and use the protected Service property to reach the wrapped answer.
 */
namespace EvtaTro.Tools.Common.Services.FxPrices
{
    internal class PricesDecoratedService : IPricesService
    {
        private readonly IPricesService m_Service;

        /// <summary>
        /// Protected, so only subclasses such as the configurable decorator can build it.
        /// </summary>
        protected PricesDecoratedService(IPricesService service)
        {
            m_Service = service;
        }

        protected IPricesService Service
        {
            get { return m_Service; }
        }

        #region IPricesService Members

        public virtual double GetLast()
        {
            return m_Service.GetLast();
        }

        public virtual double GetBid()
        {
            return m_Service.GetBid();
        }

        public virtual double GetAsk()
        {
            return m_Service.GetAsk();
        }

        #endregion
    }
}
