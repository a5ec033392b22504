using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.Common.Services.Orders;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.UI.Helpers;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Logging;
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.Common.ViewModel
{
    /// <summary>
    /// Base for view models that build orders. Whether orders may be placed comes from the order
    /// service passed in.
    /// </summary>
    public abstract class OrderPlacer : IOrderPlacer
    {
        #region Constants

        /// <summary>
        /// Name of the CanCreateOrders property, for change notifications keyed by property name.
        /// </summary>
        public const string CanCreateOrdersProperty = "CanCreateOrders";

        #endregion

        #region Fields

        private readonly IOrderService m_OrderService;

        #endregion
        #region OrderPlacer

        protected OrderPlacer(IOrderService orderService)
        {
            m_OrderService = orderService;
        }

        /// <summary>
        /// Gets whether or not the orders represented by this view model can be placed.
        /// </summary>
        public virtual bool CanCreateOrders
        {
            // By default this mirrors the service flag. Derived placers may override it to add
            // screen-specific conditions.
            get{ return m_OrderService.CanPlaceOrders;}
        }
        
        /// <summary>
        /// Create the order data based off of the state of the view model.
        /// </summary>
        /// <returns>The order data.</returns>
        public abstract Order[] CreateOrders();

        /// <summary>
        /// Take any action that may be necessary after the orders have been placed.
        /// </summary>
        /// <param name="results"></param>
        public virtual void ProcessPlacements(OrderPlacementResult results)
        {
            
        }

        #endregion
    }
}
