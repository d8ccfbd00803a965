/*
 * CSS overflow keywords numbered from 1; the default 0 writes no overflow rule.
 */
namespace Telerik.Reporting.HtmlRendering
{
    internal enum Overflow
    {
        auto = 1,
        hidden,
        scroll,
        visible
    }
}
