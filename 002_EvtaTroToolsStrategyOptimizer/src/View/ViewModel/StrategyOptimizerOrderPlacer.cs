/*
 * Supplies the orders for the currently selected optimizer row to the shared OrderPlacer base.
 * SetParameters rebuilds the stored order list from a row through OrderFactory, and CreateOrders
 * hands out that list. Order creation is allowed only while the base allows it and the last tab
 * notice was for the analysis tab.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Orders;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel.Helpers;
using PropertyChangedEventArgs = System.ComponentModel.PropertyChangedEventArgs;
using PropertyChangedEventHandler = System.ComponentModel.PropertyChangedEventHandler;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel
{
    public class StrategyOptimizerOrderPlacer : OrderPlacer, System.ComponentModel.INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        private bool m_CanCreateOrders;

        /// <summary>
        /// This is false until OnSelectedTabChanged(true) is called, whatever the base returns.
        /// </summary>
        public override bool CanCreateOrders => base.CanCreateOrders && m_CanCreateOrders;

        private readonly List<Order> m_OrderList = new List<Order>();

        public StrategyOptimizerOrderPlacer(IOrderService orderService) : base(orderService)
        {
        }

        public void OnSelectedTabChanged(bool isAnalysisTab)
        {
            // The notification is raised only when the flag actually flips, so repeated notices
            // for the same tab raise no events.
            if (m_CanCreateOrders != isAnalysisTab)
            {
                m_CanCreateOrders = isAnalysisTab;
                OnPropertyChanged("CanCreateOrders");
            }
        }

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Returns a new array, so callers cannot change the stored list. It is empty until
        /// SetParameters has run.
        /// </summary>
        public override Order[] CreateOrders() => m_OrderList.ToArray();

        public void SetParameters(StrategyOptimizerTableRow selectedRow, string symbol, DoubleFormat doubleFormat)
        {
            // Cleared first so that orders from a previously selected row do not remain alongside
            // the new ones.
            m_OrderList.Clear();
            var factory = new OrderFactory(selectedRow, symbol, doubleFormat);
            m_OrderList.AddRange(factory.CreateFor(selectedRow.Strategy));
        }
    }
}
