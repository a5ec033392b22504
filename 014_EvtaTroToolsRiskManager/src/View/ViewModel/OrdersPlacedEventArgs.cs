/*
 * Event data holding the list of row indexes passed in at construction, stored as given rather
 * than copied.
 */
using System;
using System.Collections.Generic;

namespace EvtaTro.Tools.RiskManager.View.ViewModel {
    public class OrdersPlacedEventArgs : EventArgs {
        public readonly List<int> PlacedOrderRows;

        public OrdersPlacedEventArgs(List<int> placedOrderRows) {
            PlacedOrderRows = placedOrderRows;
        }
    }
}
