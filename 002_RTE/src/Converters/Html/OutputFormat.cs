/*
 * Three output shapes for HTML conversion, with Tree as zero.
 */
namespace RTE.Converters.Html
{
    internal enum OutputFormat
    {
        Tree,
        Block,
        Inline
    }
}
