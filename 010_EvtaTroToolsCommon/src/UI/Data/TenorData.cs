/*
 * A dated lookup item whose base value is the expiry date, whose display text is returned as
 * Caption, and which records a tenor name, empty with the two-argument constructor.
 */
using System;
namespace EvtaTro.Tools.Common.UI.Data
{
    public class TenorData : LookUpEditItem<DateTime>
    {
        public TenorData(string caption, DateTime value, string tenorName)
            : base(value, caption)
        {
            TenorName = tenorName;
        }

        public TenorData(string caption, DateTime value)
            : this(caption, value, "")
        {
        }

        #region Caption

        public string Caption
        {
            get { return DisplayText; }
        }

        public readonly string TenorName;

        #endregion
        #region IsRealTenor

        /// <summary>
        /// DateTime.MinValue marks an item that carries no real date.
        /// </summary>
        public bool IsRealTenor
        {
            get { return (Value != DateTime.MinValue); }
        }

        #endregion
    }
}
