using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Interfaces
{
    /// <summary>
    /// Represents class used for order creation and processing.
    /// </summary>
    public interface IOrderPlacer
    {
        /// <summary>
        /// Determines whether all necessary params are set.
        /// </summary>
        bool CanCreateOrders { get; }

        /// <summary>
        /// Creates array of Orders according to current configuration.
        /// </summary>
        Order[] CreateOrders();

        /// <summary>
        /// Processes passed Order placement results.
        /// </summary>
        /// <param name="results">Order placement results.</param>
        void ProcessPlacements(OrderPlacementResult results);
    }
}
