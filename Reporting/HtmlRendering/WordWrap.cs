/*
 * Word-wrap choices numbered from 1; StyleAdapter writes no word-wrap rule for 0.
 */
namespace Telerik.Reporting.HtmlRendering
{
    internal enum WordWrap
    {
        breakWord = 1,
        normal
    }
}
