using System.Collections;
using System.IO;
using System.Text;

namespace Telerik.Reporting.Interfaces.Rendering
{
    /// <summary>
    /// Hands a rendering extension the stream for one output part.
    /// </summary>
    public delegate Stream CreateStream(string name, string extension, Encoding encoding, string mimeType);

    /// <summary>
    /// A rendering format; it writes the report into the streams the callback creates.
    /// </summary>
    public interface IRenderingExtension
    {
        bool Render(Report report, Hashtable renderingContext, Hashtable deviceInfo, CreateStream createStreamCallback);
    }

    public interface IExtension
    {
    }

    /// <summary>
    /// May be implemented by a caller's stream that must be told when its part is complete.
    /// </summary>
    public interface IRenderStream
    {
        void Finish();
    }
}
