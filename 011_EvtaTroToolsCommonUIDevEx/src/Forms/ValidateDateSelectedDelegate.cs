using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Forms
{
    /// <summary>
    /// A delegate used by the date picker dialog to validate the selected date.
    /// </summary>
    /// <param name="selectedDateTime">The selected date to be validated.</param>
    /// <returns>True if the selected date is valid; otherwise False.</returns>
    public delegate bool ValidateDateSelectedDelegate(DateTime selectedDateTime);
}
