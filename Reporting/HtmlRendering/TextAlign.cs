/*
 * CSS text-align keywords numbered from 1, so the default 0 matches none.
 */
namespace Telerik.Reporting.HtmlRendering
{
    internal enum TextAlign
    {
        center = 1,
        inherit,
        justify,
        left,
        right
    }
}
