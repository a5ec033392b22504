/*
 * Holds the outcome of placing a batch of orders as two lists copied from the given sequences at
 * construction; a null sequence makes ToList throw, and a result with no failures, even an empty
 * one, counts as successful.
 */
using System.Collections.Generic;
using System.Linq;

namespace EvtaTro.Tools.Common.Data
{
    public class OrderPlacementResult
    {
        public readonly List<Order> Placed;
        public readonly List<Order> Failed;

        public OrderPlacementResult(IEnumerable<Order> placed, IEnumerable<Order> failed)
        {
            Placed = placed.ToList();
            Failed = failed.ToList();
        }

        public bool Successful
        {
            get { return Failed.Count == 0; }
        }

        public int NumberOfOrders
        {
            get { return Placed.Count + Failed.Count; }
        }
    }
}
