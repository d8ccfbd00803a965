/*
 * CSS vertical-align keywords numbered from 1; 0 is not a member.
 */
namespace Telerik.Reporting.HtmlRendering
{
    internal enum VerticalAlign
    {
        baseline = 1,
        bottom,
        inherit,
        middle,
        sub,
        super,
        textBottom,
        textTop,
        top,
    }
}
