/*
 * Keeps a process-wide cache that hands out one TrueTypeDescriptor per FontDescriptorInfo key,
 * built on first request from the given PdfFont.
 */
using System;
using System.Collections.Generic;

using Telerik.Reporting.ImageRendering.Pdf.Drawing;

namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
	/// <summary>
	/// Summary description for FontDescriptorStock.
	/// </summary>
	internal sealed class FontDescriptorStock
	{
		/// <summary>
		/// The nested holder makes the single instance be created when Instance is first read.
		/// </summary>
		private class Nested
		{
			internal static readonly FontDescriptorStock instance = new FontDescriptorStock();
		}

		private Dictionary<FontDescriptorInfo, TrueTypeDescriptor> hash;

		private FontDescriptorStock()
		{
			hash = new Dictionary<FontDescriptorInfo, TrueTypeDescriptor>();
		}

		public TrueTypeDescriptor GetDescriptor(PdfFont font)
		{
			if (font == null)
			{
				throw new ArgumentNullException("font");
			}

			TrueTypeDescriptor desc = null;
			FontDescriptorInfo key = new FontDescriptorInfo(font);

			// The lookup and the insert share one lock, so two threads asking for the same new key
			// cannot both add it.
			lock (hash)
			{
				if (hash.ContainsKey(key))
				{
					desc = hash[key];
				}
				else
				{
					desc = new TrueTypeDescriptor(font);
					hash.Add(key, desc);
				}
			}
			
			return desc;
		}

		public static FontDescriptorStock Instance
		{
			get { return FontDescriptorStock.Nested.instance; }
		}
	}
}
