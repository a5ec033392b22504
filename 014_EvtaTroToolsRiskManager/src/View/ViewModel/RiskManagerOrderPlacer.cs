/*
 * Turns the simulated positions supplied by an info provider into spot or option orders and reacts
 * when orders are placed. CreateOrders walks the simulated rows, filters each through
 * CanCreateOrderFrom, and maps cash positions to spot orders and options to option orders. The
 * enabled state is cached: Update recomputes it with the same filter and raises PropertyChanged
 * for CanCreateOrders, so Update has to run after the positions change. When placements arrive,
 * from the concrete service's OrderExecuted event or a direct ProcessPlacements call, the matching
 * simulated positions are zeroed and OrdersPlaced reports the affected row indexes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Orders;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;
using PropertyChangedEventArgs=System.ComponentModel.PropertyChangedEventArgs;
using PropertyChangedEventHandler=System.ComponentModel.PropertyChangedEventHandler;

namespace EvtaTro.Tools.RiskManager.View.ViewModel {
    internal class RiskManagerOrderPlacer : OrderPlacer, System.ComponentModel.INotifyPropertyChanged {
        public event EventHandler<OrdersPlacedEventArgs> OrdersPlaced;
        public event PropertyChangedEventHandler PropertyChanged;

        private bool m_CanCreateOrders;

        /// <summary>
        /// Only a concrete OrderService is subscribed to; with any other IOrderService
        /// implementation, results reach ProcessPlacements only if a caller passes them in.
        /// </summary>
        public RiskManagerOrderPlacer(IRiskManagerInfoProvider infoProvider, IOrderService orderService) : base(orderService) {
            m_Info = infoProvider;
            var concreteService = orderService as OrderService;
            if (concreteService != null) {
                concreteService.OrderExecuted += svc_OrderExecuted;
            }
        }

        private void svc_OrderExecuted(object sender, OrderPlacementEventArgs e) {
            ProcessPlacements(e.Results);
        }

        private IRiskManagerInfoProvider m_Info { get; set; }

        public override bool CanCreateOrders {
            // m_CanCreateOrders starts false and changes only in Update, so this stays false until
            // Update has run, and selecting the summary symbol disables ordering regardless.
            get { return base.CanCreateOrders && !m_Info.IsSummarySymbolSelected && m_CanCreateOrders; }
        }

        public override void ProcessPlacements(OrderPlacementResult result) {
            // An empty placement list returns before any position is cleared and raises no
            // OrdersPlaced event.
            if (result.Placed.Count == 0) {
                return;
            }
            List<int> filledRows = UpdatePlacedOrders(result);
            OnOrdersPlaced(filledRows);
        }

        public override Order[] CreateOrders() {
            var result = new List<Order>(); // Store created orders.
            // Rows passing the filter that are neither cash nor option produce no order; forwards
            // are already rejected by CanCreateOrderFrom.
            foreach (Position position in m_Info.Positions.Simulated) // Create orders and store it.
            {
                if (CanCreateOrderFrom(position)) {
                    if (position.IsCash()) {
                        result.Add(CreateSpotOrderFrom(position));
                        continue;
                    }
                    if (position.IsOption()) {
                        result.Add(CreateOptionOrderFrom(position)); continue;
                    }
                }
            }
            return result.ToArray();
        }

        public void Update() {
            m_CanCreateOrders = CanCreateOrdersCore();
            OnPropertyChanged("CanCreateOrders");
        }

        private static bool CanCreateOrderFrom(Position position) {
            // Forwards are rejected first; every other position needs a positive quantity, a
            // non-empty symbol, a convertible buy/sell and position type, an unexpired option and
            // a non-zero option strike.
            if (position.IsForward())
                return false;
            return position.Qty > 0 && position.Symbol != string.Empty && position.IsBuySellConvertable() &&
                position.IsPosTypeConvertable() && IsTenorValid(position) && IsStrikeValid(position);
        }

        private static bool IsTenorValid(Position position) {
            if (position.IsOption()) {
                // Compares against today's UTC date, so an option expiring today still passes and
                // one dated yesterday fails; non-options always pass.
                if (position.Expiry < DateTime.UtcNow.Date) {
                    return false;
                }
            }
            return true;
        }

        private static bool IsStrikeValid(Position position) {
            if (position.IsOption() && position.Strike == 0) {
                return false;
            }
            return true;
        }

        private static Order CreateOptionOrderFrom(Position position) {
            var result = new Order {
                Strike = position.Strike,
                Tenor = position.TenorName,
                Expiry = position.Expiry,
                Quantity = (int)position.Qty,
                Symbol = position.Symbol,
                BuySell = GetBuySell(position.BuySell),
                Type = GetPositionType(position.PosType),
                PriceFormat = DoubleFormat.Pip,
                OrderNumber = (int) position.OrderNumber,
                SourcePosition = position,
            };
            return result;
        }

        private static Order CreateSpotOrderFrom(Position position) {
            var result = new Order {
                Quantity = (int)position.Qty,
                Symbol = position.Symbol,
                BuySell = GetBuySell(position.BuySell),
                Type = GetPositionType(position.PosType),
                PriceFormat = DoubleFormat.Pip,
                IsSpotOrder = true,
                OrderNumber = (int) position.OrderNumber,
                SourcePosition = position,
            };
            return result;
        }

        private static Types GetPositionType(string posType) {
            // Compared without case: positions carry "CALL"/"PUT"/"CASH", and the enum's aliases
            // may print either spelling.
            foreach (var type in new[] { Types.CALL, Types.PUT, Types.CASH, Types.FORWARD }) {
                if (string.Equals(posType, type.ToString(), StringComparison.OrdinalIgnoreCase)) {
                    return type;
                }
            }
            // The second ArgumentException argument is the parameter name, here the unmatched type
            // string itself.
            throw new ArgumentException("Position type is not supported", posType);
        }

        private static BuySell GetBuySell(string buySell) {
            // Anything other than "Buy" in any case, null included, maps to Sell.
            return string.Equals(buySell, BuySell.Buy.ToString(), StringComparison.OrdinalIgnoreCase) ? BuySell.Buy : BuySell.Sell;
        }

        private void OnPropertyChanged(string propertyName) {
            if (PropertyChanged != null) {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        private bool CanCreateOrdersCore() {
            // Stops at the first qualifying row; an empty simulated list gives false.
            foreach (Position position in m_Info.Positions.Simulated)
            {
                if (CanCreateOrderFrom(position)) {
                    return true;
                }
            }
            return false;
        }

        private List<int> UpdatePlacedOrders(OrderPlacementResult results) {
            var filledRows = new List<int>();
            foreach (Order filledOrder in results.Placed) {
                int orderNumber = filledOrder.OrderNumber;

                // SingleOrDefault throws if two simulated positions share the order number; a
                // missing one is simply skipped.
                Position filledPosition = m_Info.Positions.AllSimulated.Where(p => p.OrderNumber == orderNumber).SingleOrDefault();
                if (filledPosition != null) {
                    PositionClearer.SetZerosForPosition(filledPosition);
                }

                // Records at most one row per placed order: the first simulated row, not already
                // recorded, whose FilledOrderNumber matches. With orders 5 and 7 placed and rows 2
                // and 4 carrying FilledOrderNumber 5 and 7, the result is [2, 4]; null rows are
                // skipped.
                for (var i = 0; i < m_Info.Positions.Simulated.Length; i++) {
                    if (!filledRows.Contains(i)) {
                        Position simulated = m_Info.Positions.Simulated[i];
                        if (simulated != null && simulated.FilledOrderNumber == orderNumber) {
                            filledRows.Add(i);
                            break;
                        }
                    }
                }
            }
            return filledRows;
        }

        private void OnOrdersPlaced(List<int> filledRows) {
            // The list may be empty when no row carried a matching FilledOrderNumber.
            if (OrdersPlaced != null) {
                OrdersPlaced(this, new OrdersPlacedEventArgs(filledRows));
            }
        }
    }
}
