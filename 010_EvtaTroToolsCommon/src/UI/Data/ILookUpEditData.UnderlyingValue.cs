/*
 * Exposes the untyped underlying value behind a lookup editor entry.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public interface ILookUpEditData
    {
        object Value { get; }
    }
}
