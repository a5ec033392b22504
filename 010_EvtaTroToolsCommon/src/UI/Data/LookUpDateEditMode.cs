/*
 * Selects lookup or date editing; every other name aliases one of these.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public enum LookUpDateEditMode
    {
        Lookup,
        Date,
        LookUpEdit = Lookup, LookUp = Lookup, Index = Lookup, NearestTenor = Lookup,
        DateEdit = Date
    }
}
