// Stand-in for DevExpress.Data of the DevExpress WinForms library (not the vendor's code): sort and summary kinds.
namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
}
