/*
 * Callback shape that returns an output stream for a name, extension, encoding and MIME type.
 */
using System.IO;
using System.Text;

namespace Telerik.Reporting.HtmlRendering
{
    internal delegate Stream CreateAndRegisterStream(string name, string extension, Encoding encoding, string mimeType);
}
