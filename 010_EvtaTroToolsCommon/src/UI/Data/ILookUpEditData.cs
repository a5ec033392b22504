/*
 * Common shape for lookup-editor items: each one exposes a single untyped Value.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public interface ILookUpEditData
    {
        object Value { get; }
    }
}
