/*
 * A named, ordered list of chart points of any point type. It is filled one point at a time with
 * Add, or replaced as a whole through Points.
 */
using System.Collections.Generic;
using System.Linq;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class ChartSeries<TSeriesPoint>
    {
        public void Add(TSeriesPoint point)
        {
            points.Add(point);
        }

        public string Name { get; set; }

        /// <summary>
        /// The getter returns a new array on each call, so editing that array does not change the
        /// series. The setter clears the list, then copies the given items in order.
        /// </summary>
        public TSeriesPoint[] Points
        {
            get { return points.ToArray(); }
            set
            {
                points.Clear();
                foreach (var point in value)
                {
                    points.Add(point);
                }
            }
        }

        private readonly IList<TSeriesPoint> points = new List<TSeriesPoint>();
    }
}
