/*
 * Produces one MHTML output by running the HTML rendering extension against in-memory streams,
 * then packaging every captured stream as a MIME part. The HTML pass registers its streams through
 * MHtmlStreamManager.CreateStream. Only after that pass reports success is the caller's stream
 * opened and filled by MhtmlWriter. The manager closes the captured buffers when the using block
 * ends.
 */
using System.Collections;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.IO;
using System.Text;

using Telerik.Reporting;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.Interfaces.Rendering;
using Telerik.Reporting.Interfaces.Attributes;

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// Rendering extension class producing a MHTML stream for the specified report
	/// </summary>
	/// <seealso cref="T:Telerik.Reporting.HtmlRendering.HtmlRenderingExtension"/>
	[ExtensionName("MHTML")]
	[ExtensionLocalizedDescription("Description")]
	public class MHtmlRenderingExtension : IRenderingExtension, IExtension
	{
		#region IRenderingExtension Members

		public bool Render(
            Report report,
            Hashtable renderingContext,
            Hashtable deviceInfo,
            CreateStream createStreamCallback)
		{
			//Ensures IsMHTML entry is put into the device info table
			if (null == deviceInfo)
				deviceInfo = new Hashtable();

			// Set before the HTML pass so that pass receives the flag in its device info; a null
			// table is replaced first so the flag can always be stored.
			deviceInfo["IsMHTML"] = true;

			bool success = false;

			using (MHtmlStreamManager streamManager = new MHtmlStreamManager())
			{
				IRenderingExtension renderingExtension = new HtmlRenderingExtension();
				success = 
                    renderingExtension.Render(
                        report,
                        null,
                        deviceInfo,
                        new CreateStream(streamManager.CreateStream)
                    );
				
				if (success)
				{
					// The first captured stream names the output; if the HTML pass succeeded
					// without registering any stream, this index throws.
					Stream outputStream = 
                        createStreamCallback(
                            streamManager.Streams[0].Name, 
                            "mhtml", 
                            Encoding.UTF8, 
                            "multipart/related"
                        );
					
					MhtmlWriter mhtmlWriter = new MhtmlWriter(outputStream);
					mhtmlWriter.BeginDocument(report.Name);
					
					// Parts are written in the order the HTML pass registered them.
					for (int i = 0; i < streamManager.Streams.Count; i++)
						mhtmlWriter.WriteMhtmlPart(streamManager.Streams[i]);
					
					mhtmlWriter.EndDocument();
					outputStream.Flush();

				}
			}
			return success;
		}

		#endregion
	}
}
