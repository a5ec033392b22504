namespace EvtaTro.Tools.Common.Services.Orders
{
    /// <summary>
    /// Provides various operations with orders.
    /// </summary>
    public interface IOrderService
    {
        /// <summary>
        /// Reports whether orders can be placed at the moment.
        /// </summary>
        bool CanPlaceOrders { get; }
    }
}
