/*
 * Carries a single untyped default value for an editor.
 */
using System;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class EditorProperties
    {
        public Object DefaultValue { get; set; }
    }
}
