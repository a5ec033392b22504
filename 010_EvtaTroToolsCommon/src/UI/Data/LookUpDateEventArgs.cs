/*
 * Event data carrying one LookUpDateEditMode, fixed at construction in a readonly public field.
 */
using System;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class LookUpDateEventArgs : EventArgs
    {
        #region Constructors

        public LookUpDateEventArgs(LookUpDateEditMode editMode)
        {
            EditMode = editMode;
        }

        #endregion

        public readonly LookUpDateEditMode EditMode;
    }
}
