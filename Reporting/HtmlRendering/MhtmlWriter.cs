/*
 * Writes a multipart/related MIME document to a stream: a header block, one base64 part per
 * captured stream, and a closing delimiter. Calls must go BeginDocument, WriteMhtmlPart for each
 * part, then EndDocument. The writer is flushed after each step and dropped by EndDocument, so
 * further calls throw.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// Creates MhtmlStreams and writes them in MimeFormat
	/// </summary>
	internal class MhtmlWriter
	{
		private const string mHtmlBoundary = "----=_NextPart_F22EB6AF_=------";
		private StreamWriter writer;

		public MhtmlWriter(Stream mainStream)
		{
			// Headers and base64 bodies all pass through this ASCII writer; part bytes are never
			// written raw.
			this.writer = new StreamWriter(mainStream, Encoding.ASCII);
		}

		private void WritePartBoundary()
		{
			this.writer.WriteLine(string.Format("--{0}", mHtmlBoundary));
		}

		/// <summary>
		/// Accepts names under 78 characters made only of letters, digits or symbol characters;
		/// e.g. "report1" passes, while a name with a dot or space fails, and such parts get no
		/// Content-ID header.
		/// </summary>
		private bool IsValidName(string partName)
		{
			bool result;
			result = !string.IsNullOrEmpty(partName) && partName.Length < 78;
			if (result)
			{
				char[] partArray = partName.ToCharArray();
				foreach (char partChar in partArray)
				{
					if (!(Char.IsLetter(partChar) || Char.IsNumber(partChar)) && !Char.IsSymbol(partChar))
					{
						result = false;
						break;
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Writes ";" and then a tab-indented name="value" pair, ending the line only when
		/// isLastParam is set; an empty value just ends the current line.
		/// </summary>
		private void WriteParam(string param, string value, bool isLastParam)
		{
			if (!string.IsNullOrEmpty(value))
			{
				this.writer.WriteLine(";");
				this.writer.Write(string.Format("\t{0}=\"{1}\"", param, value));
				if (isLastParam)
				{
					this.writer.WriteLine(string.Empty);
				}
			}
			else
			{
				this.writer.WriteLine();
			}
		}

		public void BeginDocument(string reportSubject)
		{
			this.writer.WriteLine("From: <Saved by " + Environment.UserName + " on " + Environment.MachineName + ">");
			if (reportSubject != string.Empty)
			{
				this.writer.WriteLine("Subject: " + reportSubject);
			}
			this.writer.WriteLine("Date: " + DateTime.Now.ToString("ddd, dd MMM yyyy HH:mm:ss zzz"));
			this.writer.WriteLine("MIME-Version: 1.0");
			this.writer.WriteLine("Content-Type: multipart/related;");
			this.writer.WriteLine("\ttype=\"text/html\";");
			this.writer.WriteLine("\tBoundary=\"" + mHtmlBoundary + "\"");
			this.writer.WriteLine("X-MimeOLE: Produced by " + string.Format("{0} {1}", "telerik report engine", Assembly.GetExecutingAssembly().GetName().Version.ToString()));
			this.writer.WriteLine(string.Empty);
			this.writer.WriteLine("This is a multi-part message in MIME format.");
			this.writer.WriteLine(string.Empty);
			this.writer.Flush();
		}

		public void WriteMhtmlPart(MHTMLStream stream)
		{
			WritePartBoundary();
			if (IsValidName(stream.Name))
			{
				this.writer.WriteLine("Content-ID:");
				this.writer.WriteLine("\t" + stream.Name);
			}

			this.writer.Write("Content-Disposition: inline");
			WriteParam("filename", stream.Name, true);
			this.writer.Write(string.Format("Content-Type: {0}", stream.MimeType));
			WriteParam("name", stream.Name, false);
			// charset takes the encoding's BodyName, or is left out when the stream has no
			// encoding.
			WriteParam("charset", (stream.Encoding != null) ? stream.Encoding.BodyName : string.Empty, true);
			this.writer.WriteLine("Content-Transfer-Encoding: base64");
			this.writer.WriteLine(string.Empty);

			stream.Seek(0, SeekOrigin.Begin);
			// 57 bytes encode to exactly 76 base64 characters, the MIME line limit; only the last
			// chunk may be shorter.
			const int lineLen = 57;
			byte[] input = new byte[lineLen];
			int length = 0;
			while ((length = stream.Read(input, 0, lineLen)) > 0)
			{
				this.writer.WriteLine(Convert.ToBase64String(input, 0, length));
			}
            
			this.writer.WriteLine();
			this.writer.Flush();
		}

		public void EndDocument()
		{
			// The MIME close delimiter is the part boundary followed by "--".
			this.writer.WriteLine(string.Format("--{0}--", mHtmlBoundary));
            this.writer.Flush();
            this.writer = null;
		}
	}
}
