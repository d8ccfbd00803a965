/*
 * Renders a report as one UTF-8 HTML page. The report is processed first, and a stream named
 * "HtmlPage" is requested through the callback. HtmlReport then writes the markup into an
 * in-memory string writer, and the finished text is encoded and copied into that stream in one
 * write.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Globalization;
using System.Web;
using System.Web.UI;
using Telerik.Reporting.Processing;
using Telerik.Reporting.Interfaces.Rendering;
using Telerik.Reporting.Interfaces.Attributes;

namespace Telerik.Reporting.HtmlRendering
{
    [ExtensionVisible(false)]
    [ExtensionDescription( "Html 4.0" )]
    [ExtensionName( "HTML" )]
    public class HtmlRenderingExtension : IRenderingExtension
    {
        #region IRenderingExtension Members

        bool IRenderingExtension.Render( Report report, Hashtable renderingContext, Hashtable deviceInfo, CreateStream createStreamCallback )
        {
            report = ReportProcessor.Process( report );
            // The returned stream is cast to MemoryStream, so the callback must supply one for
            // this name or the cast throws.
            MemoryStream stream = (MemoryStream)createStreamCallback( "HtmlPage", String.Empty, Encoding.UTF8, "text/html" );
            HtmlTextWriter writer = new HtmlTextWriter( new StringWriter( CultureInfo.InvariantCulture ) );
            HtmlReport renderer = new HtmlReport( report, renderingContext, deviceInfo, createStreamCallback );
            renderer.Render( writer );
            byte[] buffer = Encoding.UTF8.GetBytes( writer.InnerWriter.ToString() );
            stream.Write( buffer, 0, buffer.Length );
            return true;
        }

        #endregion
    }
}
