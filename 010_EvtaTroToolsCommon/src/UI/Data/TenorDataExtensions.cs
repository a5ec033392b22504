/*
 * Snaps dates to tenors taken from an array. In NearestTenor mode, a date is replaced by the last
 * real tenor in array order dated on or before it, or else by the first one dated on or after it.
 * In any other mode the input comes back unchanged. Matching compares dates only, ignoring time of
 * day, and entries whose IsRealTenor is false are skipped.
 */
using System;
using System.Linq;

namespace EvtaTro.Tools.Common.UI.Data
{
    public static class TenorDataExtensions
    {       
        /// <summary>
        /// In NearestTenor mode this returns null when the array holds no real tenor. The DateTime
        /// overload below keeps the original date in that case instead.
        /// </summary>
        public static TenorData GetTenorData(this TenorData[] tenors, LookUpDateEditMode editMode, TenorData originalValue)
        {
            var value = originalValue;
            if (editMode == LookUpDateEditMode.NearestTenor)
            {
                value = tenors.GetNearestTenorData(originalValue.Value);
            }
            return value;
        }

        public static DateTime GetTenorData(this TenorData[] tenors, LookUpDateEditMode editMode, DateTime originalValue)
        {
            var value = originalValue;
            if (editMode == LookUpDateEditMode.NearestTenor)
            {
                var tenor = tenors.GetNearestTenorData(originalValue);
                if (tenor != null)
                {
                    value = tenor.Value;
                }
            }
            return value;
        }

        /// <summary>
        /// SingleOrDefault returns null when no real tenor falls on that date, and throws
        /// InvalidOperationException when more than one does.
        /// </summary>
        public static TenorData GetTenorDataByValue(this TenorData[] tenors, DateTime expiry)
        {
            return tenors.Where(t => t.IsRealTenor && t.Value.Date == expiry.Date).SingleOrDefault();
        }

        private static TenorData GetNearestTenorData(this TenorData[] tenors, DateTime expiry)
        {
            // Example: for real tenors on days 1, 8 and 15 in that order and an expiry on day 10,
            // this returns day 8. For an expiry before day 1 nothing matches here, so the fallback
            // returns day 1.
            var tenor = tenors.Where(t => t.IsRealTenor && t.Value.Date <= expiry.Date).LastOrDefault();
            if (tenor == null)
            {
                // Nothing on or before the expiry date, take the first one after it.
                tenor = tenors.Where(t => t.IsRealTenor && t.Value.Date >= expiry.Date).FirstOrDefault();
            }
            return tenor;
        }
    }
}
