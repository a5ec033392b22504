/*
 * Builds orders from the margin calculator's positions. It also tracks whether any quantity is
 * non-zero, which gates CanCreateOrders. OnQuantityChanged records quantities by position index,
 * or for the header when the index is null. It raises a CanCreateOrders change only when the "any
 * non-zero quantity" answer flips. SetupParameters separately turns the header and position view
 * models into a list of orders, and CreateOrders returns that list. The tracked quantities and the
 * view models passed to SetupParameters are separate state, so callers have to keep both current.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Orders;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;

namespace EvtaTro.Tools.MarginCalculator.View.ViewModel
{
    internal class MarginCalculatorOrderPlacer : OrderPlacer, INotifyPropertyChanged
    {
        #region Implementation
        /// <summary>
        /// Null until SetupParameters runs, so CreateOrders must not be called before it. Each
        /// SetupParameters call replaces the list.
        /// </summary>
        private List<Order> m_OrderList;
        private int m_HeaderQuantity;
        public override Order[] CreateOrders()
        {
            // ToArray hands out a copy, so the caller cannot change m_OrderList through it.
            return m_OrderList.ToArray();
        }
        public override bool CanCreateOrders { get { return base.CanCreateOrders && CanCreateOrdersCore(); } }

        #region PropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region Quaitities
        /// <summary>
        /// Latest quantity per position index. Entries are overwritten, never removed, so a
        /// position set back to 0 stays in as 0.
        /// </summary>
        private readonly Dictionary<int, int> m_PositionsQuantities = new Dictionary<int, int>();
        #endregion

        public MarginCalculatorOrderPlacer(IOrderService orderService) : base(orderService)
        {
        }

        public void OnQuantityChanged(int? index, int quantity)
        {
            // Taken before the update so the event fires only on a real transition.
            var initialCanCreateOrdersCore = CanCreateOrdersCore();
            if (index != null)
            {
                if (!m_PositionsQuantities.ContainsKey(index.Value))
                {
                    m_PositionsQuantities.Add(index.Value, quantity);
                }
                else
                    m_PositionsQuantities[index.Value] = quantity;
            }
            else
                m_HeaderQuantity = quantity;

            // Example: with the header and all positions at 0, setting index 2 to 5 turns false
            // into true and raises the event. Setting index 3 to 7 afterwards keeps it true, so no
            // event is raised.
            if (initialCanCreateOrdersCore != CanCreateOrdersCore())
                OnPropertyChanged("CanCreateOrders");
        }

        protected void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        public void SetupParameters(string symbol, PositionViewModel headerPositionViewModel, IEnumerable<PositionViewModel> positionViewModels, DoubleFormat doubleFormat)
        {
            m_OrderList = new List<Order>();

            // The header becomes a spot order with no strike or tenor, and only when its quantity
            // is non-zero.
            if (headerPositionViewModel.Quantity != 0)
                m_OrderList.Add(new Order
                                    {
                                        Symbol = symbol,
                                        BuySell = headerPositionViewModel.BuySell,
                                        RequestedPrice = headerPositionViewModel.Last,
                                        Type = headerPositionViewModel.SelectedType.Type,
                                        Quantity = headerPositionViewModel.Quantity,
                                        IsSpotOrder = true,
                                        PriceFormat = doubleFormat
                                    });

            // Each position with a non-zero quantity needs a SelectedStrike that has a value and a
            // SelectedTenor that is a LookUpEditItem<DateTime>; otherwise this throws.
            foreach (var computeSettingsViewModel in positionViewModels)
            {
                if (computeSettingsViewModel.Quantity != 0)
                    m_OrderList.Add(new Order
                                        {
                                            Symbol = symbol,
                                            BuySell = computeSettingsViewModel.BuySell,
                                            RequestedPrice = computeSettingsViewModel.Last,
                                            Type = computeSettingsViewModel.SelectedType.Type,
                                            Quantity = computeSettingsViewModel.Quantity,
                                            Strike = computeSettingsViewModel.SelectedStrike.Value,
                                            Tenor = computeSettingsViewModel.SelectedTenor.TenorName,
                                            Expiry = ((LookUpEditItem<DateTime>)computeSettingsViewModel.SelectedTenor).Value,
                                            PriceFormat = doubleFormat
                                        });
            }
        }

        /// <summary>
        /// True as soon as the header or any recorded position has a non-zero quantity; an empty
        /// dictionary and a zero header give false.
        /// </summary>
        private bool CanCreateOrdersCore()
        {
            if (m_HeaderQuantity != 0)
                return true;

            foreach (var keyValuePair in m_PositionsQuantities)
                if (keyValuePair.Value != 0)
                    return true;

            return false;
        }
        #endregion
    }
}
