/*
 * Table border layouts, ranging from header-and-column rules to a full grid.
 */
namespace WPSMaker.View.Controller.Util
{
    public enum TableBorderType
    {
        HeaderAndColumns,
        HeaderAndColumnsWithoutTitle,
        ColumnsWithoutTitle,
        FullGrid,
        Primitive
    }
}
