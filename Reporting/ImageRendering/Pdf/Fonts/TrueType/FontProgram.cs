/*
 * Loads a Windows font's raw TrueType data through GDI, then parses the table directory and a
 * fixed set of tables using one shared read cursor.
 */
using System;

using Telerik.Reporting.ImageRendering.Pdf.Native;

namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
	/// <summary>
	/// Summary description for FontProgram.
	/// </summary>
	internal class FontProgram
	{
		private byte[] bytes;
		private int pos;
		private uint version;
		private int tableCount;
		private DirectoryEntry[] directoryEntries;

		internal CMapTable cmap;
		internal MaximumProfileTable maxp;
		internal FontHeaderTable head;
		internal HorizontalHeaderTable hhea;
		internal HorizontalMetricsTable hmtx;
		internal OS2Table os2;
		internal PostScriptTable post;


		public FontProgram(System.Drawing.Font font)
		{
			IntPtr hFont = font.ToHfont();

			IntPtr  hdc = NativeMethods.GetDC(IntPtr.Zero);
			IntPtr  hFontOld = NativeMethods.SelectObject(hdc, hFont);

			// With table 0 and a null buffer, GetFontData returns the size of the whole font file,
			// and the second call fills the buffer of that size.
			int size = NativeMethods.GetFontData(hdc, 0x00, 0x00, null, 0);
			bytes = new byte[size];
			NativeMethods.GetFontData(hdc, 0x00, 0x00, bytes, bytes.Length);
			// The old font is selected back before the DC is released and the HFONT is deleted, so
			// the deleted handle is not left selected.
			NativeMethods.SelectObject(hdc, hFontOld);
			NativeMethods.ReleaseDC(IntPtr.Zero, hdc);
			NativeMethods.DeleteObject(hFont);

			LoadTables();
		}

		public byte[] Bytes
		{
			get { return bytes; }
		}

		/// <summary>
		/// The offset table is 12 bytes: version (4), table count (2), then six bytes of search
		/// fields that Seek(12) skips, so directory entries start at byte 12.
		/// </summary>
		internal void LoadTables()
		{
			try
			{
				// table directory

				// version
				this.version = this.ReadULong();

				// number of tables
				this.tableCount = this.ReadUShort();

				// directory
				this.directoryEntries = new DirectoryEntry[this.tableCount];

				// skip searchRange, entrySelector and rangeShift
				this.Seek(12);

				// read directory entries
				for (int i = 0; i < this.tableCount; i++)
				{
					DirectoryEntry entry = new DirectoryEntry();
					entry.Read(this);

					this.directoryEntries[i] = entry;
				}

				// read tables

				// CMAP table
				if (this.Seek("cmap") != -1)
				{
					this.cmap = new CMapTable(this);
				}

				// maximum profile table
				if (this.Seek("maxp") != -1)
				{
					// maxp and hhea are loaded before hmtx because HorizontalMetricsTable reads
					// program.maxp and program.hhea to size its arrays.
					this.maxp = new MaximumProfileTable(this);
				}

				// font header table
				if (this.Seek("head") != -1)
				{
					this.head = new FontHeaderTable(this);
				}

				// horizontal header table
				if (this.Seek("hhea") != -1)
				{
					this.hhea = new HorizontalHeaderTable(this);
				}

				// horizontal metrics table
				if (this.Seek("hmtx") != -1)
				{
					this.hmtx = new HorizontalMetricsTable(this);
				}

				// OS/2 table
				if (this.Seek("OS/2") != -1)
				{
					this.os2 = new OS2Table(this);
				}

				// postscript table
				if (this.Seek("post") != -1)
				{
					post = new PostScriptTable(this);
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}

		public int Seek(int position)
		{
			this.pos = position;
			return this.pos;
		}

		public int SeekOffset(int offset)
		{
			this.pos += offset;
			return this.pos;
		}

		public int Position
		{
			get { return this.pos; }
		}

		/// <summary>
		/// Returns the matching table's offset and moves the cursor there, or -1 if no directory
		/// entry has that tag, leaving pos unchanged.
		/// </summary>
		public int Seek(string tag)
		{
			for (int i = 0; i < this.directoryEntries.Length; i++)
			{
				if (this.directoryEntries[i].tag == tag)
				{
					return this.Seek(this.directoryEntries[i].offset);
				}
			}

			return -1;
		}

		public byte ReadByte()
		{
			return this.bytes[this.pos++];
		}

		public short ReadShort()
		{
			int pos = this.pos;
			this.pos += 2;
			return (short)(this.bytes[pos] << 8 | this.bytes[pos + 1]);
		}

		public ushort ReadUShort()
		{
			int pos = this.pos;
			this.pos += 2;
			return (ushort)((this.bytes[pos] << 8) | (this.bytes[pos + 1]));
		}

		public int ReadLong()
		{
			int pos = this.pos;
			this.pos += 4;

			return (this.bytes[pos] << 24) |
					 (this.bytes[pos + 1] << 16) |
					 (this.bytes[pos + 2] << 8) |
					 (this.bytes[pos + 3]);
		}

		public uint ReadULong()
		{
			int pos = this.pos;
			this.pos += 4;

			return (uint)((uint)(this.bytes[pos] << 24) | 
						  (uint)(this.bytes[pos + 1] << 16) | 
						  (uint)(this.bytes[pos + 2] << 8) | 
						  (uint)(this.bytes[pos + 3]));
		}

		/// <summary>
		/// Returns the 32-bit 16.16 value undivided, so 0x00010000 comes back as 65536 rather than
		/// 1.0.
		/// </summary>
		public int ReadFixed()
		{
			int pos = this.pos;
			this.pos += 4;
			return (this.bytes[pos] << 24) |
					 (this.bytes[pos + 1] << 16) |
					 (this.bytes[pos + 2] << 8) |
					 (this.bytes[pos + 3]);

		}

		public short ReadFWord()
		{
			int pos = this.pos;
			this.pos += 2;
			return (short)(this.bytes[pos] << 8 | this.bytes[pos + 1]);
		}

		public ushort ReadUFWord()
		{
			int pos = this.pos;
			this.pos += 2;
			return (ushort)((this.bytes[pos] << 8) | (this.bytes[pos + 1]));
		}

		/// <summary>
		/// The low half is cast to uint before OR-ing so its top bit is not sign-extended over the
		/// high half.
		/// </summary>
		public long ReadLongDate()
		{
			int pos = this.pos;
			this.pos += 8;

			return ((long)((this.bytes[pos] << 24) |
					 (this.bytes[pos + 1] << 16) |
					 (this.bytes[pos + 2] << 8) |
					 (this.bytes[pos + 3])) << 32) |
					 (uint)((this.bytes[pos + 4] << 24) |
					 (this.bytes[pos + 5] << 16) |
					 (this.bytes[pos + 6] << 8) |
					 (this.bytes[pos + 7]));
		}

		/// <summary>
		/// Each byte becomes one char with the same code, with no text decoding.
		/// </summary>
		public string ReadString(int size)
		{
			char[] chars	= new char[size];

			for (int i = 0; i < size; i++)
			{
				chars[i] = (char)this.bytes[this.pos++];
			}

			return new string(chars);
		}

		public byte[] ReadBytes(int size)
		{
			byte[] result	= new byte[size];

			for (int i = 0; i < size; i++)
			{
				result[i] = this.bytes[this.pos++];
			}

			return result;
		}

		public String ReadTag()
		{
			return ReadString(4);
		}
	}

}
