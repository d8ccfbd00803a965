/*
 * Captures each stream requested during HTML rendering as an in-memory buffer tagged with its
 * name, extension, encoding and MIME type, so the buffers can later be read back and written out
 * as MIME parts. CreateStream is handed out as the stream callback, the list keeps registration
 * order, and Dispose closes every buffer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Telerik.Reporting.HtmlRendering
{
    class MHTMLStream : MemoryStream
    {
        string name = string.Empty;
        string extension = string.Empty;
        /// <summary>
        /// Stays UTF-8 only until CreateStream assigns the caller's encoding, which may be null.
        /// </summary>
        Encoding encoding = Encoding.UTF8;
        string mimeType = string.Empty;

        public Encoding Encoding
        {
            get { return this.encoding; }
            set { this.encoding = value; }
        }

        public string Extension
        {
            get { return this.extension; }
            set { this.extension = value; }
        }

        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }               

        public string MimeType
        {
            get { return this.mimeType; }
            set { this.mimeType = value; }
        }
    }

    class MHtmlStreamManager : IDisposable
    {
        public List<MHTMLStream> Streams;

        public MHtmlStreamManager()
        {
            this.Streams = new List<MHTMLStream>();
        }

        public Stream CreateStream(string name, string extension, Encoding encoding, string mimeType)
        {
            MHTMLStream htmlStream = new MHTMLStream();

            htmlStream.Name = name;
            htmlStream.Extension = extension;
            htmlStream.Encoding = encoding;
            htmlStream.MimeType = mimeType;

            // The same instance is kept and returned, so the bytes the renderer writes stay in the
            // list for MhtmlWriter.
            this.Streams.Add(htmlStream);
            return htmlStream;
        }

        public void Dispose()
        {
            if (this.Streams.Count > 0)
            {
                Exception lastError = null;

                // Every buffer gets a close attempt even after an earlier one fails; only the last
                // exception is rethrown afterwards.
                foreach (MHTMLStream stream in Streams)
                {
                    try
                    {
                        stream.Close();
                    }
                    catch (Exception ex)
                    {
                        lastError = ex;
                    }
                }

                if (lastError != null)
                {
                    // rethrow the last error
                    throw lastError;
                }
            }
        }
    }
}
