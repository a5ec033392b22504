/*
 * Editor settings for a lookup control: the source object and the names of the members used for
 * the shown text and the value.
 */
namespace EvtaTro.Tools.RiskManager.View.Data
{
    public sealed class LookUpEditorProperties : EditorProperties
    {
        public object DataSource { get; internal set; }

        public string DisplayMember { get; internal set; }

        public string ValueMember { get; internal set; }
    }
}
