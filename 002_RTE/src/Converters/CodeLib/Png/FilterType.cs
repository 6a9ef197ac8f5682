/*
 * Names the PNG row filter types, numbered zero to four in order.
 */
namespace RTE.Converters.CodeLib.Png
{
    public enum FilterType
    {
        None,
        Sub,
        Up,
        Average,
        Paeth
    }
}
